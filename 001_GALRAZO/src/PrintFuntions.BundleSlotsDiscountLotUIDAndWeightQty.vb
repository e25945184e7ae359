' Reads single values for one voucher from the masterbundle, tran1 and tran2 tables and returns
' each as a string or integer. Every function builds a SELECT by concatenating its arguments,
' opens it on the shared DatabaseHandles.Recordset2 over Connection2, and reads a field of the
' current row. The masterbundle getters each pick one column and one srno slot (1, 2 or 3) keyed
' by voucher code, VchItemSrno and GridSN, and return an empty string when no row or a null comes
' back. The quantity getters split the tran2 V145 value, after KPMainQtyFormat, into a thousands
' part, a remainder below 1000 and the digits after the decimal point. Because every function
' closes and reopens the same recordset, a caller still reading Recordset2 loses its rows when any
' of these is called, and each call leaves its own result set open.
Partial Public Class PrintFuntions


    ''' <summary>
    ''' Returns listpriceau of the srno 2 row for the given voucher, item serial and grid, formatted
    ''' by NumberToWords.FormatAmount2 with 2 as the second argument; GridSN is 1 when the caller
    ''' omits it.
    ''' </summary>
    Public Function Bundle_ListPrice_Alt2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select listpriceau from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        ' State 1 is adStateOpen: ADO raises an error if Open is called on a recordset that is
        ' already open, so the previous call's result set must be closed first. The recordset is
        ' left open on return and is closed by whichever method uses it next.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        ' Only the row that is current after Open is read, so if several rows match the key, only
        ' the first one the database returns is used. When no row matches, RetStr stays empty.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A null listpriceau also returns the empty string, so a caller cannot tell a null
            ' value from a missing row.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                ' Negative prices are formatted again from the negated value, so -12.5 comes out
                ' exactly as 12.5 would and the sign is lost.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Same lookup as Bundle_ListPrice_Alt2, but for the srno 3 slot. Only the literal in the WHERE
    ''' clause differs, so a change made to one of these copies has to be repeated in each of the
    ''' others.
    ''' </summary>
    Public Function Bundle_ListPrice_Alt3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select listpriceau from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Reads listpricesu rather than listpriceau, for the srno 1 slot. It returns the same empty
    ''' string for a missing row or a null, and formats the absolute value otherwise.
    ''' </summary>
    Public Function Bundle_ListPrice_Sub1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select listpricesu from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' listpricesu for the srno 2 slot, with the same empty-string and sign rules as the srno 1
    ''' version.
    ''' </summary>
    Public Function Bundle_ListPrice_Sub2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select listpricesu from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' listpricesu for the srno 3 slot, with the same empty-string and sign rules as the srno 1
    ''' version.
    ''' </summary>
    Public Function Bundle_ListPrice_Sub3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select listpricesu from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' The slot 1 discount goes through the same sign-dropping formatting, so a stored discount of
    ''' -5 prints exactly like 5, and a null or missing row prints nothing.
    ''' </summary>
    Public Function Bundle_Discount1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select discount from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                ' The comparison is made on the raw field value before any CDbl, and the negated
                ' value is then converted and formatted.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Discount of the srno 2 slot, with the same null, missing-row and sign handling as
    ''' Bundle_Discount1.
    ''' </summary>
    Public Function Bundle_Discount2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select discount from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Discount of the srno 3 slot, with the same null, missing-row and sign handling as
    ''' Bundle_Discount1.
    ''' </summary>
    Public Function Bundle_Discount3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select discount from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Markup of the srno 1 slot follows the same rule: FormatAmount2 with 2 on the absolute value,
    ''' or an empty string for no row or a null.
    ''' </summary>
    Public Function Bundle_Markup1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select markup from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Markup of the srno 2 slot, read and formatted exactly as in Bundle_Markup1.
    ''' </summary>
    Public Function Bundle_Markup2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select markup from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Markup of the srno 3 slot, read and formatted exactly as in Bundle_Markup1.
    ''' </summary>
    Public Function Bundle_Markup3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select markup from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    RetStr = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' lotuid is returned through CStr, without FormatAmount2 and without sign handling, so the
    ''' value is printed in the default string form of whatever type the column holds. No row or a
    ''' null gives an empty string.
    ''' </summary>
    Public Function Bundle_LotUID1(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select lotuid from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=1"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' lotuid of the srno 2 slot, converted with plain CStr as in Bundle_LotUID1.
    ''' </summary>
    Public Function Bundle_LotUID2(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select lotuid from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=2"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' lotuid of the srno 3 slot, converted with plain CStr as in Bundle_LotUID1.
    ''' </summary>
    Public Function Bundle_LotUID3(ByVal TMPVCHCODE As Long, ByVal VchItemSrno As Long, Optional ByVal GridSN As Long = 1) As String
        Dim RetStr As String = ""
        Dim SqlStr As String, SqlStr1 As String
        SqlStr = "select lotuid from masterbundle where vchcode=" & TMPVCHCODE & " and VchItemSrno = " & VchItemSrno & " and GridSN=" & GridSN & " and srno=3"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        SqlStr1 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                RetStr = CStr(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Returns the Vchtype of the tran1 row for the voucher code as an Integer, reading the field
    ''' by name rather than by position. A missing voucher, a null Vchtype and a stored 0 all come
    ''' back as the same 0.
    ''' </summary>
    Public Function Vchcode2Vchtype(ByVal TMPVCHCODE As Long) As Integer
        Dim SqlStr As String
        Dim RetStr As Integer = 0
        SqlStr = "select Vchtype from tran1 where vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim SQLSTR1 As String = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields("Vchtype").Value) = False Then
                ' CInt rounds a non-integral stored value to the nearest integer, with halves
                ' going to the even number, so 2.5 becomes 2 and 3.5 becomes 4.
                RetStr = CInt(DatabaseHandles.Recordset2.Fields("Vchtype").Value)
            End If
        End If
        Return RetStr
    End Function
    ''' <summary>
    ''' Reads V145 of the TRANTYPE=1 tran2 line with the given serial number in the voucher and
    ''' returns the thousands part as a non-negative integer string.
    ''' </summary>
    Public Function Qty_KG(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr As String = ""
        Dim SqlStr As String
        SqlStr = "SELECT V145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim ab As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' V145 is passed through KPMainQtyFormat and parsed back with CDbl, so the split below
            ' works on the value as that format leaves it, not on the raw stored number.
            If IsDBNull(DatabaseHandles.Recordset2.Fields("V145").Value) = False Then ab = CDbl(KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields("V145").Value)))
        End If
        ' Truncate, not CInt, so 2999 gives 2 rather than rounding up to 3. A missing row leaves
        ' ab at 0 and returns "0". A row whose V145 is null also leaves ab at 0.
        Dim abc As Integer = CInt(Math.Truncate(ab / 1000))
        ' Negative quantities print as positive: -4500 gives Truncate(-4.5) = -4, which becomes 4.
        If abc < 0 Then abc = abc * -1
        RetStr = CStr(abc)
        Return RetStr
    End Function
    ''' <summary>
    ''' Returns the part of the same V145 value below 1000 and is the counterpart of Qty_KG.
    ''' Together they print 2345.678 as 2 and 345.
    ''' </summary>
    Public Function Qty_GM(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr As String = ""
        Dim SqlStr As String
        SqlStr = "SELECT V145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim ab As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields("V145").Value) = False Then ab = CDbl(KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields("V145").Value)))
        End If
        ' Mod on a Double keeps the fraction and takes the sign of the dividend. So 2345.678 Mod
        ' 1000 is 345.678, truncated to 345, and -2345.6 gives -345.6, truncated to -345 and made
        ' positive below.
        Dim abc As Integer = CInt(Math.Truncate(ab Mod 1000))
        If abc < 0 Then abc = abc * -1
        RetStr = CStr(abc)
        Return RetStr
    End Function
    ''' <summary>
    ''' Returns the digits after the decimal point of the formatted V145 value, read as an integer.
    ''' It is the third part alongside Qty_KG and Qty_GM.
    ''' </summary>
    Public Function Qty_MG(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr As String = ""
        Dim SqlStr As String
        SqlStr = "SELECT V145 FROM TRAN2 WHERE TRANTYPE=1 AND SRNO = " & TMPSRNO & " AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim ab As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields("V145").Value) = False Then ab = CDbl(KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields("V145").Value)))
        End If
        ' ab is formatted a second time and split on a literal period, so the result depends on
        ' the separator and the number of decimals KPMainQtyFormat produces. A text of 2345.678
        ' yields 678, while 2345.050 yields 50 because CInt drops the leading zero.
        Dim ay() As String = Split(KPMainQtyFormat(ab), ".")
        Dim abc As Integer
        ' With no period in the text, UBound is 0 and abc keeps its default of 0. Text with more
        ' than one period also leaves abc at 0.
        If UBound(ay) = 1 Then
            abc = CInt(ay(1))
        End If
        If abc < 0 Then abc = abc * -1
        RetStr = CStr(abc)
        Return RetStr
    End Function
    ''' <summary>
    ''' Counts the TRANTYPE=1 rows of tran2 for the voucher and returns the count as a string, read
    ''' through the cc alias.
    ''' </summary>
    Public Function Item_Count(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr As String = ""
        Dim SqlStr As String
        SqlStr = "SELECT count(*) as cc FROM TRAN2 WHERE TRANTYPE=1 AND VCHCODE= " & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' An aggregate without GROUP BY yields one row even when nothing matches, so a voucher
        ' with no TRANTYPE=1 lines returns "0" rather than an empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields("cc").Value) = False Then
                RetStr = CStr(DatabaseHandles.Recordset2.Fields("cc").Value)
            End If
        End If
        Return RetStr
    End Function
End Class
