' Builds a pending-purchase-challan report in a ListView for one party, one item and one reference
' number, listing each challan line and the later adjustment lines made against it, split by up to
' five item parameters. The parameter layout for the item's group is read first, and it decides
' which columns exist. A single UNION ALL query then returns challan lines (method 1, voucher type
' 4) in its first half and adjustment lines (method 2) in its second half, ordered by date and
' voucher. Each result row is written into a string array one column at a time, and quantities and
' amounts are added into Throw_Total_Footer at that same column index, so the footer stays aligned
' with the headers built earlier. Pending quantities are kept as running totals across the
' adjustment rows, the shared AppGlobals.reportAbort flag can cut the row loop short, and every
' path ends by restyling the list and resetting the shared flags and progress bar.
Imports ADODB
Imports B356
Imports BL

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit
    ''' mode ("ALL", "Main", "Alternate" or "Sub"), 7 "Y" to show price and amount, 8 the reference
    ''' code, 9 the record type, 10 the MC name, 11 the bin name, and 12 to 16 the values for
    ''' parameters 1 to 5. Items 8 and 9 are written straight into the SQL text, so they must
    ''' already be valid SQL values. ReportReload is ByRef and is set here for the caller.
    ''' </summary>
    Public Sub loadPurcChallanPartywiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' 1-based count of result rows read so far, used only to work out the progress bar
        ' percentage.
        Dim tmpcntr1 As Integer
        ' When the refresh box is ticked and a report has already been loaded, no data is read at
        ' all: the shared flags are raised, the progress bar is hidden and control falls through
        ' to the common ending. Every other call rebuilds the report and sets ReportReload, so the
        ' next call made with the box ticked takes this short path.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden progress bar is repainted
            ' before the common ending runs.
            Application.DoEvents()
        Else
            ' ReportReload is set before any query runs, so it stays True even when the load is
            ' later stopped by the abort flag.
            ReportReload = True
            LableHading.Text = "Pending Purchase Challan (Party Wise) Details with Parameters"
            ' Both the items and the column headers are cleared because the columns are added
            ' again further down; leaving the old headers in place would put a second set beside
            ' them on every reload.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is passed here before any row is read; the row code below treats
            ' a blank footer entry as 0 and otherwise adds to the number already there, so each
            ' column's total starts from whatever this array holds after these calls.
            Call All_Controls_Vouchers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call All_Controls_Vouchers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item name in filter 2 becomes an item code (master type 6), then the code of its
            ' parent group, and that group's settings are loaded. Its ParameterConfigType chooses
            ' where the parameter layout comes from: 0 means the layout stored under group code
            ' -1, any other value means the layout of the item's own parent group. The same choice
            ' is made again when the parameter filters are resolved, so the column names and the
            ' filter lookups always come from the same source.
            Dim bgt As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6)))
            Dim StrSqlQuery1 As String
            ' The layout stored under item group code -1 is used, so every item whose group has
            ' configuration type 0 shares one set of parameter names.
            If bgt.ParameterConfigType = 0 Then
                StrSqlQuery1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' The parent group is found inside SQL from master1, giving the same group that
                ' bgt was loaded for; the item code is spliced in as a bare number.
                StrSqlQuery1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6) & ")"
            End If
            Dim reco1 As ADODB.Recordset = New ADODB.Recordset
            ' reco1 holds the parameter layout: how many parameters are used and up to five names.
            ' Each row it returns drives one full pass of the loop below, with its own columns,
            ' headers, query and totals. If the query returns no row, no column or list row is
            ' added and only the common ending runs.
            reco1 = QueryExecutor.RunSqlQueryReturn(StrSqlQuery1, 1)
            Dim I As Long
            Dim rowarr() As String
            Dim lvi As System.Windows.Forms.ListViewItem
            Dim para As Integer
            Dim tmpntmr As Long, pntmastgrpcode As Long, Mastcoderet As Integer
            Dim parastr1 As String
            ' Everything from here to the end of the loop runs once per layout row. The order in
            ' which columns are added must match the order in which each result row fills rowarr,
            ' since the column index is also the Throw_Total_Footer index.
            While reco1.EOF = False
                ' These six fixed columns always take indexes 0 to 5, so the first parameter
                ' column is always index 6.
                MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                ' Parameter columns are added in order with the configured name shown in
                ' parentheses; for example numberofparameter = 2 with p1 = "Size" and p2 = "Shade"
                ' gives headers "P1(Size)" and "P2(Shade)" at indexes 6 and 7. A count of 0, or
                ' any value above 5, adds no parameter column here.
                If reco1.Fields.Item("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & reco1.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf reco1.Fields.Item("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & reco1.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & reco1.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf reco1.Fields.Item("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & reco1.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & reco1.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & reco1.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf reco1.Fields.Item("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & reco1.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & reco1.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & reco1.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & reco1.Fields.Item("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf reco1.Fields.Item("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & reco1.Fields.Item("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & reco1.Fields.Item("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & reco1.Fields.Item("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & reco1.Fields.Item("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & reco1.Fields.Item("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' With "ALL", three blocks are added in the order main, alternate, sub, each with
                ' unit, ordered, adjusted and pending quantity, plus price and amount when filter
                ' 7 is "Y". With 2 parameters and prices shown that is 6 + 2 + 3 × 6 = 26 columns;
                ' the widest possible layout is 6 + 5 + 18 = 29 columns.
                If ReportFilters.Item(6) = "ALL" Then
                    MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                    ' Price and Amount follow directly after each unit block's pending column, so
                    ' the three Amount columns sit at different indexes and each keeps its own
                    ' footer total.
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' Any other unit mode gets one block with the generic header "Units", because
                    ' the query below aliases the chosen quantity as qty1 and its unit as unit
                    ' whichever of Main, Alternate or Sub is picked.
                    MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                End If
                ' For the AD company date type the range goes through DateToCompanyFormat;
                ' otherwise both filter dates are converted with CDate and shown as dd-MM-yyyy, so
                ' filters 3 and 4 must be strings CDate can read. The query below converts them
                ' with CDate in either case.
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                    Lbl_Header2.Text = "From : " & DateToCompanyFormat(ReportFilters.Item(3)) & " To : " & DateToCompanyFormat(ReportFilters.Item(4))
                Else
                    Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
                End If
                ' These headers show the filter names exactly as they were selected; only the
                ' query converts them to codes.
                Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
                Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
                ' rowarr gets 41 slots (indexes 0 to 40), more than the 29 columns the widest
                ' layout can have, so para never runs past the end of the array.
                ReDim rowarr(40)
                Dim lastmastercode As Long = -1
                ' parastr1 gathers the parameter conditions for this layout row and is emptied
                ' here so conditions from an earlier layout row are not carried into this query.
                parastr1 = ""
                Dim ParaMastName As String
                ' First half of the UNION: one row per distinct challan line, since it groups on
                ' every base column it selects. Each row also gets the series code from tran1 and
                ' the item and party names from master1, looked up by code.
                ParaMastName = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                ParaMastName = ParaMastName & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "ALL" Then
                    ' mqty1 is the Mainqty total over all method-1, type-4 lines with the same
                    ' record type, item, MC, bin, reference code and all five parameter values; it
                    ' has no voucher condition, so it counts matching lines from every voucher.
                    ' tlmqty1 and pmqty1 are literal 0 only so that both halves of the UNION
                    ' return the same column list.
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,0 as tlmqty1,0 as pmqty1,"
                    ' munit, aunit and sunit are the names of the masters whose codes are stored
                    ' in the item row's v1, v4 and v8 fields respectively, read only when that row
                    ' has master type 6.
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as munit, "
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,0 as tlaqty1,0 as paqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as aunit, "
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,0 as tlsqty1,0 as psqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' In single-unit mode the chosen quantity (Mainqty here, AltQty or SubQty in
                    ' the next branches) is always aliased qty1, with tlqty1 and pqty1 as 0 and
                    ' its unit as unit, so one set of row code handles all three modes.
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,0 as tlqty1,0 as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                End If
                ' amt sums the amount over the same set of method-1 lines as the quantity totals
                ' above, so amt divided by the ordered quantity gives the price shown on challan
                ' rows; tlamt is 0 in this half.
                ParaMastName = ParaMastName & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4) " & " and ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode" & "   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,0 as tlamt"
                ' Filter 5 equal to "Due" compares due dates, and any other value compares voucher
                ' dates; both bounds are inclusive and both dates are written through
                ' Date2StringInvCommaY.
                If ReportFilters(5) = "Due" Then
                    ParaMastName = ParaMastName & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & " " & " and vchtype in(4) " & " "
                    ParaMastName = ParaMastName & " and duedate>=" & Date2StringInvCommaY(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & Date2StringInvCommaY(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    ParaMastName = ParaMastName & "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & " " & " and vchtype in(4) " & " "
                    ParaMastName = ParaMastName & " and dated>=" & Date2StringInvCommaY(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Date2StringInvCommaY(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' The item, MC and bin names are resolved with master types 6, 11 and 130, the
                ' same codes used inside every subquery, so the totals on a row refer to the same
                ' item, MC and bin as the row itself.
                ParaMastName = ParaMastName & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " "
                ' Each non-empty filter 12 to 16 adds a condition on para1 to para5. Lookups here
                ' use group code -1, matching the layout read at the top for configuration type 0.
                If bgt.ParameterConfigType = 0 Then
                    If ReportFilters.Item(12) <> "" Then
                        ' When MasterParaName2Code returns 0 the value is compared as plain text;
                        ' otherwise the stored value is matched as the literal prefix '@#@#@#'
                        ' followed by the returned code. For example a filter value "Red" that
                        ' resolves to 57 adds " and para1 = '@#@#@#57'", while one that resolves
                        ' to 0 adds " and para1 = 'Red'".
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para1 = '" & ReportFilters.Item(12) & "'"
                        Else
                            parastr1 = parastr1 & " and para1 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para2 = '" & ReportFilters.Item(13) & "'"
                        Else
                            parastr1 = parastr1 & " and para2 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para3 = '" & ReportFilters.Item(14) & "'"
                        Else
                            parastr1 = parastr1 & " and para3 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(15) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para4 = '" & ReportFilters.Item(15) & "'"
                        Else
                            parastr1 = parastr1 & " and para4 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(16) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para5 = '" & ReportFilters.Item(16) & "'"
                        Else
                            parastr1 = parastr1 & " and para5 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                Else
                    ' The parent group of the item is looked up here so parameter names resolve
                    ' within the same group whose layout was read at the top.
                    pntmastgrpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6))
                    If ReportFilters.Item(12) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para1 = '" & ReportFilters.Item(12) & "'"
                        Else
                            parastr1 = parastr1 & " and para1 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para2 = '" & ReportFilters.Item(13) & "'"
                        Else
                            parastr1 = parastr1 & " and para2 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para3 = '" & ReportFilters.Item(14) & "'"
                        Else
                            parastr1 = parastr1 & " and para3 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(15) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para4 = '" & ReportFilters.Item(15) & "'"
                        Else
                            parastr1 = parastr1 & " and para4 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(16) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para5 = '" & ReportFilters.Item(16) & "'"
                        Else
                            parastr1 = parastr1 & " and para5 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                End If
                ' The party name from filter 0 is turned into a code with master type 2 and
                ' compared as a number.
                ParaMastName = ParaMastName & parastr1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2) & ""
                ' Any single quote in the reference number is doubled before it is put between
                ' quotes, so for example A'12 is sent as 'A''12'. The reference code and record
                ' type are spliced in as bare values.
                ParaMastName = ParaMastName & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode =" & ReportFilters.Item(8) & " " & " and rectype = " & ReportFilters.Item(9) & ""
                ' Grouping on every selected base column removes repeats of the same challan line
                ' while the correlated subqueries are still worked out per row.
                ParaMastName = ParaMastName & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype"
                ' UNION ALL keeps every row from both halves without removing duplicates, so each
                ' adjustment line appears even when it matches a challan line column for column.
                ParaMastName = ParaMastName & " union all "
                ' Second half of the UNION: one row per distinct adjustment line (method 2). Its
                ' outer WHERE has no voucher-type condition, so adjustment lines of any voucher
                ' type for this party, item and reference are returned.
                ParaMastName = ParaMastName & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                ParaMastName = ParaMastName & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                If ReportFilters.Item(6) = "ALL" Then
                    ' mqty1 here is the negated Mainqty total of method-2 lines on the same
                    ' voucher (vchcode) with the same parameters, so its sign is the opposite of
                    ' the stored quantities.
                    ParaMastName = ParaMastName & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                    ' tlmqty1 is the Mainqty total of method-1 lines for this item and parameter
                    ' combination across all vouchers, without the type-4 condition the first half
                    ' uses; the row code uses it as the starting point for the pending balance.
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlmqty1,"
                    ' pmqty1 sums Mainqty for both methods on the same voucher and parameters; it
                    ' is returned with the row, but the row code below never reads a field of that
                    ' name.
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pmqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as munit, "
                    ParaMastName = ParaMastName & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlaqty1,"
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as paqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as aunit, "
                    ParaMastName = ParaMastName & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlsqty1,"
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as psqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as sunit, "
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' Single-unit mode returns the same three values under the generic names qty1,
                    ' tlqty1 and pqty1, with the chosen quantity field in each.
                    ParaMastName = ParaMastName & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                    ParaMastName = ParaMastName & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    ParaMastName = ParaMastName & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                    ParaMastName = ParaMastName & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    ParaMastName = ParaMastName & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                    ParaMastName = ParaMastName & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                    ParaMastName = ParaMastName & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
                End If
                ' amt is the negated amount total of method-2 lines on the same voucher and
                ' parameters, and tlamt is the amount total of the matching method-1 lines; the
                ' row code divides tlamt by the ordered quantity to get the price for adjustment
                ' rows.
                ParaMastName = ParaMastName & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=2 " & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                ParaMastName = ParaMastName & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & " " & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " " & " and ip.vchtype<>0    " & " and ip.refcode=" & ReportFilters.Item(8) & " " & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlamt"
                ' The date filter is applied to each adjustment line's own voucher date or due
                ' date, not to the date of the challan line it adjusts.
                If ReportFilters(5) = "Due" Then
                    ParaMastName = ParaMastName & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & "  "
                    ParaMastName = ParaMastName & " and duedate>=" & Date2StringInvCommaY(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & Date2StringInvCommaY(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    ParaMastName = ParaMastName & "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & " "
                    ParaMastName = ParaMastName & " and dated>=" & Date2StringInvCommaY(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Date2StringInvCommaY(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                ' The item, MC and bin conditions are the same as those in the first half, so both
                ' halves cover the same stock location.
                ParaMastName = ParaMastName & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130) & " "
                ' parastr1 is not emptied before this block, so after it the string holds the
                ' first half's parameter conditions followed by conditions built again from the
                ' same filters, and that whole string goes into this half's WHERE clause.
                If bgt.ParameterConfigType = 0 Then
                    If ReportFilters.Item(12) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para1 = '" & ReportFilters.Item(12) & "'"
                        Else
                            parastr1 = parastr1 & " and para1 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para2 = '" & ReportFilters.Item(13) & "'"
                        Else
                            parastr1 = parastr1 & " and para2 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para3 = '" & ReportFilters.Item(14) & "'"
                        Else
                            parastr1 = parastr1 & " and para3 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(15) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para4 = '" & ReportFilters.Item(15) & "'"
                        Else
                            parastr1 = parastr1 & " and para4 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(16) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, -1)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para5 = '" & ReportFilters.Item(16) & "'"
                        Else
                            parastr1 = parastr1 & " and para5 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                Else
                    pntmastgrpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6))
                    If ReportFilters.Item(12) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para1 = '" & ReportFilters.Item(12) & "'"
                        Else
                            parastr1 = parastr1 & " and para1 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para2 = '" & ReportFilters.Item(13) & "'"
                        Else
                            parastr1 = parastr1 & " and para2 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para3 = '" & ReportFilters.Item(14) & "'"
                        Else
                            parastr1 = parastr1 & " and para3 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(15) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para4 = '" & ReportFilters.Item(15) & "'"
                        Else
                            parastr1 = parastr1 & " and para4 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                    If ReportFilters.Item(16) <> "" Then
                        Mastcoderet = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, pntmastgrpcode)
                        If Mastcoderet = 0 Then
                            parastr1 = parastr1 & " and para5 = '" & ReportFilters.Item(16) & "'"
                        Else
                            parastr1 = parastr1 & " and para5 = '@#@#@#" & Mastcoderet & "'"
                        End If
                    End If
                End If
                ' The party, reference number, reference code and record type conditions match the
                ' first half, so challan lines and their adjustments come from the same reference.
                ParaMastName = ParaMastName & parastr1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2) & ""
                ParaMastName = ParaMastName & " and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode =" & ReportFilters.Item(8) & " " & " and rectype = " & ReportFilters.Item(9) & ""
                ' The ORDER BY applies to the combined result, so challan lines and adjustments
                ' come back interleaved by date and then voucher. The running pending totals below
                ' follow this order: an adjustment dated the 5th is applied before one dated the
                ' 10th.
                ParaMastName = ParaMastName & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

                ' One set of four variables for single-unit mode, followed by sets for main,
                ' alternate and sub. tl holds the ordered total read from the current row, t the
                ' running pending balance, p a working sum, and cnt marks whether the first
                ' adjustment row has been seen. Because they are declared with initial values
                ' inside the loop, they start at 0 again for each layout row.
                Dim tlqty1 As Double = 0
                Dim tqty1 As Double = 0
                Dim pqty1 As Double = 0
                Dim tcnt As Double = 0

                Dim tlmqty1 As Double = 0
                Dim tmqty1 As Double = 0
                Dim pmqty1 As Double = 0
                Dim tmcnt As Double = 0

                Dim tlaqty1 As Double = 0
                Dim taqty1 As Double = 0
                Dim paqty1 As Double = 0
                Dim tacnt As Double = 0

                Dim tlsqty1 As Double = 0
                Dim tsqty1 As Double = 0
                Dim psqty1 As Double = 0
                Dim tscnt As Double = 0

                Dim ADS_tranx_Report1 As ADODB.Recordset = New ADODB.Recordset
                ' The query text holds every filter as literal values; the recordset it returns
                ' supplies both the rows and the RecordCount used for progress.
                ADS_tranx_Report1 = QueryExecutor.RunSqlQueryReturn(ParaMastName, 1)
                ' The counter starts at 1 so that the last row takes the bar to exactly 100.
                tmpcntr1 = 1
                While ADS_tranx_Report1.EOF = False
                    ' The shared abort flag is checked before each row; when it is set, the GoTo
                    ' leaves both loops at once, rows already added stay in the list, and the
                    ' common ending still runs.
                    If AppGlobals.reportAbort = True Then
                        GoTo FooterReached
                    End If
                    ' With 4 rows the bar shows 25, 50, 75 and 100; the Double result is converted
                    ' to an Integer when it is assigned to Value.
                    PrgressBar.Value = (tmpcntr1 / ADS_tranx_Report1.RecordCount) * 100
                    tmpcntr1 = tmpcntr1 + 1

                    ' Every row fills only as many slots as its columns need, so slots 0 to 37 are
                    ' emptied first to stop a shorter row showing values left over from the
                    ' previous one.
                    rowarr(0) = ""
                    rowarr(1) = ""
                    rowarr(2) = ""
                    rowarr(3) = ""
                    rowarr(4) = ""
                    rowarr(5) = ""
                    rowarr(6) = ""
                    rowarr(7) = ""
                    rowarr(8) = ""
                    rowarr(9) = ""
                    rowarr(10) = ""
                    rowarr(11) = ""
                    rowarr(12) = ""
                    rowarr(13) = ""
                    rowarr(14) = ""
                    rowarr(15) = ""
                    rowarr(16) = ""
                    rowarr(17) = ""
                    rowarr(18) = ""
                    rowarr(19) = ""
                    rowarr(20) = ""
                    rowarr(21) = ""
                    rowarr(22) = ""
                    rowarr(23) = ""
                    rowarr(24) = ""
                    rowarr(25) = ""
                    rowarr(26) = ""
                    rowarr(27) = ""
                    rowarr(28) = ""
                    rowarr(29) = ""
                    rowarr(30) = ""
                    rowarr(31) = ""
                    rowarr(32) = ""
                    rowarr(33) = ""
                    rowarr(34) = ""
                    rowarr(35) = ""
                    rowarr(36) = ""
                    rowarr(37) = ""
                    ' para is the column cursor. Each value is written at para and para is then
                    ' increased, so para always equals the index of the column being filled, and
                    ' Throw_Total_Footer(para) is updated before the increase so each total sits
                    ' under its own column.
                    para = 0
                    ' Method 1 rows are challan lines and fill the Ordered column; every other row
                    ' is an adjustment and fills the Adjusted and Pending columns instead.
                    If ADS_tranx_Report1.Fields.Item("method").Value = 1 Then

                        ' Date and due date use the same company date type test as the headers, so
                        ' rows and headers show the same date format.
                        rowarr(para) = ADS_tranx_Report1.Fields.Item("refno").Value
                        para = para + 1
                        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                            rowarr(para) = DateToCompanyFormat(ADS_tranx_Report1.Fields.Item("dated").Value)
                        Else
                            rowarr(para) = Format(ADS_tranx_Report1.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        para = para + 1
                        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                            rowarr(para) = DateToCompanyFormat(ADS_tranx_Report1.Fields.Item("duedate").Value)
                        Else
                            rowarr(para) = Format(ADS_tranx_Report1.Fields.Item("duedate").Value, "dd-MM-yyyy")
                        End If
                        para = para + 1
                        ' When vchcode is negative the Vch. No. column shows the trimmed reference
                        ' number instead of the voucher number.
                        If ADS_tranx_Report1.Fields.Item("vchcode").Value < 0 Then
                            rowarr(para) = Trim(ADS_tranx_Report1.Fields.Item("refno").Value)
                            para = para + 1
                        Else
                            rowarr(para) = Trim(ADS_tranx_Report1.Fields.Item("vchno").Value)
                            para = para + 1
                        End If
                        ' The Type column shows the short name Vchtype2ShortName returns for the
                        ' line's voucher type.
                        rowarr(para) = MasterData.Vchtype2ShortName(ADS_tranx_Report1.Fields.Item("vchtype").Value)
                        para = para + 1
                        rowarr(para) = ADS_tranx_Report1.Fields.Item("Iname").Value
                        para = para + 1
                        ' Parameter values are read from fields para1 up to paraN, where N is the
                        ' current layout's count, and written in the same order as the P columns;
                        ' the stored text is shown as read.
                        For ParaNo As Integer = 1 To reco1.Fields.Item("numberofparameter").Value
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("para" & ParaNo).Value
                            para = para + 1
                        Next
                        ' A challan row in "ALL" mode fills the Ordered column of each of the
                        ' three unit blocks and leaves Adjusted and Pending empty; the Ordered
                        ' quantity is also added to that column's footer total.
                        If ReportFilters.Item(6) = "ALL" Then
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("munit").Value
                            para = para + 1
                            rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("mqty1").Value, 2)
                            ' A blank footer entry is set to 0 before CDbl reads it, so the first
                            ' row added to a column starts from zero instead of failing on empty
                            ' text. Each new total is stored back as text formatted to two
                            ' decimals, and the next row reads that text again.
                            If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                            Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("mqty1").Value), 2)
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ' The price is the line total divided by the ordered quantity: amt
                                ' 5000 over mqty1 100 shows 50.00. The Amount column shows amt
                                ' itself, and that value is added to the footer.
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value / ADS_tranx_Report1.Fields.Item("mqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("amt").Value), 2)
                                para = para + 1
                            End If

                            ' The alternate and sub blocks repeat the same pattern with aqty1 and
                            ' sqty1, but each price divides the same amt, so every challan line
                            ' adds its amount to all three Amount totals.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("aunit").Value
                            para = para + 1
                            rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                            Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("aqty1").Value), 2)
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value / ADS_tranx_Report1.Fields.Item("aqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("amt").Value), 2)
                                para = para + 1
                            End If
                            ' Sub block of a challan row, filled exactly as the main and alternate
                            ' blocks.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("sunit").Value
                            para = para + 1
                            rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                            Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("sqty1").Value), 2)
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value / ADS_tranx_Report1.Fields.Item("sqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("amt").Value), 2)
                                para = para + 1
                            End If
                        Else
                            ' Single-unit challan row: one Ordered value from qty1, with Adjusted
                            ' and Pending left empty.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("unit").Value
                            para = para + 1
                            rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                            Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("qty1").Value), 2)
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            ' The same amt is divided by whichever quantity was chosen as qty1, so
                            ' the price follows the selected unit.
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value / ADS_tranx_Report1.Fields.Item("qty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("amt").Value), 2)
                                para = para + 1
                            End If
                        End If
                        ' The item is built from all 41 slots, and the list shows only as many as
                        ' it has columns. The Tag joins vchcode, series and vchtype with a
                        ' semicolon after each, for example "125;3;4;".
                        lvi = New System.Windows.Forms.ListViewItem(rowarr)
                        ' Challan rows and adjustment rows are tagged in the same format, so code
                        ' reading the Tag gets the same layout from either kind of row.
                        lvi.Tag = ADS_tranx_Report1.Fields.Item("vchcode").Value & ";" & ADS_tranx_Report1.Fields.Item("series").Value & ";" & ADS_tranx_Report1.Fields.Item("vchtype").Value & ";"
                        MastList.Items.Add(lvi)
                    Else
                        ' Adjustment row: the first columns are filled the same way as for a
                        ' challan row, so both kinds of line show in the same layout.
                        rowarr(para) = ADS_tranx_Report1.Fields.Item("refno").Value
                        para = para + 1
                        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                            rowarr(para) = DateToCompanyFormat(ADS_tranx_Report1.Fields.Item("dated").Value)
                        Else
                            rowarr(para) = Format(ADS_tranx_Report1.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        para = para + 1
                        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                            rowarr(para) = DateToCompanyFormat(ADS_tranx_Report1.Fields.Item("duedate").Value)
                        Else
                            rowarr(para) = Format(ADS_tranx_Report1.Fields.Item("duedate").Value, "dd-MM-yyyy")
                        End If
                        para = para + 1
                        If ADS_tranx_Report1.Fields.Item("vchcode").Value < 0 Then
                            rowarr(para) = Trim(ADS_tranx_Report1.Fields.Item("refno").Value)
                            para = para + 1
                        Else
                            rowarr(para) = Trim(ADS_tranx_Report1.Fields.Item("vchno").Value)
                            para = para + 1
                        End If
                        rowarr(para) = MasterData.Vchtype2ShortName(ADS_tranx_Report1.Fields.Item("vchtype").Value)
                        para = para + 1
                        rowarr(para) = ADS_tranx_Report1.Fields.Item("Iname").Value
                        para = para + 1
                        For ParaNo As Integer = 1 To reco1.Fields.Item("numberofparameter").Value
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("para" & ParaNo).Value
                            para = para + 1
                        Next
                        ' In "ALL" mode each unit block of an adjustment row leaves Ordered empty,
                        ' shows the adjusted quantity and then the running pending balance for
                        ' that unit.
                        If ReportFilters.Item(6) = "ALL" Then
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("munit").Value
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            ' The Adjusted column and its footer total always use the absolute
                            ' value of mqty1, so a value of -30 or 30 both show and add 30.00.
                            If ADS_tranx_Report1.Fields.Item("mqty1").Value < 0 Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("mqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("mqty1").Value * -1), 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("mqty1").Value), 2)
                                para = para + 1
                            End If
                            ' If no matching challan lines exist the ordered total comes back as
                            ' NULL and is treated as 0 for the pending balance.
                            If IsDBNull(ADS_tranx_Report1.Fields.Item("tlmqty1").Value) = True Then
                                tlmqty1 = 0
                            Else
                                tlmqty1 = ADS_tranx_Report1.Fields.Item("tlmqty1").Value
                            End If
                            ' The negated quantity is written back into the recordset field, and
                            ' both the running balance and the amount below read this changed
                            ' value. A row whose mqty1 was 30 now holds -30 in that field.
                            ADS_tranx_Report1.Fields.Item("mqty1").Value = ADS_tranx_Report1.Fields.Item("mqty1").Value * -1
                            ' The first adjustment row starts the balance from its own ordered
                            ' total; later rows continue from the running balance and do not read
                            ' their own ordered total again. With tlmqty1 = 100 and mqty1 values
                            ' of 30 then 20, the balance becomes 100 - 30 = 70 and then 70 - 20 =
                            ' 50.
                            If tmcnt = 0 Then
                                tmqty1 = tlmqty1 + ADS_tranx_Report1.Fields.Item("mqty1").Value
                                tmcnt = 1
                            Else
                                pmqty1 = tmqty1 + ADS_tranx_Report1.Fields.Item("mqty1").Value
                                tmqty1 = pmqty1
                            End If

                            ' Pending is shown as an absolute value, so a balance of -10 after
                            ' over-adjustment shows as 10.00.
                            If tmqty1 < 0 Then
                                rowarr(para) = FormatDecimal(tmqty1 * -1, 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(tmqty1, 2)
                                para = para + 1
                            End If


                            ' The price here is tlamt divided by the raw tlmqty1 field (not the
                            ' 0-defaulted local), so it is the average price of the ordered lines.
                            ' The amount multiplies that price by the field times -1, which undoes
                            ' the write-back above and gives the original mqty1: tlamt 5000,
                            ' tlmqty1 100 and mqty1 30 give price 50.00 and amount 1500.00, added
                            ' to the footer.
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlmqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlmqty1").Value) * (ADS_tranx_Report1.Fields.Item("mqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlmqty1").Value) * (ADS_tranx_Report1.Fields.Item("mqty1").Value * -1)), 2)
                                para = para + 1
                            End If
                            ' The alternate block uses its own running balance (taqty1, tacnt) and
                            ' its own ordered total, so each unit's pending figure is tracked
                            ' separately from the others.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("aunit").Value
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ADS_tranx_Report1.Fields.Item("aqty1").Value < 0 Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("aqty1").Value * -1), 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("aqty1").Value), 2)
                                para = para + 1
                            End If
                            ' A NULL alternate ordered total is treated as 0, as for the main
                            ' unit.
                            If IsDBNull(ADS_tranx_Report1.Fields.Item("tlaqty1").Value) = True Then
                                tlaqty1 = 0
                            Else
                                tlaqty1 = ADS_tranx_Report1.Fields.Item("tlaqty1").Value
                            End If
                            ADS_tranx_Report1.Fields.Item("aqty1").Value = ADS_tranx_Report1.Fields.Item("aqty1").Value * -1
                            If tacnt = 0 Then
                                taqty1 = tlaqty1 + ADS_tranx_Report1.Fields.Item("aqty1").Value
                                tacnt = 1
                            Else
                                paqty1 = taqty1 + ADS_tranx_Report1.Fields.Item("aqty1").Value
                                taqty1 = paqty1
                            End If

                            If taqty1 < 0 Then
                                rowarr(para) = FormatDecimal(taqty1 * -1, 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(taqty1, 2)
                                para = para + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlaqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlaqty1").Value) * (ADS_tranx_Report1.Fields.Item("aqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlaqty1").Value) * (ADS_tranx_Report1.Fields.Item("aqty1").Value * -1)), 2)
                                para = para + 1
                            End If
                            ' The sub block follows the same steps with sqty1, tlsqty1, tsqty1 and
                            ' tscnt.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("sunit").Value
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ADS_tranx_Report1.Fields.Item("sqty1").Value < 0 Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("sqty1").Value * -1), 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("sqty1").Value), 2)
                                para = para + 1
                            End If
                            ' A NULL sub ordered total is treated as 0 before it starts the sub
                            ' running balance.
                            If IsDBNull(ADS_tranx_Report1.Fields.Item("tlsqty1").Value) = True Then
                                tlsqty1 = 0
                            Else
                                tlsqty1 = ADS_tranx_Report1.Fields.Item("tlsqty1").Value
                            End If
                            ADS_tranx_Report1.Fields.Item("sqty1").Value = ADS_tranx_Report1.Fields.Item("sqty1").Value * -1
                            If tscnt = 0 Then
                                tsqty1 = tlsqty1 + ADS_tranx_Report1.Fields.Item("sqty1").Value
                                tscnt = 1
                            Else
                                psqty1 = tsqty1 + ADS_tranx_Report1.Fields.Item("sqty1").Value
                                tsqty1 = psqty1
                            End If

                            If tsqty1 < 0 Then
                                rowarr(para) = FormatDecimal(tsqty1 * -1, 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(tsqty1, 2)
                                para = para + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlsqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlsqty1").Value) * (ADS_tranx_Report1.Fields.Item("sqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlsqty1").Value) * (ADS_tranx_Report1.Fields.Item("sqty1").Value * -1)), 2)
                                para = para + 1
                            End If
                        Else
                            ' Single-unit adjustment row: the same steps as one "ALL" block, using
                            ' qty1, tlqty1 and the tqty1/tcnt running balance.
                            rowarr(para) = ADS_tranx_Report1.Fields.Item("unit").Value
                            para = para + 1
                            rowarr(para) = ""
                            para = para + 1
                            If ADS_tranx_Report1.Fields.Item("qty1").Value < 0 Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("qty1").Value * -1), 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl(ADS_tranx_Report1.Fields.Item("qty1").Value), 2)
                                para = para + 1
                            End If
                            If IsDBNull(ADS_tranx_Report1.Fields.Item("tlqty1").Value) = True Then
                                tlqty1 = 0
                            Else
                                tlqty1 = ADS_tranx_Report1.Fields.Item("tlqty1").Value
                            End If
                            ADS_tranx_Report1.Fields.Item("qty1").Value = ADS_tranx_Report1.Fields.Item("qty1").Value * -1
                            ' As in the "ALL" blocks, only the first adjustment row in this layout
                            ' pass takes its start value from tlqty1; after that the balance only
                            ' goes down by each adjustment's quantity.
                            If tcnt = 0 Then
                                tqty1 = tlqty1 + ADS_tranx_Report1.Fields.Item("qty1").Value
                                tcnt = 1
                            Else
                                pqty1 = tqty1 + ADS_tranx_Report1.Fields.Item("qty1").Value
                                tqty1 = pqty1
                            End If

                            If tqty1 < 0 Then
                                rowarr(para) = FormatDecimal(tqty1 * -1, 2)
                                para = para + 1
                            Else
                                rowarr(para) = FormatDecimal(tqty1, 2)
                                para = para + 1
                            End If
                            ' The price comes from tlamt over the raw tlqty1 field, and the amount
                            ' is price times the original qty1, recovered by multiplying the
                            ' written-back field by -1.
                            If ReportFilters.Item(7) = "Y" Then
                                rowarr(para) = FormatDecimal(ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlqty1").Value, 2)
                                para = para + 1
                                rowarr(para) = FormatDecimal((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlqty1").Value) * (ADS_tranx_Report1.Fields.Item("qty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(para))) = 0 Then Throw_Total_Footer(para) = 0
                                Throw_Total_Footer(para) = FormatDecimal(CDbl(Throw_Total_Footer(para)) + CDbl((ADS_tranx_Report1.Fields.Item("tlamt").Value / ADS_tranx_Report1.Fields.Item("tlqty1").Value) * (ADS_tranx_Report1.Fields.Item("qty1").Value * -1)), 2)
                                para = para + 1
                            End If
                        End If

                        ' The adjustment row is added directly after the rows before it, so in the
                        ' list it sits in date order among the challan lines it adjusts.
                        lvi = New System.Windows.Forms.ListViewItem(rowarr)
                        lvi.Tag = ADS_tranx_Report1.Fields.Item("vchcode").Value & ";" & ADS_tranx_Report1.Fields.Item("series").Value & ";" & ADS_tranx_Report1.Fields.Item("vchtype").Value & ";"
                        MastList.Items.Add(lvi)
                    End If
                    ' The next result row is read; the running balances carry over to it because
                    ' they are declared outside this inner loop.
                    ADS_tranx_Report1.MoveNext()
                End While
                ' Moving to the next layout row repeats the whole build, adding another set of
                ' columns and rows after the current ones.
                reco1.MoveNext()
            End While
' Target of the abort jump; reaching it skips the rest of both loops but still runs the common
' ending below.
FooterReached:
        End If
        ' This ending runs after both the refresh path and the full build, so the list is always
        ' in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both shared flags are left True on every exit, and the progress bar is hidden and
        ' repainted before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
