' Lists vouchers awaiting approval action in a ListView with checkboxes. It takes vouchers from
' tran1 whose approvalstatus is 3 or 4 (and also 5 when ReportFilters(5) is "Y"), limited to a
' date range and to the optional user and voucher-type filters in ReportFilters, and adds their
' amounts into Throw_Total_Footer(4). Control passes through a reload guard, then header and
' column setup, then SQL assembly, then a loop over the recordset. Both normal completion and an
' abort end at the AbortProcedure cleanup. AppGlobals.reportAbort is shared state that lets the
' loop stop partway through.
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the voucher-type
    ''' label, 3 is "ALL" or "ONE", 4 is the user name, and 5 is "Y" to include status 5.
    ''' </summary>
    Public Sub loadMasterApproval4(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim mCtr1 As Long

        Dim Tmp_Entries_Detailed(12) As String
        Dim ListTmp As System.Windows.Forms.ListViewItem


        ' The first call arrives with ReportReload False, so it rebuilds the report and sets the
        ' flag. On later calls, having the refresh box checked skips the rebuild and goes straight
        ' to cleanup.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo AbortProcedure
        Else
            ReportReload = True
        End If

        LableHading.Text = "Pending Approvals"
        MastList.CheckBoxes = True
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' This runs before the loop, which then adds each row's amount into Throw_Total_Footer(4).
        Call fillheaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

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
        Lbl_Header2.Text = " Voucher Type : " & ReportFilters(2)

        If AppGlobals.Comp_CompanyDateType = BSDATE Then
            Lbl_Header3.Text = "From : " & as_bs(CType(ReportFilters(0), Date)) & " To : " & as_bs(CType(ReportFilters(1), Date))
        Else
            Lbl_Header3.Text = "From : " & Format(CType(ReportFilters(0), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(1), Date), "dd-MM-yyyy")
        End If

        Dim sql2 As String
        ' For vchtype 31, the value mapped to "Indent" below, amount1 is forced to 0. Those
        ' vouchers therefore show 0.00 and add nothing to the footer total.
        sql2 = "            select dated, vchno,vchtype,seriescode,vchcode, approvalstatus , iif(vchtype = 31,0,amount) as amount1 , [Approved By] as addby " & _
        " , (select name from master1 where code = tran1.v1 ) as partyname  "
        ' The remark is the newest MastervchApproval row with v2 = 2. The Acc_Model branch writes
        ' it with CStr, while the other branch uses the CONVERT syntax for its database.
        If ag = "Acc_Model" Then
            sql2 = sql2 & " , (select  top 1 cstr(t4) from MastervchApproval where code = tran1.vchcode and v2 = 2 order by t2 desc ) as remark   "
        Else
            sql2 = sql2 & " , (select  top 1 t4 from MastervchApproval where code = tran1.vchcode and v2 = 2 order by convert( varchar(30) , t2) desc ) as remark   "
        End If

        ' The IN list stays open so that status 5 can be added before the closing parenthesis.
        sql2 = sql2 & "   from tran1 where approvalstatus in (3,4  "
        If ReportFilters(5) = "Y" Then
            sql2 = sql2 & " ,5 "
        End If
        sql2 = sql2 & "  ) And dated >= " & FormatDateVB6_New(CDate(ReportFilters(0)), 0, False) & " And dated <= " & FormatDateVB6_New(CDate(ReportFilters(1)), 0, False)

        ' "ALL" adds no condition. "ONE" adds an exact match on [Approved By], with single quotes
        ' doubled. Any other value also adds no condition.
        If ReportFilters(3) = "ALL" Then
        ElseIf ReportFilters(3) = "ONE" Then
            sql2 = sql2 & " and [Approved By] = '" & Replace(CStr(ReportFilters(4)), "'", "''") & "'"
        End If

        ' Each label maps to one vchtype code. A label that matches nothing here adds no
        ' condition, so it behaves like "All Vouchers".
        If ReportFilters(2) = "All Vouchers" Then
            sql2 = sql2 & ""
        ElseIf ReportFilters(2) = "Sale Quotation" Then
            sql2 = sql2 & " and vchtype= " & 26
        ElseIf ReportFilters(2) = "Sale Order" Then
            sql2 = sql2 & " and vchtype= " & 12
        ElseIf ReportFilters(2) = "Sales" Then
            sql2 = sql2 & " and vchtype= " & 9
        ElseIf ReportFilters(2) = "Sales Return" Then
            sql2 = sql2 & " and vchtype= " & 3
        ElseIf ReportFilters(2) = "Purchase Quotation" Then
            sql2 = sql2 & " and vchtype= " & 27
        ElseIf ReportFilters(2) = "Purchase Order" Then
            sql2 = sql2 & " and vchtype= " & 13
        ElseIf ReportFilters(2) = "Purchase" Then
            sql2 = sql2 & " and vchtype= " & 2
        ElseIf ReportFilters(2) = "Purchase Return" Then
            sql2 = sql2 & " and vchtype= " & 10
        ElseIf ReportFilters(2) = "Delivery Note" Then
            sql2 = sql2 & " and vchtype= " & 11
        ElseIf ReportFilters(2) = "Material Receipt Note" Then
            sql2 = sql2 & " and vchtype =" & 4
        ElseIf ReportFilters(2) = "Stock Transfer" Then
            sql2 = sql2 & " and vchtype= " & 5
        ElseIf ReportFilters(2) = "Stock Journal" Then
            sql2 = sql2 & " and vchtype= " & 8
        ElseIf ReportFilters(2) = "Production" Then
            sql2 = sql2 & " and vchtype= " & 6
        ElseIf ReportFilters(2) = "Indent" Then
            sql2 = sql2 & " and vchtype= " & 31
        ElseIf ReportFilters(2) = "Work Order" Then
            sql2 = sql2 & " and vchtype= " & 30

        ElseIf ReportFilters(2) = "Payment" Then
            sql2 = sql2 & " and vchtype= " & 19
        ElseIf ReportFilters(2) = "Receipt" Then
            sql2 = sql2 & " and vchtype= " & 14

        ElseIf ReportFilters(2) = "Gate Pass In" Then
            sql2 = sql2 & " and vchtype= " & 28
        ElseIf ReportFilters(2) = "Gate Pass Out" Then
            sql2 = sql2 & " and vchtype= " & 29

        ElseIf ReportFilters(2) = "Internal Challan Issue" Then
            sql2 = sql2 & " and vchtype= " & 40
        ElseIf ReportFilters(2) = "Internal Challan Receipt" Then
            sql2 = sql2 & " and vchtype= " & 41
        End If

        sql2 = sql2 & " order by  dated, vchno "

        Dim rsmast As New ADODB.Recordset
        rsmast = QueryExecutor.RunSqlQueryReturn(sql2, 1)
        ' The counter starts at 1, so the first row already shows progress. With 4 records, the
        ' bar reads 25, 50, 75 and 100.
        mCtr1 = 1
TmpFolder:

        Do While rsmast.EOF = False

            ' This check runs once per row, so an abort raised elsewhere stops filling the list at
            ' the next record.
            If AppGlobals.reportAbort Then
                GoTo AbortProcedure
            End If

            PrgressBar.Value = CInt((mCtr1 / rsmast.RecordCount) * 100)
            mCtr1 = mCtr1 + 1

            ' The same array is reused for every row, and null fields skip their assignment.
            ' Clearing slots 0 to 7 stops the previous row's values from appearing in the next
            ' row.
            Tmp_Entries_Detailed(0) = ""
            Tmp_Entries_Detailed(1) = ""
            Tmp_Entries_Detailed(2) = ""
            Tmp_Entries_Detailed(3) = ""
            Tmp_Entries_Detailed(4) = ""
            Tmp_Entries_Detailed(5) = ""
            Tmp_Entries_Detailed(6) = ""
            Tmp_Entries_Detailed(7) = ""

            If AppGlobals.Comp_CompanyDateType = BSDATE Then
                Tmp_Entries_Detailed(0) = as_bs(rsmast.Fields("Dated").Value)
            Else
                Tmp_Entries_Detailed(0) = Format(rsmast.Fields("Dated").Value, "dd-MM-yyyy")
            End If
            Tmp_Entries_Detailed(1) = Trim(rsmast.Fields("vchno").Value)
            Tmp_Entries_Detailed(2) = MasterData.Vchtype2ShortName(rsmast.Fields("vchtype").Value)
            If IsDBNull(rsmast.Fields("partyname").Value) = False Then Tmp_Entries_Detailed(3) = rsmast.Fields("partyname").Value
            If IsDBNull(rsmast.Fields("amount1").Value) = False Then
                Tmp_Entries_Detailed(4) = FormatDecimal(CDbl(rsmast.Fields("amount1").Value), 2)
                ' An empty footer slot is seeded with 0 so that CDbl can parse it. The running
                ' total is re-formatted to two decimals after each add, so amounts 1250.5 and 99.5
                ' give a total of 1350.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatDecimal((CDbl(Throw_Total_Footer(4)) + CDbl(Tmp_Entries_Detailed(4))), 2)
            End If


            ' The query only returns statuses 3, 4 and 5, and each maps to its own label here.
            If rsmast.Fields("approvalstatus").Value = 3 Then
                Tmp_Entries_Detailed(5) = "Verified"
            ElseIf rsmast.Fields("approvalstatus").Value = 4 Then
                Tmp_Entries_Detailed(5) = "Unapproved"
            ElseIf rsmast.Fields("approvalstatus").Value = 5 Then
                Tmp_Entries_Detailed(5) = "Rejected Approved"
            End If
            If IsDBNull(rsmast.Fields("addby").Value) = False Then Tmp_Entries_Detailed(6) = rsmast.Fields("addby").Value
            If IsDBNull(rsmast.Fields("remark").Value) = False Then Tmp_Entries_Detailed(7) = rsmast.Fields("remark").Value

            ListTmp = New ListViewItem(Tmp_Entries_Detailed)
            ' The Tag holds "vchcode;vchtype;seriescode;approvalstatus;" with a trailing
            ' semicolon. These are the keys for acting on the checked voucher later.
            ListTmp.Tag = rsmast.Fields("vchcode").Value & ";" & rsmast.Fields("vchtype").Value & ";" & rsmast.Fields("seriescode").Value & ";" & rsmast.Fields("approvalstatus").Value & ";"
            MastList.Items.Add(ListTmp)

            rsmast.MoveNext()
        Loop

        ' This hint is set only when the loop finishes, because an abort jumps past it.
        Lbl_Footer3.Text = " Press F4 To Change Voucher Approval Status"
        Lbl_Footer3.ForeColor = Color.Red
AbortProcedure:
        ' When the early GoTo arrives from the reload guard, the Dim ... As New line was never run
        ' and rsmast is Nothing. The Nothing check prevents a failure in that case.
        If rsmast IsNot Nothing AndAlso rsmast.State = ADODB.ObjectStateEnum.adStateOpen Then rsmast.Close()
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True after every run. Unless it is cleared before the next call, the
        ' loop's abort check would stop at the first row.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
