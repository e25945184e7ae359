' Fills a ListView with a material-required summary read from the reportloaddata table, one row
' per record, with each quantity formatted to two decimals. The RefreshReport checkbox and the
' ReportReload flag together make a second call with both set act as a stop request rather than a
' new load. A load clears the list, builds nine columns, hands the list to GetReportFilters, then
' streams the recordset, checking reportAbort before each row. Every exit path ends at the ext
' label, which closes the recordset, sets tmpentercnt and reportAbort to True, and hides the
' progress bar.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SQLite

Partial Public Class MixReport


    Public Sub LoadMRPReport2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
    ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
    ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
    ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
    ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
    ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ClsMain As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim bkRowCount As Long
        ' When both are true, this call only raises the stop flags and leaves the list untouched.
        ' The recordset was never opened, so cleanup at ext sees it as Nothing.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo ext
        End If
        ' Marks a load as started, so a later call with RefreshReport checked takes the stop
        ' branch above.
        ReportReload = True
        ' Errors after this point do not stop the method. A failing statement is skipped and
        ' execution moves on to the next line.
        On Error Resume Next
        LableHading.Text = "Material Required Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        HideLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Raw Material", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Avl. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Final Deficiency", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Requisition Qty.", 120, HorizontalAlignment.Right)
        GetReportFilters("MRPReport2", MastList)
        Dim newRw As String()
        ' The array has 21 entries, but only entries 0 to 8 are filled, matching the nine columns.
        newRw = New String(20) {}
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim itm As ListViewItem
        Dim strSql As String = ""
        ' Aliases map the generic columns to report fields. Ordering by v1 keeps the source
        ' sequence.
        strSql = " SELECT v1 as srno, t1 as itemName, t3 as itmQty, t4 as itmUnit, " & _
        "t5 as rawName, t6 as reqQty, t7 as reqUnit, t8 as avlQty, t12 as defQty, t13 as reqsQty " & _
        "from reportloaddata order by v1 "

        Dim rsTmp As New ADODB.Recordset
        rsTmp = ClsMain.RunTmpSqlQueryExecute(strSql, 1)
        Dim itm_name As String
        itm_name = ""
        Dim tu_name As String = ""
        Dim ib_st As String = ""
        Dim ip_base_name As String = ""
        Dim tub_no As String = ""
        Dim tp_base_no As String = ""
        Dim rb_base_name As String = ""

        Dim Qty As String = ""
        Dim pno As String = ""

        ' A missing or closed recordset skips straight to cleanup and leaves only the headers.
        If rsTmp Is Nothing OrElse rsTmp.State = ADODB.ObjectStateEnum.adStateClosed Then GoTo ext
        While Not rsTmp.EOF
            ' reportAbort is checked once per record, so a stop takes effect between rows, not
            ' within one.
            If reportAbort = True Then
                Exit While
            End If
            ' The percentage is computed before the counter is incremented. With 4 records the bar
            ' shows 0, 25, 50 and 75, and never reaches 100 inside the loop.
            PrgressBar.Value = CInt((bkRowCount / rsTmp.RecordCount) * 100)
            bkRowCount = bkRowCount + 1
            ' Each cell is reset every pass. If CDbl fails on an empty quantity and the statement
            ' is skipped, the cell stays empty instead of holding the previous row's value.
            newRw(0) = ""
            newRw(1) = ""
            newRw(2) = ""
            newRw(3) = ""
            newRw(4) = ""
            newRw(5) = ""
            newRw(6) = ""
            newRw(7) = ""
            newRw(8) = ""

            itm_name = ""
            pno = ""
            tu_name = ""
            ib_st = ""
            Qty = ""
            ip_base_name = ""

            tub_no = ""
            tp_base_no = ""
            rb_base_name = ""

            'itemName, itmQty, itmUnit, rawName, reqQty, reqUnit, avlQty, defQty, reqsQty

            If (IsDBNull(rsTmp.Fields("itemName").Value) = False) Then itm_name = rsTmp.Fields("itemName").Value
            ' Null fields leave the variable at its empty reset value.
            If (IsDBNull(rsTmp.Fields("itmQty").Value) = False) Then pno = rsTmp.Fields("itmQty").Value
            If (IsDBNull(rsTmp.Fields("itmUnit").Value) = False) Then tu_name = rsTmp.Fields("itmUnit").Value
            If (IsDBNull(rsTmp.Fields("rawName").Value) = False) Then ib_st = rsTmp.Fields("rawName").Value
            If (IsDBNull(rsTmp.Fields("reqQty").Value) = False) Then Qty = rsTmp.Fields("reqQty").Value
            If (IsDBNull(rsTmp.Fields("reqUnit").Value) = False) Then ip_base_name = rsTmp.Fields("reqUnit").Value
            If (IsDBNull(rsTmp.Fields("avlQty").Value) = False) Then tub_no = rsTmp.Fields("avlQty").Value

            If (IsDBNull(rsTmp.Fields("defQty").Value) = False) Then tp_base_no = rsTmp.Fields("defQty").Value
            If (IsDBNull(rsTmp.Fields("reqsQty").Value) = False) Then rb_base_name = rsTmp.Fields("reqsQty").Value


            newRw(0) = itm_name
            ' CDbl("") raises an error. Under Resume Next the assignment is skipped, so a null
            ' quantity shows as a blank cell.
            newRw(1) = CStr(formatNum(CDbl(pno), 2))
            newRw(2) = tu_name
            newRw(3) = ib_st
            newRw(4) = CStr(formatNum(CDbl(Qty), 2))
            newRw(5) = ip_base_name
            newRw(6) = CStr(formatNum(CDbl(tub_no), 2))
            newRw(7) = CStr(formatNum(CDbl(tp_base_no), 2))
            newRw(8) = CStr(formatNum(CDbl(rb_base_name), 2))

            itm = New ListViewItem(newRw)
            MastList.Items.Add(itm)
            rsTmp.MoveNext()
        End While
ext:
        ' This covers both the early jump and a normal end. It closes the recordset only if it
        ' exists and is still open.
        If rsTmp IsNot Nothing AndAlso rsTmp.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTmp.Close()
        tmpentercnt = True
        ' This is set on every exit, including after a complete load.
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
