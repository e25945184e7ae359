' Builds printable field values for one voucher from the tran2 and master1 tables, one function
' per field, each taking a voucher code and a serial number. Every function takes the same path:
' it builds a SELECT, closes the shared DatabaseHandles.Recordset2 if it is open, reopens it on
' Connection2, and turns the first column of the current row into a string. Each returns an empty
' string when no row comes back or the value is NULL. Because they all reuse one recordset, each
' call discards what Recordset2 held before, so a caller must read any values it needs before
' calling the next function. Totals are printed without their sign.
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports ADODB.ObjectStateEnum

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Sums V8 over the voucher's TranType=1 rows whose SrNo is below 1000. TMPSRNO does not narrow
    ''' the query, so every serial number gives the same total for a voucher.
    ''' </summary>
    Function Generated_Total_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Generated_Total_Sub_Qty = ""
        SQRY = "select sum(V8) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo<1000  "
        ' Recordset2 is shared by every function here and stays open after each call. It must be
        ' closed before Open, because reopening an open ADODB recordset raises an error.
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        ' SUM always yields one row, which is NULL when nothing matches. The IsDBNull test is
        ' therefore what turns "no matching rows" into the empty result.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Generated_Total_Sub_Qty = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
                ' Negative sums are shown as their absolute value. For example, a sum of -12.5 is
                ' reformatted from 12.5, so the caller cannot tell the sign from the string.
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Generated_Total_Sub_Qty = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value * -1)
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums V11 over the voucher's rows with SrNo above 1000, the counterpart of
    ''' Generated_Total_Amount. A row with SrNo exactly 1000 is counted by neither function.
    ''' </summary>
    Function Consumed_Total_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Consumed_Total_Amount = ""
        ' The strict > here and the < in the other totals leave SrNo 1000 out of both groups.
        SQRY = "select sum(v11) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo>1000  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' FormatAmount2 gets the raw sum and 2. A sum of -40 reaches it as 40, just as in
                ' the quantity total.
                Consumed_Total_Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Consumed_Total_Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Same filter as Generated_Total_Sub_Qty (SrNo below 1000) but sums V11 and formats through
    ''' NumberToWords.FormatAmount2 instead of KPSubQtyFormat.
    ''' </summary>
    Function Generated_Total_Amount(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Generated_Total_Amount = ""
        SQRY = "select sum(V11) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo<1000  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Generated_Total_Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Generated_Total_Amount = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value * -1, 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the master1 name whose code equals the v25 stored on one voucher row, picked out by
    ''' both the voucher code and the serial number.
    ''' </summary>
    Function Voucher_Item_Worker(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker = ""
        ' The IN subquery gives no rows, and so an empty result, when the serial number does not
        ' exist or v25 matches no master1 code.
        SQRY = "select name from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        ' Only the current (first) row is read. If several master1 rows matched, the rest would be
        ' ignored.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Goes one level further than Voucher_Item_Worker. It looks up the master1 record for v25,
    ''' follows its ParentGrp code to another master1 record, and returns that record's name.
    ''' </summary>
    Function Voucher_Item_Worker_Group(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Group = ""
        ' Each nested IN yields nothing if its link is missing. A worker with no ParentGrp, or a
        ' ParentGrp that is not a master1 code, therefore gives an empty string.
        SQRY = "select name from master1 where code in (select ParentGrp from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & "))  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Group = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same v25 lookup as Voucher_Item_Worker, but returns master1 column T1 instead of name.
    ''' </summary>
    Function Voucher_Item_Worker_Phone(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Phone = ""
        SQRY = "select T1 from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Phone = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns master1 column T3 for the v25 worker. Add2, Add3 and Add4 below repeat this with T4,
    ''' T5 and T6.
    ''' </summary>
    Function Voucher_Item_Worker_Add1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Add1 = ""
        SQRY = "select T3 from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Add1 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Voucher_Item_Worker_Add1, reading T4.
    ''' </summary>
    Function Voucher_Item_Worker_Add2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Add2 = ""
        SQRY = "select T4 from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Add2 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Voucher_Item_Worker_Add1, reading T5.
    ''' </summary>
    Function Voucher_Item_Worker_Add3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Add3 = ""
        SQRY = "select T5 from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Add3 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function


    ''' <summary>
    ''' Same lookup as Voucher_Item_Worker_Add1, reading T6.
    ''' </summary>
    Function Voucher_Item_Worker_Add4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Worker_Add4 = ""
        SQRY = "select T6 from master1 where code in (select v25 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Worker_Add4 = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves v26 instead of v25 on the chosen row to a master1 name. The path is otherwise
    ''' identical to Voucher_Item_Worker.
    ''' </summary>
    Function Voucher_Item_Machine(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Machine = ""
        SQRY = "select name from master1 where code in (select v26 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo=" & TMPSRNO & ")  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                Voucher_Item_Machine = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads v15 directly from the chosen tran2 row, with no master1 lookup and no number
    ''' formatting.
    ''' </summary>
    Function Voucher_Item_Wastage(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_Wastage = ""
        SQRY = "select v15 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo = " & TMPSRNO & "  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The field value goes through Visual Basic's implicit conversion to String, so a
                ' numeric v15 prints in its default text form, not through FormatAmount2.
                Voucher_Item_Wastage = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Turns the numeric v13 code on the chosen row into a fixed label.
    ''' </summary>
    Function Voucher_Item_WorkingArea(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_WorkingArea = ""
        SQRY = "select v13 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo = " & TMPSRNO & "  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Only codes 1, 2 and 3 have labels. Any other non-NULL value, such as 0 or 4,
                ' falls through every branch and leaves the result as the empty string.
                If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Voucher_Item_WorkingArea = "In-house"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Voucher_Item_WorkingArea = "OS.Job Work"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 3 Then
                    Voucher_Item_WorkingArea = "Open Area"
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Turns the numeric v14 code on the chosen row into a fixed label.
    ''' </summary>
    Function Voucher_Item_ModeType(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim RetStr, SQRY As String
        Voucher_Item_ModeType = ""
        SQRY = "select v14 from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo = " & TMPSRNO & "  "
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Codes 1 to 4 each map to one label. Any other value returns the empty string,
                ' the same as a missing row or a NULL.
                If DatabaseHandles.Recordset2.Fields(0).Value = 1 Then
                    Voucher_Item_ModeType = "Output Goods"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 2 Then
                    Voucher_Item_ModeType = "Input Goods"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 3 Then
                    Voucher_Item_ModeType = "Issued"
                ElseIf DatabaseHandles.Recordset2.Fields(0).Value = 4 Then
                    Voucher_Item_ModeType = "Received"
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Totals V1 across the chosen row's group: every TranType=1 row of the same voucher that
    ''' shares its V12, V13 and V14 values. The chosen row is included.
    ''' </summary>
    Function WorkOrder_Total_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        Dim SQRY, RetStr As String
        WorkOrder_Total_Qty = ""
        ' The correlated subquery compares each T2 row with the outer Tran2 row. For example, if
        ' rows 1 and 3 both have V12=5, V13=1 and V14=2 with V1 of 4 and 6, Amt is 10 for either
        ' serial number. If any of the three columns is NULL, the equality fails, so Amt is NULL
        ' and the result is empty.
        SQRY = "Select V1, (Select   SUM(T2.V1) From Tran2 as T2 where T2.TranType=1 and  T2.Vchcode=Tran2.VchCode  and   T2.V12=Tran2.V12   and   T2.V13=Tran2.V13   and   T2.V14=Tran2.V14  )  as Amt  From Tran2   Where VchCode=" & TMPVCHCODE & "  and TranType=1 and SrNo=" & TMPSRNO
        If DatabaseHandles.Recordset2.State = adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQRY, DatabaseHandles.Connection2, adOpenDynamic, adLockOptimistic)
        RetStr = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The column is read by its alias Amt instead of by position, because position 0 holds
            ' the row's own V1.
            If IsDBNull(DatabaseHandles.Recordset2.Fields("Amt").Value) = False Then
                WorkOrder_Total_Qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("Amt").Value, 2)
                ' As with the other totals, a negative group sum is printed without its sign; -10
                ' is formatted as 10.
                If DatabaseHandles.Recordset2.Fields("Amt").Value < 0 Then WorkOrder_Total_Qty = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields("Amt").Value * -1, 2)
            End If
        End If
    End Function

End Class
