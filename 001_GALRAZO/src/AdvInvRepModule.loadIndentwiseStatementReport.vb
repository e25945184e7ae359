' Fills a ListView with an indent statement: one row per grouped indent line and, optionally, rows
' under it for the vouchers that adjusted it. A guard at the start turns a repeat call into a stop
' request. Otherwise the method picks the parameter setup from the item filter and builds the
' columns from the filter flags. It then runs one grouped query for the chosen dates, machine
' centres, items and series, and fills each row in the same order as the header. The shared
' counter Rcnt indexes both the row cells and Throw_Total_Footer, so footer totals land under
' their columns; ReportVars.reportAbort and tmpentercnt are left True at the end.
Imports System.Math
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Management
Partial Public Class AdvInvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 to 2 choose machine centres (mode, group, name), 3 to 5
    ''' choose items (mode, group, item or category name), 6 is the series and 7 and 8 the date
    ''' range. 9 names the master1 column used for the item name and 10 the unit. 11 is the price
    ''' and amount flag, 12 adjustments, 14 parameters, 15 unapproved vouchers and 16 adjustment ref
    ''' numbers. Throw_Total_Footer gathers running totals for each column by index.
    ''' </summary>
    Sub loadIndentwiseStatementReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        ' When the refresh box is ticked and a load has already been flagged, this call acts as a
        ' stop. It raises reportAbort, which both record loops below test on each pass, hides the
        ' progress bar and returns without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Marks the load as started, so the next call made while RefreshReport is ticked takes the
        ' stop branch above.
        ReportReload = True
        Dim Paraapplicable1 As Boolean, Paraapplicable2 As Boolean
        Dim Paraapplicable3 As Boolean, Paraapplicable4 As Boolean
        Dim Paraapplicable5 As Boolean, Paraapplicable6 As Boolean
        Dim Paraapplicable7 As Boolean, Paraapplicable8 As Boolean
        Dim Paraapplicable9 As Boolean, Paraapplicable10 As Boolean
        Dim Paraapplicable11 As Boolean, Paraapplicable12 As Boolean
        Dim parentMgrpCode As Long, ParamConfigDetails As MasterConfig.udtMasterItemGrp
        Dim ParaConfig As ConfigurationInfo.udtInvParameterSetting
        LableHading.Text = "Indent Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' -1 selects the general parameter setup. ONE uses the parent group of the named item, and
        ' GROUP uses the named group's own code. Both lookups pass the master type codes written
        ' here.
        parentMgrpCode = -1
        If ReportFilters.Item(3) = "ONE" Then
            parentMgrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0))
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            parentMgrpCode = MasterData.MasterName2Code(ReportFilters.Item(4), 5, 0)
        End If
        ParamConfigDetails = ItemGroupSrv.LoadItemGrpMaster(parentMgrpCode)
        ' A group whose setup has ParameterConfigType 0 has no parameter setup of its own, so the
        ' general one is used instead.
        If ParamConfigDetails.ParameterConfigType = 0 Then parentMgrpCode = -1
        ' This test reads filter 3, the item mode. ALL, SELECTED or CATEGORY there forces the
        ' general setup, as no single item group applies.
        If (ReportFilters.Item(3) = "ALL" Or ReportFilters.Item(3) = "SELECTED" Or ReportFilters.Item(3) = "CATEGORY") Then parentMgrpCode = -1
        ' The setup loaded here supplies SrNo, which decides how many parameter columns are on,
        ' and the captions used in the P1 to P12 headers.
        ParaConfig = ParameterSrv.LoadConfigParameter(parentMgrpCode)

        ' SrNo n switches on flags 1 to n, so SrNo 3 gives the columns P1, P2 and P3. A value
        ' outside 1 to 12 leaves every flag False, and then no parameter columns or cells appear
        ' even when filter 14 is Y.
        If ParaConfig.SrNo = 1 Then
            Paraapplicable1 = True
        ElseIf ParaConfig.SrNo = 2 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
        ElseIf ParaConfig.SrNo = 3 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
        ElseIf ParaConfig.SrNo = 4 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
        ElseIf ParaConfig.SrNo = 5 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
        ElseIf ParaConfig.SrNo = 6 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
        ElseIf ParaConfig.SrNo = 7 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
        ElseIf ParaConfig.SrNo = 8 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
            Paraapplicable8 = True
        ElseIf ParaConfig.SrNo = 9 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
            Paraapplicable8 = True
            Paraapplicable9 = True
        ElseIf ParaConfig.SrNo = 10 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
            Paraapplicable8 = True
            Paraapplicable9 = True
            Paraapplicable10 = True
        ElseIf ParaConfig.SrNo = 11 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
            Paraapplicable8 = True
            Paraapplicable9 = True
            Paraapplicable10 = True
            Paraapplicable11 = True
        ElseIf ParaConfig.SrNo = 12 Then
            Paraapplicable1 = True
            Paraapplicable2 = True
            Paraapplicable3 = True
            Paraapplicable4 = True
            Paraapplicable5 = True
            Paraapplicable6 = True
            Paraapplicable7 = True
            Paraapplicable8 = True
            Paraapplicable9 = True
            Paraapplicable10 = True
            Paraapplicable11 = True
            Paraapplicable12 = True
        End If

        ' These header labels only echo the filters. An item mode of SELECTED matches none of the
        ' branches below, so Lbl_Header4 keeps whatever ClearReportLabels left there.
        Lbl_Header2.Text = "Unit : " & ReportFilters.Item(10) & ""
        If ReportFilters.Item(3) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(5)
        End If
        ' Any machine-centre mode other than ALL or GROUP, such as ONE or SELECTED, shows the name
        ' from filter 2.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        Else
            If ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters.Item(1)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(2)
            End If
        End If
        If ReportFilters.Item(15) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If
        ' With unapproved vouchers included, a narrow unnamed first column holds the "*" marker.
        ' Every row then starts its cells at index 1 instead of 0.
        If ReportFilters.Item(15) = "Y" Then MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        ' Location is filled from the machine-centre name (mcname) in each row.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Location", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
        ' Parameter columns appear only when filter 14 is Y, and only for the flags SrNo switched
        ' on. The row loops test the same two conditions, so the cells stay lined up with these
        ' headers.
        If ReportFilters.Item(14) = "Y" Then
            If Paraapplicable1 = True Then MastList.Columns.Add("P1(" & ParaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable2 = True Then MastList.Columns.Add("P2(" & ParaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable3 = True Then MastList.Columns.Add("P3(" & ParaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable4 = True Then MastList.Columns.Add("P4(" & ParaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable5 = True Then MastList.Columns.Add("P5(" & ParaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable6 = True Then MastList.Columns.Add("P6(" & ParaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable7 = True Then MastList.Columns.Add("P7(" & ParaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable8 = True Then MastList.Columns.Add("P8(" & ParaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable9 = True Then MastList.Columns.Add("P9(" & ParaConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable10 = True Then MastList.Columns.Add("P10(" & ParaConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable11 = True Then MastList.Columns.Add("P11(" & ParaConfig.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
            If Paraapplicable12 = True Then MastList.Columns.Add("P12(" & ParaConfig.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
        End If
        ' Exactly one unit block is added, chosen by filter 10. Any other value adds no unit or
        ' quantity columns, and the row code then skips the same cells.
        If ReportFilters.Item(10) = "Main" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters.Item(10) = "Alternate" Then
            MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters.Item(10) = "Sub" Then
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The price and amount columns all depend on filter 11. Changing which columns one flag
        ' adds means changing the three row-building blocks that follow the same order.
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("Pending Amt", 100, HorizontalAlignment.Right)
        End If
        ' The adjustment columns come after every indent column. Adjustment rows blank out all the
        ' earlier cells so that their values land here.
        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            If ReportFilters.Item(16) = "Y" Then MastList.Columns.Add("RefNo", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after every column exists, under the key IndentwiseStatementReport.
        LoadListViewLayout("IndentwiseStatementReport", MastList)
        ' Each ListViewItem is built from the whole tmparr, so the cells follow the array
        ' positions. Position k must match the k-th column added above.
        Dim tmparr(100) As String, Rvalue As ListViewItem
        ' Tmp_InvoiceCheck keeps the vchcode of the previous row. Starting it at -1 means the
        ' first row always shows its date, voucher number and location.
        Dim BlankLineAvlb As Boolean = False, Tmp_InvoiceCheck As Long = -1
        Dim t_Vchno As String = "", t_Item As String = "", t_McName As String = "", t_Parameter1 As String = "", t_Parameter2 As String = ""
        Dim t_Parameter3 As String = "", t_Parameter4 As String = "", t_Parameter5 As String = "", t_Parameter6 As String = ""
        Dim t_Parameter7 As String = "", t_Parameter8 As String = "", t_Parameter9 As String = "", t_Parameter10 As String = ""
        Dim t_Parameter11 As String = "", t_Parameter12 As String = "", t_MainRequnit As String = "", t_Mainreqty As Double = 0, t_Mainwoqty As Double = 0
        Dim t_Altrequnit As String = "", t_Altreqty As Double = 0, t_Altwoqty As Double = 0, t_SubRequnit As String = ""
        Dim t_Subreqty As Double = 0, t_Subwoqty As Double = 0, t_Amount As Double = 0, t_IssueQty As Double = 0
        Dim t_Pendingqty As Double = 0, t_PR As Double = 0, adjvchnoStr As String = "", tAdjRefno As String = "", t_AjdQty As Double = 0, t_AjdAmt As Double = 0
        Dim t_AdjRemarks As String = "", adjvchno As String = "", adjvchtype As String = "", tstr As String, tRs As ADODB.Recordset, Rcnt As Integer

        tstr = ""
        ' Each result row sums the quantities and amount of one indent line. Correlated subqueries
        ' add the item name, series, location, the three unit names and the first
        ' ItemParameterDetails row's parameter codes.
        tstr = tstr & "  select dated,vchno,vchtype,vchcode,itemcode,mccode,refcode,PostApprovalStatus,"
        tstr = tstr & " sum(mainqty) as mainreqty,sum(altqty) as altreqty,sum(subqty) as subreqty,sum(amount) as amt,"
        ' Filter 9 is spliced in as a column name of master1. It chooses which master field is
        ' shown in the Item column.
        tstr = tstr & " (select " & ReportFilters.Item(9) & " from master1 as m where m.code=VchItemRef.itemcode) as itemname,"
        tstr = tstr & "  (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
        tstr = tstr & " (select name from master1 as m where m.code=VchItemRef.mccode ) as mcname,"
        tstr = tstr & " (select top 1 name from master1 as m where m.code in(select v1 from master1 as m where m.code=VchItemRef.itemcode ))as mainrequnit,"
        tstr = tstr & " (select top 1 name from master1 as m where m.code in(select v4 from master1 as m where m.code=VchItemRef.itemcode ))as altrequnit,"
        tstr = tstr & " (select top 1 name from master1 as m where m.code in(select v8 from master1 as m where m.code=VchItemRef.itemcode ))as subrequnit,"
        ' clrqty sums mainqty over method 2 rows sharing the refcode, and pendingqty sums method 1
        ' and 2 rows together. For example, method 1 rows totalling 10 and method 2 rows totalling
        ' -4 give a pendingqty of 6 and a clrqty of -4, which shows as 4 once its sign is flipped
        ' below.
        tstr = tstr & " (select sum(mainqty) from vchitemref as v where v.refcode=vchitemref.refcode and method=2) as clrqty,"
        tstr = tstr & " (select sum(mainqty) from vchitemref as v where v.refcode=vchitemref.refcode and method in (1,2)) as pendingqty,"
        tstr = tstr & " (select top 1 para1 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter1,"
        tstr = tstr & " (select top 1 para2 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter2,"
        tstr = tstr & " (select top 1 para3 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter3,"
        tstr = tstr & " (select top 1 para4 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter4,"
        tstr = tstr & " (select top 1 para5 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter5,"
        tstr = tstr & " (select top 1 para6 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter6,"
        tstr = tstr & " (select top 1 para7 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter7,"
        tstr = tstr & " (select top 1 para8 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter8,"
        tstr = tstr & " (select top 1 para9 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter9,"
        tstr = tstr & " (select top 1 para10 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter10,"
        tstr = tstr & " (select top 1 para11 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter11,"
        tstr = tstr & " (select top 1 para12 from ItemParameterDetails as i where i.itemcode=vchitemref.itemcode) as parameter12"
        ' Only method 1 rows with the record types and voucher type written here are listed. The
        ' adjustment query uses the same record types with method 2.
        tstr = tstr & " from vchitemref where method=1 and rectype in (37,38,39) and vchtype=31"

        ' With filter 15 set to N, rows whose PostApprovalStatus is 0 are left out. With Y they
        ' are kept and marked later.
        If ReportFilters.Item(15) = "N" Then
            tstr = tstr & " and PostApprovalStatus <> 0 "
        End If

        ' Both ends of the range are inclusive. CDate throws if filters 7 or 8 are not valid
        ' dates, before any query runs.
        tstr = tstr & "  and dated>=" & SqlDateString(CDate(ReportFilters.Item(7)), 0, False) & " and dated<=" & SqlDateString(CDate(ReportFilters.Item(8)), 0, False) & " "
        If ReportFilters.Item(0) = "ALL" Then
            tstr = tstr & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' The group list is spliced in ahead of a closing -1. A return of "5,7," gives in
            ' (5,7,-1), and an empty return gives in (-1), so the SQL stays valid.
            tstr = tstr & " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & GetLedgerGroup(ReportFilters.Item(1)) & "-1))"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' The machine centre matches by name or alias. Single quotes are doubled so names
            ' containing them still form valid SQL.
            tstr = tstr & " and mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') )"
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedMC is inserted as is. It must already be a comma-separated list of codes
            ' holding at least one entry, or the in clause is empty.
            tstr = tstr & " and mccode in (" & ReportVars.TempSelectedMC & ")"
        End If

        If ReportFilters.Item(3) = "ALL" Then
            tstr = tstr & ""
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            ' Uses the same trailing -1 pattern as the machine-centre group filter, applied to
            ' item parent groups.
            tstr = tstr & " and itemcode in (select code from master1 where parentgrp in (" & GetItemGroup(ReportFilters.Item(4)) & "-1))"
        ElseIf ReportFilters.Item(3) = "ONE" Then
            tstr = tstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0) & ""
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            tstr = tstr & " and itemcode in ( " & ReportVars.TempSelectedItem & ") "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            ' The category code is looked up from the name in filter 5, the same slot that holds
            ' the item name in ONE mode.
            tstr = tstr & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 121, 0) & "))"
        End If
        If ReportFilters.Item(6) = "--All Series--" Then
            tstr = tstr & ""
        Else
            ' The series name is turned into a code with the voucher type 31 used in the main
            ' filter. Only vouchers whose tran1 row carries that series are kept.
            tstr = tstr & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(6), 31) & ")  "
        End If
        ' There is no order by. The blanking of a repeated voucher below compares each row with
        ' the one just before it, so lines of one voucher are only merged in the display when they
        ' arrive one after another.
        tstr = tstr & " group by dated,vchno,vchtype,refcode,itemcode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mccode,vchcode,refcode,mccode,PostApprovalStatus"
        tRs = New Recordset
        tRs = QueryExecutor.RunSqlQueryReturn(tstr, 1)
        tmpcnt = 1
        Do While tRs.EOF = False
            If ReportVars.reportAbort = True Then
                Exit Do
            Else
                ' The bar shows the share of records read so far. Record 5 of 20 gives (5 / 20) *
                ' 100 = 25.
                PrgressBar.Value = (tmpcnt / tRs.RecordCount) * 100
                tmpcnt = tmpcnt + 1
                ' Clears the cells a main row can use, because tmparr is reused and a skipped
                ' column would otherwise show the previous record's text.
                tmparr(0) = ""
                tmparr(1) = ""
                tmparr(2) = ""
                tmparr(3) = ""
                tmparr(4) = ""
                tmparr(5) = ""
                tmparr(6) = ""
                tmparr(7) = ""
                tmparr(8) = ""
                tmparr(9) = ""
                tmparr(10) = ""
                tmparr(11) = ""
                tmparr(12) = ""
                tmparr(13) = ""
                tmparr(14) = ""
                tmparr(15) = ""
                tmparr(16) = ""
                tmparr(17) = ""
                tmparr(18) = ""
                tmparr(19) = ""
                tmparr(20) = ""
                tmparr(21) = ""
                tmparr(22) = ""
                tmparr(23) = ""
                tmparr(24) = ""
                tmparr(25) = ""
                tmparr(26) = ""
                tmparr(27) = ""
                tmparr(28) = ""
                tmparr(29) = ""
                tmparr(30) = ""
                tmparr(31) = ""
                tmparr(32) = ""
                tmparr(33) = ""
                tmparr(34) = ""
                tmparr(35) = ""
                tmparr(36) = ""
                tmparr(37) = ""
                tmparr(38) = ""
                tmparr(39) = ""
                tmparr(40) = ""
                tmparr(41) = ""
                tmparr(42) = ""
                tmparr(43) = ""
                t_Vchno = ""
                t_Item = ""
                t_McName = ""
                t_Parameter1 = ""
                t_Parameter2 = ""
                t_Parameter3 = ""
                t_Parameter4 = ""
                t_Parameter5 = ""
                t_Parameter6 = ""
                t_Parameter7 = ""
                t_Parameter8 = ""
                t_Parameter9 = ""
                t_Parameter10 = ""
                t_Parameter11 = ""
                t_Parameter12 = ""
                t_MainRequnit = ""
                t_Mainreqty = 0
                t_Mainwoqty = 0
                t_Altrequnit = ""
                t_Altreqty = 0
                t_Altwoqty = 0
                t_SubRequnit = ""
                t_Subreqty = 0
                t_Subwoqty = 0
                t_Amount = 0
                t_IssueQty = 0
                t_Pendingqty = 0
                t_PR = 0
                adjvchnoStr = ""
                t_AjdQty = 0
                t_AjdAmt = 0
                t_AdjRemarks = ""
                adjvchno = ""
                adjvchtype = ""
                Rcnt = 0
                ' A field that is NULL keeps the default set just above, which is an empty string
                ' or 0.
                If IsDBNull(tRs.Fields("vchno").Value) = False Then t_Vchno = Trim(tRs.Fields("vchno").Value)
                If IsDBNull(tRs.Fields("itemname").Value) = False Then t_Item = tRs.Fields("itemname").Value
                If IsDBNull(tRs.Fields("mcname").Value) = False Then t_McName = tRs.Fields("mcname").Value
                If IsDBNull(tRs.Fields("parameter1").Value) = False Then t_Parameter1 = tRs.Fields("parameter1").Value
                If IsDBNull(tRs.Fields("parameter2").Value) = False Then t_Parameter2 = tRs.Fields("parameter2").Value
                If IsDBNull(tRs.Fields("parameter3").Value) = False Then t_Parameter3 = tRs.Fields("parameter3").Value
                If IsDBNull(tRs.Fields("parameter4").Value) = False Then t_Parameter4 = tRs.Fields("parameter4").Value
                If IsDBNull(tRs.Fields("parameter5").Value) = False Then t_Parameter5 = tRs.Fields("parameter5").Value
                If IsDBNull(tRs.Fields("parameter6").Value) = False Then t_Parameter6 = tRs.Fields("parameter6").Value
                If IsDBNull(tRs.Fields("parameter7").Value) = False Then t_Parameter7 = tRs.Fields("parameter7").Value
                If IsDBNull(tRs.Fields("parameter8").Value) = False Then t_Parameter8 = tRs.Fields("parameter8").Value
                If IsDBNull(tRs.Fields("parameter9").Value) = False Then t_Parameter9 = tRs.Fields("parameter9").Value
                If IsDBNull(tRs.Fields("parameter10").Value) = False Then t_Parameter10 = tRs.Fields("parameter10").Value
                If IsDBNull(tRs.Fields("parameter11").Value) = False Then t_Parameter11 = tRs.Fields("parameter11").Value
                If IsDBNull(tRs.Fields("parameter12").Value) = False Then t_Parameter12 = tRs.Fields("parameter12").Value
                If IsDBNull(tRs.Fields("mainrequnit").Value) = False Then t_MainRequnit = tRs.Fields("mainrequnit").Value
                If IsDBNull(tRs.Fields("mainreqty").Value) = False Then t_Mainreqty = tRs.Fields("mainreqty").Value
                t_Mainwoqty = 0
                If IsDBNull(tRs.Fields("altrequnit").Value) = False Then t_Altrequnit = tRs.Fields("altrequnit").Value
                If IsDBNull(tRs.Fields("altreqty").Value) = False Then t_Altreqty = tRs.Fields("altreqty").Value
                t_Altwoqty = 0
                If IsDBNull(tRs.Fields("subrequnit").Value) = False Then t_SubRequnit = tRs.Fields("subrequnit").Value
                If IsDBNull(tRs.Fields("subreqty").Value) = False Then t_Subreqty = tRs.Fields("subreqty").Value
                t_Subwoqty = 0
                If IsDBNull(tRs.Fields("amt").Value) = False Then t_Amount = tRs.Fields("amt").Value
                ' Cleared quantity is stored with the opposite sign, so it is negated for display.
                ' A clrqty of -4 shows as 4.
                If IsDBNull(tRs.Fields("clrqty").Value) = False Then t_IssueQty = tRs.Fields("clrqty").Value * (-1)
                If IsDBNull(tRs.Fields("pendingqty").Value) = False Then t_Pendingqty = tRs.Fields("pendingqty").Value
                t_PR = 0
                ' With filter 15 set to Y, slot 0 always belongs to the marker column. It gets "*"
                ' only when PostApprovalStatus is 0, and Rcnt moves past it either way.
                If ReportFilters.Item(15) = "Y" Then
                    If tRs.Fields("PostApprovalStatus").Value = 0 Then
                        tmparr(Rcnt) = "*"
                    End If
                    Rcnt = Rcnt + 1
                End If
                ' A row from the same voucher as the previous row leaves its date, voucher number
                ' and location blank. For example, the vchcodes 12, 12, 15 show the header cells
                ' on the first and third rows only.
                If Tmp_InvoiceCheck <> tRs.Fields("vchcode").Value Then
                    ' The date uses the company's calendar setting: BS dates are converted and
                    ' others are shown as dd-MM-yyyy.
                    If ReportVars.Comp_CompanyDateType = BsDate Then
                        tmparr(Rcnt) = ConvsDateToBsMonth(tRs.Fields("dated").Value)
                    Else
                        tmparr(Rcnt) = Format(tRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = t_Vchno
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = t_McName
                    Rcnt = Rcnt + 1
                Else
                    tmparr(Rcnt) = ""
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = ""
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = ""
                    Rcnt = Rcnt + 1
                End If
                ' Updated after the comparison, so the next record is checked against this one.
                Tmp_InvoiceCheck = tRs.Fields("vchcode").Value
                tmparr(Rcnt) = t_Item
                Rcnt = Rcnt + 1
                ' Parameter cells hold codes turned into names. Each enabled flag uses one slot,
                ' matching the P columns in the header.
                If ReportFilters.Item(14) = "Y" Then
                    If Paraapplicable1 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter1)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable2 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter2)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable3 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter3)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable4 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter4)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable5 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter5)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable6 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter6)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable7 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter7)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable8 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter8)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable9 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter9)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable10 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter10)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable11 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter11)
                        Rcnt = Rcnt + 1
                    End If
                    If Paraapplicable12 = True Then
                        tmparr(Rcnt) = MasterData.MasterParameterCode2Name(t_Parameter12)
                        Rcnt = Rcnt + 1
                    End If
                End If
                ' Throw_Total_Footer is indexed by the same Rcnt as the cell, so each total sits
                ' under its own column. A blank slot starts at 0. The total is stored as a string
                ' from ReturnAmtString and read back with CDbl on the next row, so a stored 12.5
                ' plus 3 is saved as ReturnAmtString(15.5, 2).
                If ReportFilters.Item(10) = "Main" Then
                    tmparr(Rcnt) = t_MainRequnit
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = ReturnAmtString(t_Mainreqty, 2)
                    If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                        Throw_Total_Footer(Rcnt) = 0
                    End If
                    Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Mainreqty, 2)
                    Rcnt = Rcnt + 1
                    If ReportFilters.Item(11) = "Y" Then
                        tmparr(Rcnt) = ReturnAmtString(t_Mainwoqty, 2)
                        If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                            Throw_Total_Footer(Rcnt) = 0
                        End If
                        Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Mainwoqty, 2)
                        Rcnt = Rcnt + 1
                    End If
                ElseIf ReportFilters.Item(10) = "Alternate" Then
                    tmparr(Rcnt) = t_Altrequnit
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = ReturnAmtString(t_Altreqty, 2)
                    If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                        Throw_Total_Footer(Rcnt) = 0
                    End If
                    Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Altreqty, 2)
                    Rcnt = Rcnt + 1
                    If ReportFilters.Item(11) = "Y" Then
                        tmparr(Rcnt) = ReturnAmtString(t_Altwoqty, 2)
                        If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                            Throw_Total_Footer(Rcnt) = 0
                        End If
                        Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Altwoqty, 2)
                        Rcnt = Rcnt + 1
                    End If
                ElseIf ReportFilters.Item(10) = "Sub" Then
                    tmparr(Rcnt) = t_SubRequnit
                    Rcnt = Rcnt + 1
                    tmparr(Rcnt) = ReturnAmtString(t_Subreqty, 2)
                    If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                        Throw_Total_Footer(Rcnt) = 0
                    End If
                    Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Subreqty, 2)
                    Rcnt = Rcnt + 1
                    If ReportFilters.Item(11) = "Y" Then
                        tmparr(Rcnt) = ReturnAmtString(t_Subwoqty, 2)
                        If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                            Throw_Total_Footer(Rcnt) = 0
                        End If
                        Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_Subwoqty, 2)
                        Rcnt = Rcnt + 1
                    End If
                End If
                ' The amount, cleared and pending cells are written without adding to the footer
                ' totals.
                If ReportFilters.Item(11) = "Y" Then
                    tmparr(Rcnt) = ReturnAmtString(t_Amount, 2)
                    Rcnt = Rcnt + 1
                End If
                tmparr(Rcnt) = ReturnAmtString(t_IssueQty, 2)
                Rcnt = Rcnt + 1
                tmparr(Rcnt) = ReturnAmtString(t_Pendingqty, 2)
                Rcnt = Rcnt + 1
                If ReportFilters.Item(11) = "Y" Then
                    tmparr(Rcnt) = ReturnAmtString(t_PR, 2)
                    Rcnt = Rcnt + 1
                End If
                ' The Tag holds vchcode;vchtype;series; so the row can be traced back to its
                ' voucher.
                Rvalue = New ListViewItem(tmparr)
                Rvalue.Tag = tRs.Fields("vchcode").Value & ";" & tRs.Fields("vchtype").Value & ";" & tRs.Fields("series").Value & ";"
                ' Unapproved rows appear in maroon only when filter 15 includes them, the same
                ' rule that sets the "*" marker.
                If ReportFilters.Item(15) = "Y" And tRs.Fields("PostApprovalStatus").Value = 0 Then Rvalue.ForeColor = Color.Maroon
                MastList.Items.Add(Rvalue)
                ' For each indent row, a second query collects the method 2 rows that share its
                ' refcode. It groups them by adjusting voucher, date, narration and ref number,
                ' and each group becomes one row beneath the indent.
                If ReportFilters.Item(12) = "Y" Then
                    tstr = ""
                    tstr = tstr & "    select adjvchcode,adjvchtype,adjvchno,adjdated,Narration,VRefno,"
                    tstr = tstr & "  (select seriescode from tran1 as t where t.vchcode=v.adjvchcode) as adjseries,"
                    tstr = tstr & "   sum(recamount) as recamt ,Sum(recqty1) as recqty   "
                    tstr = tstr & "  from( select V2.vchtype as adjvchtype,V2.vchcode as adjvchcode,V2.vchno as adjvchno,RefNo As VRefno,V2.dated as adjdated,V2.amount as recamount,Narration,"
                    tstr = tstr & "   V2.MainQty as recqty1   from vchitemref as V2 where V2.RefCode=" & tRs.Fields("refcode").Value & " and   V2.Method=2 and V2.rectype in (37,38,39) ) as v  "
                    tstr = tstr & "   Group BY adjvchcode,adjvchtype,adjvchno,adjdated,Narration,VRefno"
                    Dim tRs1 As ADODB.Recordset
                    tRs1 = New Recordset
                    tRs1 = QueryExecutor.RunSqlQueryReturn(tstr, 1)

                    ' An abort ends this inner loop. The outer loop then moves on, sees the same
                    ' flag on its next pass and stops.
                    Do While tRs1.EOF = False
                        If ReportVars.reportAbort = True Then
                            Exit Do
                        End If
                        ' Slots 0 to 17 are reset here. Every other slot an adjustment row uses is
                        ' written again below, so no indent values leak into it.
                        tmparr(0) = ""
                        tmparr(1) = ""
                        tmparr(2) = ""
                        tmparr(3) = ""
                        tmparr(4) = ""
                        tmparr(5) = ""
                        tmparr(6) = ""
                        tmparr(7) = ""
                        tmparr(8) = ""
                        tmparr(9) = ""
                        tmparr(10) = ""
                        tmparr(11) = ""
                        tmparr(12) = ""
                        tmparr(13) = ""
                        tmparr(14) = ""
                        tmparr(15) = ""
                        tmparr(16) = ""
                        tmparr(17) = ""
                        Rcnt = 0
                        ' Skips the marker slot so that adjustment cells follow the same column
                        ' order as the header.
                        If ReportFilters.Item(15) = "Y" Then Rcnt = Rcnt + 1
                        tAdjRefno = "" : adjvchno = "" : adjvchtype = "" : t_AjdQty = 0 : t_AjdAmt = 0
                        If IsDBNull(tRs1.Fields("adjvchno").Value) = False Then adjvchno = Trim(tRs1.Fields("adjvchno").Value)
                        If IsDBNull(tRs1.Fields("adjvchtype").Value) = False Then adjvchtype = MasterData.Vchtype2ShortName(tRs1.Fields("adjvchtype").Value)
                        adjvchnoStr = adjvchno & "/" & adjvchtype
                        ' Adjusted quantity and amount are negated for display, like the cleared
                        ' quantity on the indent row.
                        If IsDBNull(tRs1.Fields("recqty").Value) = False Then t_AjdQty = tRs1.Fields("recqty").Value * (-1)
                        If IsDBNull(tRs1.Fields("recamt").Value) = False Then t_AjdAmt = tRs1.Fields("recamt").Value * (-1)
                        If IsDBNull(tRs1.Fields("Narration").Value) = False Then t_AdjRemarks = tRs1.Fields("Narration").Value Else t_AdjRemarks = ""
                        If IsDBNull(tRs1.Fields("VRefno").Value) = False Then tAdjRefno = tRs1.Fields("VRefno").Value
                        ' The four blanks cover Date, Vch. No., Location and Item. The blocks
                        ' after them mirror the parameter, unit, amount and pending columns, so
                        ' the values that follow land under the Adj columns.
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        If ReportFilters.Item(14) = "Y" Then
                            If Paraapplicable1 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable2 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable3 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable4 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable5 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable6 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable7 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable8 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable9 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable10 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable11 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                            If Paraapplicable12 = True Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                        End If
                        If ReportFilters.Item(10) = "Main" Then
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            If ReportFilters.Item(11) = "Y" Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                        ElseIf ReportFilters.Item(10) = "Alternate" Then
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            If ReportFilters.Item(11) = "Y" Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                        ElseIf ReportFilters.Item(10) = "Sub" Then
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                            If ReportFilters.Item(11) = "Y" Then
                                tmparr(Rcnt) = ""
                                Rcnt = Rcnt + 1
                            End If
                        End If
                        If ReportFilters.Item(11) = "Y" Then
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                        End If
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = ""
                        Rcnt = Rcnt + 1
                        If ReportFilters.Item(11) = "Y" Then
                            tmparr(Rcnt) = ""
                            Rcnt = Rcnt + 1
                        End If
                        tmparr(Rcnt) = Format(tRs1.Fields("adjdated").Value, "dd-MM-yyyy")
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = adjvchnoStr
                        Rcnt = Rcnt + 1
                        ' The RefNo cell is written only when filter 16 added that column, which
                        ' keeps Adj. Qty and the cells after it aligned.
                        If ReportFilters.Item(16) = "Y" Then
                            tmparr(Rcnt) = tAdjRefno
                            Rcnt = Rcnt + 1
                        End If
                        ' Adjusted quantity and amount are added to the footer totals at their own
                        ' column index, using the same blank-then-add steps as the requested
                        ' quantity.
                        tmparr(Rcnt) = ReturnAmtString(t_AjdQty, 2)
                        If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                            Throw_Total_Footer(Rcnt) = 0
                        End If
                        Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_AjdQty, 2)
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = ReturnAmtString(t_AjdAmt, 2)
                        If Len(Trim(Throw_Total_Footer(Rcnt))) = 0 Then
                            Throw_Total_Footer(Rcnt) = 0
                        End If
                        Throw_Total_Footer(Rcnt) = ReturnAmtString(CDbl(Throw_Total_Footer(Rcnt)) + t_AjdAmt, 2)
                        Rcnt = Rcnt + 1
                        tmparr(Rcnt) = t_AdjRemarks
                        Rcnt = Rcnt + 1
                        Rvalue = New ListViewItem(tmparr)
                        ' The Tag of an adjustment row points to the adjusting voucher and its
                        ' series, not to the indent.
                        Rvalue.Tag = tRs1.Fields("adjvchcode").Value & ";" & tRs1.Fields("adjvchtype").Value & ";" & tRs1.Fields("adjseries").Value & ";"
                        MastList.Items.Add(Rvalue)
                        tRs1.MoveNext()
                    Loop
                    tRs1.Close()
                End If
                tRs.MoveNext()
            End If
        Loop
        ' Reached both after the last record and after an abort. Both flags end True and the
        ' progress bar is hidden either way.
        tRs.Close()
        ReportVars.tmpentercnt = True
        ReportVars.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
