' Looks up per-line values for label or voucher printing and returns each as a display string: a
' barcode number, the main, alternate and sub quantities, and several prices. Each function picks
' its source from the voucher code. A nonzero code reads one row of ItemMRPWiseDetails or
' itemparameterdetails, keyed by voucher, item serial and row serial. Zero, in the functions that
' test it, reads BulkUBCPrint keyed by serial alone. The voucher-keyed reads close and reopen the
' shared DatabaseHandles.Recordset2 on Connection2, so a caller must finish with any rows in that
' recordset before calling here. Missing rows and null values yield an empty string, and negative
' numbers print as their absolute value.
Imports ADODB
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the BCN held on one MRP-wise detail row, or, when TMPVCHCODE is 0, the UBC stored
    ''' for serial TMPSRNO in BulkUBCPrint. MRPSrno picks which MRP row of the item line to read and
    ''' defaults to 1.
    ''' </summary>
    Function UBC_No_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal MRPSrno As Long = 1) As String
        Dim TUBC As String = ""
        Dim TSQL As String
        Dim TMPBATCHNO As String
        Dim rsubc As ADODB.Recordset

        ' A zero voucher code selects the BulkUBCPrint branch; any other value, negative included,
        ' takes the voucher-keyed query.
        If TMPVCHCODE <> 0 Then

            ' The keys are concatenated into the SQL text, and as Longs each renders as a plain
            ' integer; for example voucher 1205, item 3 and row 1 give "...where vchcode=1205 and
            ' ItemSrno=3 and Srno=1".
            TSQL = "select BCN  from ItemMRPWiseDetails where vchcode=" & TMPVCHCODE & " and ItemSrno=" & TMPSRNO & " and Srno=" & MRPSrno & ""
            ' State 1 means the recordset is open, and ADO will not open a recordset that is
            ' already open, so it is closed first. This discards whatever an earlier call or
            ' caller had loaded into the shared recordset.
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            ' Only the first returned row is read, so extra matching rows are ignored; with no
            ' match TUBC keeps its empty default.
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                ' A NULL BCN leaves the empty default instead of being assigned to the string.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TUBC = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        Else
            ' This branch ignores MRPSrno, so every MRP row index returns the same UBC for a given
            ' serial.
            TSQL = "select UBC from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfsubc As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsubc = New ADODB.Recordset
            ' This branch reads from the recordset that RunTmpSqlQueryReturn returns rather than
            ' from Recordset2. The recordset created on the line before is replaced by it.
            rsubc = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            If rsubc.RecordCount > 0 Then
                If IsDBNull(rsubc.Fields("UBC").Value) = False Then
                    TUBC = rsubc.Fields("UBC").Value
                End If
            End If

        End If

        Return TUBC
    End Function
    ''' <summary>
    ''' Performs the same lookup as UBC_No_MRP, but against itemparameterdetails, with ParaSrno
    ''' choosing the parameter row. The query also fetches BatchNo, yet only field 0, BCN, is
    ''' returned.
    ''' </summary>
    Function UBC_No(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TUBC As String = ""
        Dim TSQL As String
        Dim TMPBATCHNO As String
        Dim rsubc As ADODB.Recordset

        If TMPVCHCODE <> 0 Then

            ' ParaSrno selects one parameter row within the item line; the default 1 is the first.
            TSQL = "select BCN,BatchNo from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TUBC = DatabaseHandles.Recordset2.Fields(0).Value
                End If
            End If

        Else
            ' As in UBC_No_MRP, a zero voucher code reads the UBC for the serial from BulkUBCPrint
            ' regardless of ParaSrno.
            TSQL = "select UBC from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfsubc As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsubc = New ADODB.Recordset
            rsubc = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            If rsubc.RecordCount > 0 Then
                If IsDBNull(rsubc.Fields("UBC").Value) = False Then
                    TUBC = rsubc.Fields("UBC").Value
                End If
            End If

        End If

        Return TUBC
    End Function

    ''' <summary>
    ''' Returns the main quantity formatted by KPMainQtyFormat. With a voucher code it is the
    ''' MainQty of one parameter row. With code 0 it is the total MainQty of all
    ''' itemparameterdetails rows for the item the BulkUBCPrint serial refers to, found by two
    ''' queries run in sequence.
    ''' </summary>
    Function Param_Qty_Main(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPQTYmAIN As String = ""
        Dim TSQL, TMPBATCHNO, TSQL22 As String
        Dim rsubc As ADODB.Recordset
        Dim TMPUBCCOD As Long

        If TMPVCHCODE <> 0 Then

            ' The keys match UBC_No's query, so this quantity comes from the same parameter row
            ' whose BCN UBC_No returns.
            TSQL = "select MainQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPQTYmAIN = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                    ' A negative stored quantity is reformatted from its negation, so -12 prints
                    ' the same as 12. The field is read again for both the comparison and the sign
                    ' flip.
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPQTYmAIN = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                    End If
                End If
            End If

        Else
            ' This is the first step of the bulk path: resolve the serial to an item code for the
            ' sum query below.
            TSQL = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfsubc As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsubc = New ADODB.Recordset
            rsubc = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            ' The reset to 0 means a missing row or a null ItemCode still gives the next query a
            ' number, and the sum then covers rows whose itemcode is 0.
            TMPUBCCOD = 0
            If rsubc.RecordCount > 0 Then
                If IsDBNull(rsubc.Fields("ItemCode").Value) = False Then
                    TMPUBCCOD = rsubc.Fields("ItemCode").Value
                End If
            End If

            ' This second step sums MainQty over every row of the item across all vouchers, not
            ' one line. SUM returns one row even when nothing matches, but its value is NULL,
            ' which the null check below turns into an empty string.
            TSQL22 = "select sum(MainQty) from itemparameterdetails where itemcode = " & TMPUBCCOD
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL22, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPQTYmAIN = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPQTYmAIN = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                    End If
                End If
            End If

        End If

        Return TMPQTYmAIN
    End Function
    ''' <summary>
    ''' Mirrors Param_Qty_Main for AltQty, formatting with KPAltQtyFormat: one row's value when a
    ''' voucher code is given, or the item-wide total when the code is 0.
    ''' </summary>
    Function Param_Qty_Alt(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPQTYALT As String = ""
        Dim TSQL, TMPBATCHNO, TSQL22 As String
        Dim rsubc As ADODB.Recordset
        Dim TMPUBCCOD As Long

        If TMPVCHCODE <> 0 Then
            TSQL = "select AltQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPQTYALT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPQTYALT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                    End If
                End If
            End If

        Else
            TSQL = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfsubc As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rsubc = New ADODB.Recordset
            rsubc = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            TMPUBCCOD = 0
            If rsubc.RecordCount > 0 Then
                If IsDBNull(rsubc.Fields("ItemCode").Value) = False Then
                    TMPUBCCOD = rsubc.Fields("ItemCode").Value
                End If
            End If
            ' The total spans every row of the resolved item. For example, rows of 4, -1 and 2
            ' give 5, and a total of -3 would print as 3.
            TSQL22 = "select sum(AltQty) from itemparameterdetails where itemcode = " & TMPUBCCOD
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL22, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPQTYALT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPQTYALT = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                    End If
                End If
            End If

        End If
        Return TMPQTYALT
    End Function

    ''' <summary>
    ''' Returns SubQty for one parameter row, formatted by KPSubQtyFormat. Unlike the main and
    ''' alternate quantity functions it has no branch on the voucher code, so a code of 0 goes into
    ''' the WHERE clause as it is.
    ''' </summary>
    Function Param_Qty_Sub(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPQTYSUB As String = ""
        Dim TSQL, TMPBATCHNO As String
        TSQL = "select SubQty from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPBATCHNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TMPQTYSUB = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                ' The same sign rule as the other quantity functions applies, so the formatter
                ' never receives a negative value here.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    TMPQTYSUB = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
                End If
            End If
        End If
        Return TMPQTYSUB
    End Function
    ''' <summary>
    ''' Returns column V3 of the parameter row through NumberToWords.FormatAmount with a second
    ''' argument of 2. It also has no bulk branch and always queries by voucher code.
    ''' </summary>
    Function Param_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPAMT As String = ""
        Dim TSQL, TMPBATCHNO As String
        TSQL = "select V3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPBATCHNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TMPAMT = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                ' A negative V3 such as -150 is passed on as 150, so the returned text carries no
                ' minus sign.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    TMPAMT = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                End If
            End If
        End If

        Return TMPAMT
    End Function


    ''' <summary>
    ''' Returns ListPrice the same way as Param_Amount: one voucher-keyed row through FormatAmount
    ''' with 2, negatives printed unsigned, and an empty string when the row is absent or null.
    ''' </summary>
    Function Param_ListPrice(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TListPrice As String = ""
        Dim TSQL, TMPBATCHNO As String
        TSQL = "select ListPrice from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPBATCHNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TListPrice = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    TListPrice = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                End If
            End If
        End If

        Return TListPrice
    End Function
    ''' <summary>
    ''' Returns column V4 of the parameter row, handled the same way as Param_Amount and
    ''' Param_ListPrice.
    ''' </summary>
    Function Param_Price(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPPRICE As String = ""
        Dim TSQL, TMPBATCHNO As String
        TSQL = "select V4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        TMPBATCHNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                TMPPRICE = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    TMPPRICE = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                End If
            End If
        End If

        Return TMPPRICE
    End Function

    ''' <summary>
    ''' Returns the first sale price. A nonzero voucher code reads and formats SalePrice1 from the
    ''' parameter row, and code 0 reads SP1 for the serial from BulkUBCPrint.
    ''' </summary>
    Public Function Param_SalesPrice1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSP1 As String = ""
        Dim TSQL, TMPBATCHNO As String
        Dim rssp1 As ADODB.Recordset

        If TMPVCHCODE <> 0 Then
            TSQL = "select SalePrice1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPSP1 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPSP1 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                    End If
                End If
            End If

        Else
            ' The bulk branch assigns SP1 as stored, without FormatAmount and without removing its
            ' sign, so its text can differ in form from the voucher branch's output for the same
            ' number.
            TSQL = "select SP1 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfssp1 As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rssp1 = New ADODB.Recordset
            rssp1 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            If rssp1.RecordCount > 0 Then
                If IsDBNull(rssp1.Fields("SP1").Value) = False Then
                    TMPSP1 = rssp1.Fields("SP1").Value
                End If
            End If
        End If
        Return TMPSP1
    End Function
    ''' <summary>
    ''' Performs the same two-source lookup as Param_SalesPrice1, for SalePrice2 and
    ''' BulkUBCPrint.SP2.
    ''' </summary>
    Public Function Param_SalesPrice2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSP2 As String = ""
        Dim TSQL, TMPBATCHNO As String
        Dim rssp2 As ADODB.Recordset

        If TMPVCHCODE <> 0 Then
            TSQL = "select SalePrice2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPSP2 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPSP2 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                    End If
                End If
            End If

        Else
            ' As with SP1, SP2 comes back unformatted and keeps any sign, and ParaSrno has no
            ' effect here.
            TSQL = "select SP2 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfssp2 As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rssp2 = New ADODB.Recordset
            rssp2 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            If rssp2.RecordCount > 0 Then
                If IsDBNull(rssp2.Fields("SP2").Value) = False Then
                    TMPSP2 = rssp2.Fields("SP2").Value
                End If
            End If
        End If
        Return TMPSP2
    End Function
    ''' <summary>
    ''' Performs the same two-source lookup as Param_SalesPrice1, for SalePrice3 and
    ''' BulkUBCPrint.SP3.
    ''' </summary>
    Public Function Param_SalesPrice3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSP3 As String = ""
        Dim TSQL, TMPBATCHNO As String
        Dim rssp3 As ADODB.Recordset

        If TMPVCHCODE <> 0 Then
            TSQL = "select SalePrice3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " and srno=" & ParaSrno & ""
            If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
            DatabaseHandles.Recordset2.Open(TSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            TMPBATCHNO = ""
            If DatabaseHandles.Recordset2.RecordCount > 0 Then
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                    TMPSP3 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                    If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                        TMPSP3 = NumberToWords.FormatAmount(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
                    End If
                End If
            End If

        Else
            ' SP3 is likewise returned as stored, with no FormatAmount and with any sign kept.
            TSQL = "select SP3 from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tfssp3 As Guid = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
            rssp3 = New ADODB.Recordset
            rssp3 = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TSQL, 1)
            If rssp3.RecordCount > 0 Then
                If IsDBNull(rssp3.Fields("SP3").Value) = False Then
                    TMPSP3 = rssp3.Fields("SP3").Value
                End If
            End If
        End If

        Return TMPSP3

    End Function

End Class
