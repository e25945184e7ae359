' Fills a ListView with cash flow reports built from SQL over the tran2 and master1 tables:
' loadCashFlowDetailsLst sums cash inflow or outflow per account for a chosen group, and
' loadCashFlowLedger lists the individual vouchers for a single account. Both methods share one
' pattern: skip the reload when refresh is checked and a load already ran, reset the list and
' columns, build a date window and a voucher-type exclusion, then run one query and add one row
' per record. While adding rows, both add each amount into a footer total array. On exit, both
' clear the AppGlobals abort flags and hide the progress bar.
Imports GALRAZO.GlobalModule
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' Reads ReportFilters(0) as a group name, (1) and (2) as the date range, and (3) as the
    ''' direction, where "INFLOW" selects positive v8 and any other value selects negative v8. It
    ''' writes one row per account into MastList and running totals into Throw_Total_Footer(1).
    ''' </summary>
    Public Sub loadCashFlowDetailsLst(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim QueryClient As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' When refresh is checked and a load has already happened, nothing is queried and the
        ' existing rows stay; only the trailing flag and progress-bar cleanup at the end of the
        ' method runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here makes the next call with RefreshReport
            ' checked take the skip branch above.
            ReportReload = True

            Dim AndCondition As String = ""
            If ReportFilters(3) = "INFLOW" Then
                LableHading.Text = "Cash Inflow Details"
                AndCondition = " and v8>0"
            Else
                LableHading.Text = "Cash Outflow Details"
                AndCondition = " and v8<0"
            End If
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            Dim Rs As New Recordset
            Dim Rs2 As New Recordset
            Dim Rs3 As New Recordset
            MastList.Columns.Add("Account", 500, HorizontalAlignment.Left)
            If ReportFilters(3) = "INFLOW" Then
                MastList.Columns.Add("Cash In", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Cash Out", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Runs after the fixed columns are added, so fillMastListColoumns sees the two-column
            ' layout under the "CashFlowDetailsLst" key.
            fillMastListColoumns("CashFlowDetailsLst", MastList)
            Dim SubItem(12) As String
            Dim LstItem As New ListViewItem
            ' Footer captions are set before the loop, which then writes its totals into
            ' Throw_Total_Footer.
            SetFooterCaptionText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim CheckJobworkVchtype As String
            ' The two exclusion lists differ only by voucher type 39, which is excluded only when
            ' the job-work transfer quantity setting is off. Both lists also drop vouchers that
            ' have a tran1 row with adjrectype 25 or 8 and vchtype 2 or 9.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                CheckJobworkVchtype = " and vchtype not in( 26,27,30,31,32,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            Else
                CheckJobworkVchtype = " and vchtype not in( 26,27,30,31,32,39,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            End If
            If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                Lbl_Header4.Text = "Date From : " & ToLocalDateString(CDate(ReportFilters(1))) & " To : " & ToLocalDateString(CDate(ReportFilters(2)))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Dim openningbal, inflowbal, InTotalbal, outflowbal, OutTotalbal As Double
            openningbal = 0
            inflowbal = 0
            InTotalbal = 0
            outflowbal = 0
            OutTotalbal = 0
            Dim MCondition As String = ""
            ' The lower bound is inclusive and the upper bound is strict, so a row dated exactly
            ' at the GetDateString value of ReportFilters(2) falls outside the window.
            MCondition = "dated>= " & GetDateString(ReportFilters(1), 0, False) & " and dated < " & GetDateString(ReportFilters(2), 0, False) & ""
            Dim i As Integer = 0
            ' Selects the vouchers in the window that touch an account whose parent group is 111
            ' or 112; only these vouchers count toward the report.
            Dim cfvch As String = "select vchcode from tran2 where " & MCondition & " " & CheckJobworkVchtype & " and trantype=0 and mastercode1 in(select code from master1 as m where m.parentgrp in (111,112)) group by vchcode"

            ' Within those vouchers, sums v8 per counter-account under the chosen group, using the
            ' sign filter from AndCondition. Accounts under groups 111 and 112 are themselves left
            ' out, so each row shows the other side of the cash movement.
            Dim CQuery As String = "select mastercode1,(select name from master1 as m3 where m3.code=tran2.mastercode1) as accname,sum(v8) as inflowbal " _
                           & "from tran2 where " & MCondition & " " & CheckJobworkVchtype & " " & AndCondition & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & GroupName2ChildCodes(CStr(ReportFilters(0)), False) & "-1)) and vchcode in (" & cfvch & ") and trantype=0 and mastercode1 not in(select code from master1 as m where m.parentgrp in (111,112)) group by mastercode1"
            Rs3 = QueryClient.RunSqlQueryReturn(sqlQuery:=CQuery, DB:=1)
            Do While Rs3.EOF = False
                ' A null sum leaves inflowbal at the value it held before this row.
                If IsDBNull(Rs3.Fields("inflowbal").Value) = False Then
                    inflowbal = CDbl(Rs3.Fields("inflowbal").Value)

                End If
                SubItem(0) = ""
                SubItem(1) = ""
                SubItem(2) = ""
                SubItem(3) = ""
                SubItem(4) = ""
                SubItem(5) = ""
                SubItem(6) = ""
                SubItem(7) = ""
                SubItem(8) = ""
                SubItem(9) = ""
                SubItem(10) = ""
                SubItem(11) = ""
                i = 0
                ' Outflow sums come back negative, so the sign is flipped for display; a sum of
                ' -120 shows as 120.00 in the Cash Out column.
                If inflowbal < 0 Then inflowbal *= -1
                SubItem(i) = Rs3.Fields("accname").Value
                i = i + 1
                SubItem(i) = ReformatNumber(inflowbal, 2)
                ' A blank footer slot is seeded with 0 before adding. For example, an empty slot
                ' followed by rows of 120 and 30.5 ends as 150.50 after the two ReformatNumber
                ' calls.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = ReformatNumber(CDbl(Throw_Total_Footer(i)) + inflowbal, 2)
                i += 1
                LstItem = New ListViewItem(SubItem)
                ' The tag holds the account name, both dates and the direction, in the same order
                ' that loadCashFlowLedger reads ReportFilters(0) through (3).
                LstItem.Tag = "CashFlowLedger;" & Rs3.Fields("accname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";"
                MastList.Items.Add(LstItem)
                Rs3.MoveNext()
            Loop
        End If

        ' Runs on both branches, so the abort flags are reset and the progress bar is hidden
        ' whether the load ran or was skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Has the same signature as loadCashFlowDetailsLst, but ReportFilters(0) is an account name,
    ''' which MasterName2Code turns into a code. Each output row is one voucher for that account,
    ''' not a per-account total.
    ''' </summary>
    Public Sub loadCashFlowLedger(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MasterClient As GALRAZO.MasterService = AppGlobals.MasterData
        Dim QueryClient As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            Dim AndCondition As String = ""
            If ReportFilters(3) = "INFLOW" Then
                LableHading.Text = "Cash Inflow Ledger"
                AndCondition = " and v8>0"
            Else
                LableHading.Text = "Cash Outflow Ledger"
                AndCondition = " and v8<0"
            End If
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            SetFooterCaptionText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim Rs As New Recordset
            Dim Rs2 As New Recordset
            Dim Rs3 As New Recordset
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            If ReportFilters(3) = "INFLOW" Then
                MastList.Columns.Add("Cash In", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Cash Out", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            fillMastListColoumns("CashFlowLedger", MastList)
            Dim SubItem(12) As String
            Dim LstItem As New ListViewItem
            Dim CheckJobworkVchtype As String
            ' Adds voucher types 12 and 13 to the exclusions used by the details report. Because
            ' of this, the ledger rows for an account can add up to less than that account's row
            ' in the details report.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                CheckJobworkVchtype = " and vchtype not in(12,13,26,27,30,31,32,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            Else
                CheckJobworkVchtype = " and vchtype not in(12,13,26,27,30,31,32,39,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            End If
            If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                Lbl_Header4.Text = "Date From : " & ToLocalDateString(CDate(ReportFilters(1))) & " To : " & ToLocalDateString(CDate(ReportFilters(2)))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Dim openningbal, inflowbal, InTotalbal, outflowbal, OutTotalbal As Double
            openningbal = 0
            inflowbal = 0
            InTotalbal = 0
            outflowbal = 0
            OutTotalbal = 0
            Dim MCondition As String = ""
            MCondition = "dated>= " & GetDateString(ReportFilters(1), 0, False) & " and dated < " & GetDateString(ReportFilters(2), 0, False) & ""
            Dim i As Integer = 0
            Dim cfvch As String = "select vchcode from tran2 where " & MCondition & " " & CheckJobworkVchtype & " and trantype=0 and mastercode1 in(select code from master1 as m where m.parentgrp in (111,112)) group by vchcode"

            ' Grouping by voucher, date, number, type and series, together with the account, gives
            ' one summed line per voucher for the account. As in the details query, only vouchers
            ' from cfvch are included.
            Dim CQuery As String = "select dated,vchno,vchcode,seriescode,vchtype,mastercode1,(select name from master1 as m3 where m3.code=tran2.mastercode1) as accname,sum(v8) as inflowbal " _
                                & "from tran2 where " & MCondition & " " & CheckJobworkVchtype & " " & AndCondition & " and mastercode1 in (" & CStr(MasterClient.MasterName2Code(CStr(ReportFilters(0)), 2, 0)) & ") and vchcode in (" & cfvch & ") and trantype=0 group by mastercode1,dated,vchno,vchcode,vchtype,seriescode"

            Rs3 = QueryClient.RunSqlQueryReturn(sqlQuery:=CQuery, DB:=1)
            Do While Rs3.EOF = False
                If IsDBNull(Rs3.Fields("inflowbal").Value) = False Then
                    inflowbal = CDbl(Rs3.Fields("inflowbal").Value)

                End If
                SubItem(0) = ""
                SubItem(1) = ""
                SubItem(2) = ""
                SubItem(3) = ""
                SubItem(4) = ""
                SubItem(5) = ""
                SubItem(6) = ""
                SubItem(7) = ""
                SubItem(8) = ""
                SubItem(9) = ""
                SubItem(10) = ""
                SubItem(11) = ""
                i = 0
                If inflowbal < 0 Then inflowbal *= -1
                ' The date column follows the company date type, in the same way as the header
                ' text built above.
                If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                    SubItem(i) = ToLocalDateString(CDate(Rs3.Fields("dated").Value))
                Else
                    SubItem(i) = Format(Rs3.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                ' The voucher type number is shown through MasterClient.Vchtype2ShortName rather
                ' than as the raw code.
                SubItem(i) = MasterClient.Vchtype2ShortName(CLng(Rs3.Fields("vchtype").Value))
                i = i + 1
                SubItem(i) = Rs3.Fields("vchno").Value
                i = i + 1
                SubItem(i) = Rs3.Fields("accname").Value
                i = i + 1
                SubItem(i) = ReformatNumber(inflowbal, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = ReformatNumber(CDbl(Throw_Total_Footer(i)) + inflowbal, 2)
                i += 1
                LstItem = New ListViewItem(SubItem)
                ' The tag holds the voucher code, type and series code separated by semicolons,
                ' with a trailing semicolon.
                LstItem.Tag = Rs3.Fields("vchcode").Value & ";" & Rs3.Fields("vchtype").Value & ";" & Rs3.Fields("seriescode").Value & ";"
                MastList.Items.Add(LstItem)
                Rs3.MoveNext()
            Loop
        End If

        ' This cleanup is the same as at the end of the details method and runs whether or not the
        ' query was executed.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
