' Fills a ListView with a voucher approval status report and also serves as the abort switch for a
' load that is already running. When RefreshReport is checked and ReportReload is already True,
' the call only raises the global abort flags and hides the progress bar. Otherwise it sets up the
' columns and header labels, builds a tran1 query from the ReportFilters entries, and adds one row
' per voucher. While adding rows it keeps a running amount total in the footer array and tags each
' row with its voucher keys. Every path ends at finishloaddis, which resets the globals and the
' progress bar.
Partial Public Class AuditApproveRepModule


    Public Sub loadMasterApproval6(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpentercnt As Long
        ' A second call while a report is flagged as loaded takes this branch. Setting reportAbort
        ' makes the row loop below stop before its next row, and the call then falls through to
        ' the shared cleanup.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
        ' Marks the report as loaded, so a later call with RefreshReport checked takes the abort
        ' branch instead of reloading.
        ReportReload = True
        LableHading.Text = "Voucher Status Report"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        clearHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The eight columns line up with VchInRange indexes 0 to 7 below, so adding or reordering
        ' a column means changing both together.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Status", 110, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By User", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Remarks", 150, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        addGridColor("MasterApproval6", MastList)
        ' The ReportFilters layout this method relies on: 0 is the from date, 1 the to date, 2 the
        ' voucher type name, 3 the status name, 4 is "ALL" or "ONE", and 5 is the user name used
        ' with "ONE".
        Lbl_Header2.Text = " Voucher Type : " & ReportFilters(2)
        If AppGlobals.Comp_CompanyDateType = eracDateType Then
            Lbl_Header3.Text = "From : " & FormatEracDate(CDate(ReportFilters(0))) & " To : " & FormatEracDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' The array has eleven slots, but only indexes 0 to 7 are filled, one for each column.
        Dim VchInRange(10) As String
        Dim tmpLI As ListViewItem
        Dim tmpsql As String
        tmpsql = "            select dated, vchno,vchtype, seriescode ,vchcode, approvalstatus , amount , [Approved By] as addby "
        tmpsql = tmpsql & " , (select name from master1 where code = tran1.v1 ) as partyname  "
        ' The remark subquery takes the newest MastervchApproval row with v2 = 2 for the voucher,
        ' ordered by t2 descending. Under Acc_Model it uses cstr; otherwise t2 is converted to
        ' varchar(30) first, so that sort compares text.
        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            tmpsql = tmpsql & " , (select  top 1 cstr(t4) from MastervchApproval where code = tran1.vchcode and v2 = 2 order by t2 desc ) as remark   "
        Else
            tmpsql = tmpsql & " , (select  top 1 t4 from MastervchApproval where code = tran1.vchcode and v2 = 2 order by convert( varchar(30) , t2) desc ) as remark   "
        End If

        tmpsql = tmpsql & "   from tran1 where "
        ' Both date bounds are inclusive.
        tmpsql = tmpsql & "   dated >= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(0)), 0, False) & " And dated <= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(1)), 0, False)
        ' Status names map to approvalstatus codes 0 to 6, and the same mapping runs in reverse
        ' when rows are filled. "All Status" or any unrecognised name adds no condition.
        If ReportFilters(3) = "All Status" Then
            'do nothing
        ElseIf ReportFilters(3) = "Not Required" Then
            tmpsql = tmpsql & " and approvalstatus = 0 "
        ElseIf ReportFilters(3) = "Unverified" Then
            tmpsql = tmpsql & " and approvalstatus = 1 "
        ElseIf ReportFilters(3) = "Rejected Verification" Then
            tmpsql = tmpsql & " and approvalstatus = 2 "
        ElseIf ReportFilters(3) = "Verified" Then
            tmpsql = tmpsql & " and approvalstatus = 3 "
        ElseIf ReportFilters(3) = "Unapproved" Then
            tmpsql = tmpsql & " and approvalstatus = 4 "
        ElseIf ReportFilters(3) = "Rejected Approval" Then
            tmpsql = tmpsql & " and approvalstatus = 5 "
        ElseIf ReportFilters(3) = "Approved" Then
            tmpsql = tmpsql & " and approvalstatus = 6 "
        End If
        If ReportFilters(4) = "ALL" Then
            'do nothing
        ElseIf ReportFilters(4) = "ONE" Then
            ' Single quotes in the user name are doubled, so a name containing an apostrophe stays
            ' inside the SQL literal.
            tmpsql = tmpsql & " and [Approved By] = '" & Replace(CStr(ReportFilters(5)), "'", "''") & "'"
        End If
        ' Each voucher type name maps to a numeric vchtype code. A name that matches nothing
        ' behaves like "All Vouchers" and leaves the query unfiltered.
        If ReportFilters(2) = "All Vouchers" Then
            'do nothing
            tmpsql = tmpsql + ""
        ElseIf ReportFilters(2) = "Sale Quotation" Then
            tmpsql = tmpsql & " and vchtype= " & 26
        ElseIf ReportFilters(2) = "Sale Order" Then
            tmpsql = tmpsql & " and vchtype= " & 12
        ElseIf ReportFilters(2) = "Sales" Then
            tmpsql = tmpsql & " and vchtype= " & 9
        ElseIf ReportFilters(2) = "Sales Return" Then
            tmpsql = tmpsql & " and vchtype= " & 3
        ElseIf ReportFilters(2) = "Purchase Quotation" Then
            tmpsql = tmpsql & " and vchtype= " & 27
        ElseIf ReportFilters(2) = "Purchase Order" Then
            tmpsql = tmpsql & " and vchtype= " & 13
        ElseIf ReportFilters(2) = "Purchase" Then
            tmpsql = tmpsql & " and vchtype= " & 2
        ElseIf ReportFilters(2) = "Purchase Return" Then
            tmpsql = tmpsql & " and vchtype= " & 10
        ElseIf ReportFilters(2) = "Delivery Note" Then
            tmpsql = tmpsql & " and vchtype= " & 11
        ElseIf ReportFilters(2) = "Material Receipt Note" Then
            tmpsql = tmpsql & " and vchtype =" & 4
        ElseIf ReportFilters(2) = "Stock Transfer" Then
            tmpsql = tmpsql & " and vchtype= " & 5
        ElseIf ReportFilters(2) = "Stock Journal" Then
            tmpsql = tmpsql & " and vchtype= " & 8
        ElseIf ReportFilters(2) = "Production" Then
            tmpsql = tmpsql & " and vchtype= " & 6
        ElseIf ReportFilters(2) = "Indent" Then
            tmpsql = tmpsql & " and vchtype= " & 31
        ElseIf ReportFilters(2) = "Work Order" Then
            tmpsql = tmpsql & " and vchtype= " & 30
        ElseIf ReportFilters(2) = "Payment" Then
            tmpsql = tmpsql & " and vchtype= " & 19
        ElseIf ReportFilters(2) = "Receipt" Then
            tmpsql = tmpsql & " and vchtype= " & 14
        ElseIf ReportFilters(2) = "Gate Pass In" Then
            tmpsql = tmpsql & " and vchtype= " & 28
        ElseIf ReportFilters(2) = "Gate Pass Out" Then
            tmpsql = tmpsql & " and vchtype= " & 29
        ElseIf ReportFilters(2) = "Internal Challan Issue" Then
            tmpsql = tmpsql & " and vchtype= " & 40
        ElseIf ReportFilters(2) = "Internal Challan Receipt" Then
            tmpsql = tmpsql & " and vchtype= " & 41

        End If
        tmpsql = tmpsql & " order by dated , vchno "
        Dim UsrRs As New ADODB.Recordset
        UsrRs = DBRunQueryC.RunSqlQueryReturn(tmpsql, 1)
        tmpentercnt = 1
        Do While Not UsrRs.EOF
            ' The abort check runs before each row. Rows already added stay in the list, and the
            ' footer prompt is skipped.
            If AppGlobals.reportAbort = True Then
                UsrRs.Close()
                GoTo finishloaddis
            End If
            ' tmpentercnt starts at 1, so the last row reaches 100. For example, row 3 of 40 gives
            ' 7.5, which becomes 8 when stored in the integer Value.
            PrgressBar.Value = (tmpentercnt / UsrRs.RecordCount) * 100
            tmpentercnt = tmpentercnt + 1
            ' The array is reused for every row. Without this reset, a NULL party, user or remark
            ' would show the previous row's value.
            VchInRange(0) = ""
            VchInRange(1) = ""
            VchInRange(2) = ""
            VchInRange(3) = ""
            VchInRange(4) = ""
            VchInRange(5) = ""
            VchInRange(6) = ""
            VchInRange(7) = ""
            If AppGlobals.Comp_CompanyDateType = eracDateType Then
                VchInRange(0) = FormatEracDate(CDate(UsrRs.Fields("Dated").Value))
            Else
                VchInRange(0) = Format(UsrRs.Fields("Dated").Value, "dd-MM-yyyy")
            End If
            VchInRange(1) = Trim(UsrRs.Fields("vchno").Value)
            VchInRange(2) = VchTypeInfo.Vchtype2ShortName(UsrRs.Fields("vchtype").Value)
            If Not IsDBNull(UsrRs.Fields("partyname").Value) Then VchInRange(3) = UsrRs.Fields("partyname").Value
            If Not IsDBNull(UsrRs.Fields("amount").Value) Then
                VchInRange(4) = FormatDecimalType(UsrRs.Fields("amount").Value, 2)
                ' The running total lives in Throw_Total_Footer(4), the same index as the Amount
                ' column, and a blank entry is treated as 0. For example, amounts 150 and 25.5
                ' give 150, then 175.5, each reformatted by FormatDecimalType with 2.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatDecimalType(CDbl(Throw_Total_Footer(4)) + CDbl(VchInRange(4)), 2)
            End If
            ' A status code outside 0 to 6 leaves the Status cell blank.
            If UsrRs.Fields("approvalstatus").Value = 0 Then
                VchInRange(5) = "Not Required"
            ElseIf UsrRs.Fields("approvalstatus").Value = 1 Then
                VchInRange(5) = "Unverified"
            ElseIf UsrRs.Fields("approvalstatus").Value = 2 Then
                VchInRange(5) = "Rejected Verification"
            ElseIf UsrRs.Fields("approvalstatus").Value = 3 Then
                VchInRange(5) = "Verified"
            ElseIf UsrRs.Fields("approvalstatus").Value = 4 Then
                VchInRange(5) = "Unapproved"
            ElseIf UsrRs.Fields("approvalstatus").Value = 5 Then
                VchInRange(5) = "Rejected Approval"
            ElseIf UsrRs.Fields("approvalstatus").Value = 6 Then
                VchInRange(5) = "Approved"
            End If
            If Not IsDBNull(UsrRs.Fields("addby").Value) Then VchInRange(6) = UsrRs.Fields("addby").Value
            If Not IsDBNull(UsrRs.Fields("remark").Value) Then VchInRange(7) = UsrRs.Fields("remark").Value
            tmpLI = New ListViewItem(VchInRange)
            ' The Tag packs vchcode, vchtype, seriescode and approvalstatus, each followed by ";".
            ' Any code that reads the selected row has to split on ";" in that order.
            tmpLI.Tag = UsrRs.Fields("vchcode").Value & ";" & UsrRs.Fields("vchtype").Value & ";" & UsrRs.Fields("seriescode").Value & ";" & UsrRs.Fields("approvalstatus").Value & ";"
            MastList.Items.Add(tmpLI)
            UsrRs.MoveNext()
        Loop
        UsrRs.Close()
        ' This prompt is set only when the loop runs to the end.
        Lbl_Footer3.Text = " Press F4 To Change Voucher Approval Status"
        Lbl_Footer3.ForeColor = Drawing.Color.Red
        End If
' Every path reaches this cleanup: the abort branch, an aborted loop, and a finished load.
' DoEvents lets the form repaint after the progress bar is hidden.
finishloaddis:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub



End Class
