' Looks up per-item extra fields and voucher-level values from the second database connection and
' returns them as strings for a printed document. Each method builds a SQL string from the voucher
' code and item serial numbers, closes the shared DatabaseHandles.Recordset2 if it is open,
' reopens it on Connection2, and then reads the first row or walks every row. All methods reuse
' that one recordset, so each call discards whatever the previous call left in it, and a caller
' must take its result before making the next call. Single-value lookups return an empty string
' when no row is reported or the value is null. Totals are always passed through
' NumberToWords.FormatAmount2, even when nothing was summed.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns column t2 of the multivchotherinfo row that matches the voucher code, the item
    ''' serial and the row number TMPSR1, which defaults to 1. For example, voucher 500, item 3 and
    ''' TMPSR1 2 select t2 where itemsrno=3, vchcode=500 and srno=2. Only the first returned row is
    ''' read.
    ''' </summary>
    Function Item_Add_Field_Continue_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t2 from multivchotherinfo where itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " and srno=" & TMPSR1 & " order by srno"
        ' A State of 1 is the ADO open state. Closing first matters because ADO raises an error
        ' when Open is called on a recordset that is already open, and every method here shares
        ' this recordset.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        ' When the recordset reports no rows, the empty string set at the top is returned
        ' unchanged.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' A null field also leaves the result empty, so the caller cannot tell a missing row
            ' from a null value.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Same lookup as Item_Add_Field_Continue_2, but it returns column t3 for the given item and
    ''' row number TMPSR1.
    ''' </summary>
    Function Item_Add_Field_Continue_3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal TMPSR1 As Long = 1) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t3 from multivchotherinfo where itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " and srno=" & TMPSR1 & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Returns t1 for the item's row numbered 1 in the voucher. Unlike the Continue variants, the
    ''' row number is fixed and cannot be passed in.
    ''' </summary>
    Function Item_Add_Field_1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        ' The numeric arguments are concatenated straight into the SQL text, so the query depends
        ' on their default string form.
        qry = "select t1 from multivchotherinfo where srno=1 and itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Returns the largest T1 among the srno=1 rows of the voucher. The row filter does not include
    ''' an item serial, so every item of the voucher takes part.
    ''' </summary>
    Function Box_No_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        ' An aggregate query yields one row even when nothing matches, and that row holds null.
        ' The null check below then leaves the result as an empty string.
        qry = "select max(T1) as box from multivchotherinfo  where srno=1   and vchcode = " & TMPVCHCODE
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Returns t2 from the item's first row (srno=1) in the voucher, with the same empty-string
    ''' fallback as the other lookups.
    ''' </summary>
    Function Item_Add_Field_2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t2 from multivchotherinfo where srno=1 and itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Returns t3 from the item's first row (srno=1) in the voucher.
    ''' </summary>
    Function Item_Add_Field_3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t3 from multivchotherinfo where srno=1 and itemsrno=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Sums column t1 over every multivchotherinfo row of the voucher, across all items and row
    ''' numbers, and returns the sum formatted to 2 places. For example, t1 values "2", "abc", null
    ''' and "3.5" add up to 5.5: the null and the non-numeric value are skipped rather than raising
    ''' an error.
    ''' </summary>
    Function Item_Add_Field1_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t1,t2,t3 from multivchotherinfo where   vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        Dim TMPGT As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Walks from the first row until EOF. MoveNext must stay at the end of the loop body
            ' or the loop never ends.
            While DatabaseHandles.Recordset2.EOF = False
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t1").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t1").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t1").Value)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' Formatting runs even when no rows were read, so an empty voucher produces a formatted 0
        ' instead of an empty string.
        FINDSTR = NumberToWords.FormatAmount2(TMPGT, 2)
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Same summing as Item_Add_Field1_Total, applied to column t2 across all rows of the voucher.
    ''' </summary>
    Function Item_Add_Field2_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t1,t2,t3 from multivchotherinfo where   vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        Dim TMPGT As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While DatabaseHandles.Recordset2.EOF = False
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t2").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t2").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t2").Value)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        FINDSTR = NumberToWords.FormatAmount2(TMPGT, 2)
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Same summing as Item_Add_Field1_Total, applied to column t3 across all rows of the voucher.
    ''' </summary>
    Function Item_Add_Field3_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t1,t2,t3 from multivchotherinfo where   vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        Dim TMPGT As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While DatabaseHandles.Recordset2.EOF = False
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t3").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t3").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t3").Value)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        FINDSTR = NumberToWords.FormatAmount2(TMPGT, 2)
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Adds t1, t2 and t3 of every row of the voucher into one figure. For example, row one with 2,
    ''' 3 and null and row two with "x", 1 and 4 give 2+3+1+4 = 10. Each column is checked on its
    ''' own, so one bad value skips only that value, not the whole row.
    ''' </summary>
    Function Item_Add_Field_Grand_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t1,t2,t3 from multivchotherinfo where   vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        Dim TMPGT As Double = 0
        ' The three column checks inside the loop are independent; reordering them does not change
        ' the sum.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While DatabaseHandles.Recordset2.EOF = False
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t1").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t1").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t1").Value)
                    End If
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t2").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t2").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t2").Value)
                    End If
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t3").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t3").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t3").Value)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        FINDSTR = NumberToWords.FormatAmount2(TMPGT, 2)
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Same three-column sum as Item_Add_Field_Grand_Total, but limited to items with itemsrno up
    ''' to and including TMPSRNO. This gives a running total: with items 1, 2 and 3 and TMPSRNO 2,
    ''' only items 1 and 2 are added.
    ''' </summary>
    Function Item_Add_Field_Sub_Total(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        ' The comparison is <=, so the current item is part of its own subtotal.
        qry = "select t1,t2,t3 from multivchotherinfo where  itemsrno<=" & TMPSRNO & "  and vchcode=" & TMPVCHCODE & " "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        Dim TMPGT As Double = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While DatabaseHandles.Recordset2.EOF = False
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t1").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t1").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t1").Value)
                    End If
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t2").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t2").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t2").Value)
                    End If
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("t3").Value) = False Then
                    If IsNumeric(DatabaseHandles.Recordset2.Fields("t3").Value) = True Then
                        TMPGT = TMPGT + CDbl(DatabaseHandles.Recordset2.Fields("t3").Value)
                    End If
                End If
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        FINDSTR = NumberToWords.FormatAmount2(TMPGT, 2)
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Reads t6 and t7 from the voucher's tran1 row and joins them with one space, giving the
    ''' preparation date and time as a single string.
    ''' </summary>
    Function Invoice_Prepration_Date_Time(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t6,t7 from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' Only the first column is checked for null. When it is null, the result stays empty
            ' whatever the second column holds.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value & " " & DatabaseHandles.Recordset2.Fields(1).Value
            End If

        End If
        Return FINDSTR
    End Function
    ''' <summary>
    ''' Reads t7 and t8 from the voucher's tran1 row and joins them with a space. Column t7 is the
    ''' same column that Invoice_Prepration_Date_Time uses as its second part.
    ''' </summary>
    Function Invoice_Removal_Date_Time(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim FINDSTR = ""

        Dim qry, TBLNAME As String
        qry = "select t7,t8 from tran1 where vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(qry, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TBLNAME = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' As in the preparation method, the null check covers only the first selected column,
            ' here t7.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FINDSTR = DatabaseHandles.Recordset2.Fields(0).Value & " " & DatabaseHandles.Recordset2.Fields(1).Value

            End If

        End If
        Return FINDSTR
    End Function
End Class
