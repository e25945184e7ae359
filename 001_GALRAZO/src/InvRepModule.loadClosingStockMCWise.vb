' Builds an MC-wise closing stock report in a ListView. Each master1 row with mastertype 11 that
' passes the MC filter becomes one row, holding totals summed over the items that pass the item
' filter. ReportFilters works by position: 0–2 item scope, 3–5 MC scope, 6 as-on date, 8 zero-row
' handling, 9–12 which value columns appear, 13 query variant, while 7 and 14 only go into
' drill-down tags. Column order, the cell index kcnt and the Throw_Total_Footer index move in
' step, so footers add up grand totals across rows. AppGlobals.reportAbort is checked once per MC
' and set to True on both ways out.
Imports DenBase
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef, but only ReportReload, Throw_Total_Footer and the label, list and
    ''' progress bar contents are changed for the caller. ReportReload is the flag that stops a
    ''' second refresh from rebuilding the report, and Throw_Total_Footer collects the grand totals
    ''' that go in the footer.
    ''' </summary>
    Public Sub loadClosingStockMCWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based counter of MCs processed so far, used only to drive the progress bar
        ' percentage.
        Dim icnt As Long

        ' When refresh is ticked and this report was already loaded once, the method does not
        ' rebuild anything. It only signals completion through the same globals and hides the bar,
        ' which leaves the existing rows and totals in place.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control goes back to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work is done, so the next call made with RefreshReport checked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "MC Wise Closing Stock"
        ' Both items and columns are cleared, because the columns added below depend on filters
        ' 9–12 and can differ from one run to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' frmt receives the header and footer labels and the footer array. It is called once
        ' before the columns are built and once after.
        frmt(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Column 0 is always the MC name. The value columns that follow are added only when their
        ' filter flag is "Y", in the fixed order main, alt, sub, amount. The cell filling further
        ' down must follow that same order.
        MastList.Columns.Add("Particular", 240, HorizontalAlignment.Left)
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Main Qty.", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Alt Qty.", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Sub Qty.", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        End If

        frmt(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header 2 describes the item scope from filter 0. An unrecognised value leaves the label
        ' as it was.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Items "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Items"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If

        ' Header 4 describes the MC scope from filter 3, which takes the same values as filter 0
        ' except CATEGORY.
        If ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "All MC"
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "MC Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "MC Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Selected MC"
        End If

        ' The as-on date in filter 6 is shown either through ToRomanDate or as dd-MM-yyyy,
        ' depending on the company date type. CDate throws if filter 6 is not a valid date.
        If AppGlobals.Comp_CompanyDateType = RomanDateType Then
            Lbl_Header5.Text = "Report as on : " & ToRomanDate(CDate(ReportFilters(6)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        Dim SqlString As String
        Dim val As Long
        Dim rs As New ADODB.Recordset

        ' Reads v10 from the config row with mastercode 1 into val. When the query returns no
        ' rows, val stays 0.
        SqlString = "Select v10 from config where mastercode=1"

        rs = QueryExecutor.RunSqlQueryReturn(SqlString, 1)
        If rs.RecordCount > 0 Then
            val = rs.Fields("v10").Value
        End If
        rs.Close()
        Dim QtyCond As String

        Dim StkValueMethod As Integer = 0
        StkValueMethod = InventorySettings.StkValueMethod
        ' QtyCond is a SQL fragment appended after a table alias and a dot, so it must start with
        ' a column name. The two lists differ only by voucher type 39: it is excluded unless
        ' job-work-out transfer quantity is enabled.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            QtyCond = "vchtype not in(12,13,26,27,28,29,30,31,32,36,36)"
        Else
            QtyCond = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36,36)"
        End If


        ' The same as-on date, converted implicitly to a Date. It is passed to ItemCostingValue
        ' for every item.
        Dim CalculateDate As Date
        CalculateDate = ReportFilters(6)

        ' A cell buffer for one ListView row. Index 0 holds the MC name and 1 to 4 hold the
        ' enabled value columns, so eight slots leave room to spare.
        Dim nullarr(7) As String

        ' After getload has been given the list, details view, grid lines and full-row selection
        ' are forced on.
        getload("ClosingStockMCWise", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Selects the MCs to report on: name, code, and the B6 flag that later decides whether the
        ' row drills down bin-wise. For ALL no condition is added.
        Dim btch_srch As String = "Select name,Code,B6 from master1 where mastertype=11 "
        If ReportFilters(3) = "ALL" Then
        ElseIf ReportFilters(3) = "GROUP" Then
            ' The group helper's text goes directly before the literal -1 in the IN list. It must
            ' therefore end with a comma so that -1 becomes a separate entry rather than a
            ' subtraction.
            btch_srch = btch_srch & " and parentgrp in (" & MCGrpCode(ReportFilters(4)) & "-1)"
        ElseIf ReportFilters(3) = "ONE" Then

            ' A single MC is chosen by code, found from its name with master type 11.
            btch_srch = btch_srch & " and Code = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' For SELECTED, the comma-separated MC code list built elsewhere in TempSelectedMC is
            ' inserted as it stands. An empty list would produce invalid SQL.
            btch_srch = btch_srch & " and Code in ( " & AppGlobals.TempSelectedMC & ") "

        End If
        ' Ordering by name sets the order of report rows, because rows are added in the order this
        ' recordset is read.
        btch_srch = btch_srch & " order by name "
        Dim rs1 As New ADODB.Recordset

        rs1 = QueryExecutor.RunSqlQueryReturn(btch_srch, 1)

        ' Of these, only billrate1 and billrate2 are used below. Per-MC totals are declared inside
        ' the loop.
        Dim Tot_Op_Qty, OpValue, Tot_Item_Value As Double
        Dim billrate1, billrate2 As Double
        Dim T_OpenStock, TBillRate1, TBillRate2 As Double
        ' Holds the last item code seen, and is updated after each item row is read.
        Dim Temp_MCCode As Long = -1
        icnt = 1
        ' Skips the whole loop, and with it the division by RecordCount, when no MC matches.
        If rs1.RecordCount > 0 Then
            While rs1.EOF = False


                ' reportAbort is never reset to False in this method. The caller must clear it
                ' before calling, or the loop stops at the first MC and no rows are added.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' The counter runs from 1, so with 4 MCs the bar shows 25, 50, 75 and then 100,
                ' and never goes past 100.
                PrgressBar.Value = (icnt / rs1.RecordCount) * 100
                icnt = icnt + 1

                ' Blanks the cells left over from the previous MC, so a row with fewer enabled
                ' columns cannot inherit old values.
                nullarr(0) = ""
                nullarr(1) = ""
                nullarr(2) = ""
                nullarr(3) = ""
                nullarr(4) = ""
                nullarr(5) = ""
                nullarr(6) = ""

                ' Per-MC accumulators, reset to zero for each MC before its items are summed.
                Dim Tot_mainQty, Tot_altQty, Tot_subQty, Tot_amount As Double
                Tot_mainQty = 0
                Tot_altQty = 0
                Tot_subQty = 0
                Tot_amount = 0
                billrate1 = 0
                Dim sql As String
                Dim mainCols, altcols, SubCols As Double
                Dim MainOpeningStock, AltOpeningStock, SubOpeningStock, OpeningValue, amt As Double
                Dim MainOpQty, AltOpQty, SubOpQty, OpeningVal As Double

                ' Filter 13 chooses between two SQL shapes. "N" reads transaction quantities only
                ' from tran2. Any other value also unions in masterbundle rows and then regroups.
                If ReportFilters(13) = "N" Then

                    ' One result row per item, using correlated subqueries against master1. The MC
                    ' code from rs1 is placed as a literal into each subquery.
                    sql = "select code,B6,"
                    ' opqty

                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rs1.Fields("Code").Value & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rs1.Fields("Code").Value & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rs1.Fields("Code").Value & ") as SubOpeningStock ,"

                    ' Opening quantities in v1, v2 and v3 and opening value in v4 come from
                    ' masteropnitem for this item-and-MC pair. SUM returns NULL when there are
                    ' none, and the reader later turns that into 0.
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rs1.Fields("Code").Value & ") as OpeningValue ,"
                    'closing 
                    sql = sql & " v25 as MRP ,  "
                    sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                    'mainQty
                    sql = sql & " (select sum(main.v145) from tran2 as main where main." & QtyCond & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and main.vchcode in (select vchcode from tran1 where v40 <> 0) and main.mastercode1=master1.code and main.mastercode2 = " & rs1.Fields("Code").Value & "  "

                    ' Only transactions dated on or before the as-on date count, which is what
                    ' makes these closing figures. DateSetting turns the date into SQL text for
                    ' this comparison.
                    sql = sql & "  and main.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    ' Grouping by item inside a subquery already limited to one item yields at
                    ' most one value per subquery.
                    sql = sql & " group by main.mastercode1) as mainqty, "
                    'altqty
                    sql = sql & " (select sum(alt.v146) from tran2 as alt where alt." & QtyCond & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and alt.vchcode in (select vchcode from tran1 where v40 <> 0)  and alt.mastercode1=master1.code and alt.mastercode2 = " & rs1.Fields("Code").Value & " "
                    sql = sql & " and alt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by alt.mastercode1) as altqty, "
                    'subqty
                    sql = sql & " (select sum(sub.v147) from tran2 as sub where sub." & QtyCond & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and sub.vchcode in (select vchcode from tran1 where v40 <> 0)  and sub.mastercode1=master1.code and sub.mastercode2 = " & rs1.Fields("code").Value & "   "
                    sql = sql & " and sub.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by sub.mastercode1) as subqty, "
                    'amount
                    sql = sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & QtyCond & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and Amt.vchcode in (select vchcode from tran1 where v40 <> 0)  and Amt.mastercode1=master1.code and Amt.mastercode2 = " & rs1.Fields("code").Value & "   "
                    sql = sql & " and Amt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by Amt.mastercode1) as tAmt "

                    sql = sql & " from master1 "
                    ' Only items (mastertype 6) with b18 set to -1 are included. The item scope
                    ' filters below narrow this further.
                    sql = sql & " where mastertype=6 and b18=-1"
                    If ReportFilters(0) = "ONE" Then
                        sql = sql & " and code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0)
                    ElseIf ReportFilters(0) = "ALL" Then
                        sql = sql & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' The same trailing-comma rule as for the MC group applies to the item
                        ' group list placed before -1.
                        sql = sql & " and (parentgrp in (" & ItemGrpCode(ReportFilters(1)) & "-1)) "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' Uses the preselected item code list in TempSelectedItem, inserted as it
                        ' stands.
                        sql = sql & " and code in (" & (AppGlobals.TempSelectedItem) & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        ' CATEGORY selects items linked in mastercategory to the category whose
                        ' code is looked up with master type 121.
                        sql = sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                    End If
                    sql = sql & " order by name"

                Else
                    ' The outer query adds up the inner *1 columns under the names the reader
                    ' expects: mainqty, altqty, subqty and tamt. The opening columns are grouped
                    ' rather than summed, so values that appear identically in both halves of the
                    ' union are counted once.
                    sql = "select code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1)as subqty,sum(tamt1) as tamt from("
                    sql = sql & "select code,"

                    ' opqty

                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rs1.Fields("code").Value & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rs1.Fields("code").Value & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rs1.Fields("code").Value & ") as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rs1.Fields("code").Value & ") as OpeningValue ,"
                    'closing 
                    sql = sql & " v25 as MRP ,  "
                    sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                    'mainQty
                    sql = sql & " (select sum(main.v145) from tran2 as main where main." & QtyCond & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and main.vchcode in (select vchcode from tran1 where v40 <> 0)  and main.mastercode1=master1.code and main.mastercode2 = " & rs1.Fields("code").Value & "  "
                    sql = sql & " and main.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by main.mastercode1) as mainqty1, "
                    'altqty
                    sql = sql & " (select sum(alt.v146) from tran2 as alt where alt." & QtyCond & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and alt.vchcode in (select vchcode from tran1 where v40 <> 0)  and alt.mastercode1=master1.code and alt.mastercode2 = " & rs1.Fields("code").Value & " "
                    sql = sql & " and alt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by alt.mastercode1) as altqty1, "
                    'subqty
                    sql = sql & " (select sum(sub.v147) from tran2 as sub where sub." & QtyCond & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and sub.vchcode in (select vchcode from tran1 where v40 <> 0)  and sub.mastercode1=master1.code and sub.mastercode2 = " & rs1.Fields("code").Value & "  "
                    sql = sql & " and sub.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by sub.mastercode1) as subqty1, "
                    'amount
                    sql = sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & QtyCond & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and Amt.vchcode in (select vchcode from tran1 where v40 <> 0)  and Amt.mastercode1=master1.code and Amt.mastercode2 = " & rs1.Fields("code").Value & "  "
                    sql = sql & " and Amt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by Amt.mastercode1) as tAmt1 "

                    sql = sql & " from master1 "
                    ' This variant also leaves out items whose v45 is 4, in both halves of the
                    ' union.
                    sql = sql & " where mastertype=6 and b18=-1 and v45<>4 "
                    If ReportFilters(0) = "ONE" Then
                        sql = sql & " and code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0)
                    ElseIf ReportFilters(0) = "ALL" Then
                        sql = sql & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        sql = sql & " and (parentgrp in (" & ItemGrpCode(ReportFilters(1)) & "-1)) "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        sql = sql & " and code in (" & (AppGlobals.TempSelectedItem) & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        sql = sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                    End If
                    ' UNION ALL keeps both halves for the same item. The outer GROUP BY then adds
                    ' the tran2 movement and the masterbundle movement together.
                    sql = sql & " union all "

                    'by bin 
                    sql = sql & "select code,"
                    ' opqty
                    sql = sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rs1.Fields("code").Value & ") as MainOpeningStock ,"
                    sql = sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rs1.Fields("code").Value & ") as AltOpeningStock ,"
                    sql = sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rs1.Fields("code").Value & ") as SubOpeningStock ,"
                    sql = sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rs1.Fields("code").Value & ") as OpeningValue ,"
                    'closing 
                    sql = sql & " v25 as MRP ,  "
                    sql = sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                    'mainQty
                    sql = sql & " (select sum(main.mainqty) from masterbundle as main where main." & QtyCond & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and main.PostApprovalStatus <> 0 and main.griditemcode=master1.code and main.mccode = " & rs1.Fields("code").Value & " "
                    ' The masterbundle half matches items through griditemcode and MCs through
                    ' mccode, reads the mainqty, altqty and subqty columns, and takes only
                    ' vouchers with a trantype-1 tran2 line and a PostApprovalStatus other than 0.
                    sql = sql & " and main.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by main.griditemcode) as mainqty1, "
                    'altqty
                    sql = sql & " (select sum(alt.altqty) from masterbundle as alt where alt." & QtyCond & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  and alt.PostApprovalStatus <> 0  and alt.griditemcode=master1.code and alt.mccode = " & rs1.Fields("code").Value & "  "
                    sql = sql & " and alt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by alt.griditemcode) as altqty1, "
                    'subqty
                    sql = sql & " (select sum(sub.subqty) from masterbundle as sub where sub." & QtyCond & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8,10) and t.vchtype in(9,2,10,3) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & " and sub.PostApprovalStatus <> 0  and sub.griditemcode=master1.code and sub.mccode = " & rs1.Fields("code").Value & "  "
                    sql = sql & " and sub.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by sub.griditemcode) as subqty1, "
                    'amt
                    sql = sql & " (select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & QtyCond & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt.griditemcode=master1.code and Amt.mccode = " & rs1.Fields("code").Value & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & "  and Amt.PostApprovalStatus <> 0    "
                    ' The masterbundle amount GrdTag_GrdAmount uses the same date bound. Its
                    ' voucher exclusion is checked against tran1 with vchtype 9 or 2, where the
                    ' other subqueries use tran2 with vchtypes 9, 2, 10 and 3.
                    sql = sql & " and Amt.dated <= " & DateSetting(CDate(ReportFilters(6)), 0, False) & " "
                    sql = sql & " group by Amt.griditemcode) as tAmt1 "

                    sql = sql & " from master1 "
                    sql = sql & " where mastertype=6 and b18=-1 and v45<>4 "
                    If ReportFilters(0) = "ONE" Then
                        sql = sql & " and  code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0)
                    ElseIf ReportFilters(0) = "ALL" Then
                        sql = sql & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        sql = sql & " and (parentgrp in (" & ItemGrpCode(ReportFilters(1)) & "-1)) "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        sql = sql & " and code in (" & (AppGlobals.TempSelectedItem) & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        sql = sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                    End If
                    ' The derived table must be aliased for the outer GROUP BY. The grouping
                    ' columns must match the outer select list exactly.
                    sql = sql & " ) as v group by code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp"
                End If

                Dim rs3 As New ADODB.Recordset
                ' One row per matching item for this MC. An empty result leaves all totals at
                ' zero.
                rs3 = QueryExecutor.RunSqlQueryReturn(sql, 1)
                Do While rs3.EOF = False
                    nullarr(0) = ""
                    nullarr(1) = ""
                    nullarr(2) = ""
                    nullarr(3) = ""
                    nullarr(4) = ""
                    nullarr(5) = ""
                    nullarr(6) = ""


                    ' Each database NULL, meaning no opening or no transactions, is turned into 0
                    ' before any arithmetic. Quantities pass through GetQty with the decimal
                    ' setting of their own unit.
                    If Not IsDBNull(rs3.Fields("mainqty").Value) Then
                        mainCols = GetQty(rs3.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                    Else
                        mainCols = 0
                    End If
                    If Not IsDBNull(rs3.Fields("altqty").Value) Then
                        altcols = GetQty(rs3.Fields("altqty").Value, InventorySettings.AltQtyDecimal)
                    Else
                        altcols = 0
                    End If
                    If Not IsDBNull(rs3.Fields("subqty").Value) Then
                        SubCols = GetQty(rs3.Fields("subqty").Value, InventorySettings.SubUnitDecimal)
                    Else
                        SubCols = 0
                    End If
                    If Not IsDBNull(rs3.Fields("MainOpeningStock").Value) Then
                        MainOpeningStock = rs3.Fields("MainOpeningStock").Value
                    Else
                        MainOpeningStock = 0
                    End If
                    If Not IsDBNull(rs3.Fields("AltOpeningStock").Value) Then
                        AltOpeningStock = rs3.Fields("AltOpeningStock").Value
                    Else
                        AltOpeningStock = 0
                    End If
                    If Not IsDBNull(rs3.Fields("SubOpeningStock").Value) Then
                        SubOpeningStock = rs3.Fields("SubOpeningStock").Value
                    Else
                        SubOpeningStock = 0
                    End If

                    If Not IsDBNull(rs3.Fields("OpeningValue").Value) Then
                        OpeningValue = rs3.Fields("OpeningValue").Value
                    Else
                        OpeningValue = 0
                    End If
                    ' The summed transaction amount is turned into a number with the currency
                    ' decimal places. It is only used in OpeningVal, which is overwritten below.
                    If Not IsDBNull(rs3.Fields("tAmt").Value) Then
                        amt = FormatNum(rs3.Fields("tAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        amt = 0
                    End If
                    ' Closing quantity is opening plus net movement up to the date. For example,
                    ' an opening of 20 with a net movement of -5 gives 15.
                    MainOpQty = MainOpeningStock + mainCols
                    AltOpQty = AltOpeningStock + altcols
                    SubOpQty = SubOpeningStock + SubCols
                    OpeningVal = amt + OpeningValue
                    ' ItemCostingValue is called with the item code, the MC code and the as-on
                    ' date. Its result becomes the item's amount, because OpeningVal is set to it
                    ' two lines below.
                    billrate1 = MasterData.ItemCostingValue(rs3.Fields("code").Value, rs1.Fields("code").Value, CalculateDate)
                    If Temp_MCCode <> rs3.Fields("code").Value Then
                        billrate2 = billrate1
                    Else
                        billrate2 = billrate1
                    End If
                    ' From here on the amount column carries the costing value, not the opening
                    ' value plus the summed transaction amount worked out above.
                    OpeningVal = billrate2
                    Temp_MCCode = rs3.Fields("code").Value

                    ' Each item's figures pass through FormatNum with 2 before being added, so MC
                    ' totals are sums of per-item results, not of raw sums.
                    Tot_mainQty = Tot_mainQty + FormatNum(MainOpQty, 2)
                    Tot_altQty = Tot_altQty + FormatNum(AltOpQty, 2)
                    Tot_subQty = Tot_subQty + FormatNum(SubOpQty, 2)
                    Tot_amount = Tot_amount + FormatNum(OpeningVal, 2)

                    rs3.MoveNext()

                Loop
                rs3.Close()
                Dim litem As ListViewItem
                litem = New ListViewItem(nullarr)
                ' kcnt is the next free cell index. It starts at 1 because cell 0 holds the MC
                ' name, and it moves only for enabled columns, so cells line up with the columns
                ' added at the top.
                Dim kcnt As Integer = 1

                ' With filter 8 set to "N", an MC whose total main quantity is zero gets no row,
                ' and its totals are not added to the footer.
                If ReportFilters(8) = "N" Then
                    If Tot_mainQty <> 0 Then
                        nullarr(0) = rs1.Fields("Name").Value
                        If ReportFilters(9) = "Y" Then

                            If Tot_mainQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_mainQty, InventorySettings.QtyDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_mainQty, InventorySettings.QtyDecimal)
                            End If
                            ' A footer slot is blank until the first row adds to it, so it is
                            ' seeded with 0 to keep CDbl from failing on an empty string.
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            ' The footer keeps a running grand total for this column across all
                            ' MCs. It is stored back as text, so each addition reads the previous
                            ' text with CDbl.
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_mainQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(10) = "Y" Then

                            If Tot_altQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_altQty, InventorySettings.AltQtyDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_altQty, InventorySettings.AltQtyDecimal)
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_altQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(11) = "Y" Then

                            If Tot_subQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_subQty, InventorySettings.SubUnitDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_subQty, InventorySettings.SubUnitDecimal)
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_subQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(12) = "Y" Then

                            ' The amount cell shows the signed total, the same value the footer
                            ' adds.
                            If Tot_amount > 0 Then
                                nullarr(kcnt) = (FormatNum(Tot_amount, 2))
                            Else
                                nullarr(kcnt) = (FormatNum(Tot_amount, 2))
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_amount, 2)
                            kcnt = kcnt + 1
                        End If
                        litem = New ListViewItem(nullarr)
                        ' When bins are enabled and this MC's B6 is -1, the row drills into a
                        ' bin-wise item view. The tag passes the date, the item scope, "Under MC"
                        ' and the MC name as semicolon-separated fields.
                        If InventorySettings.EnableBin = True And rs1.Fields("B6").Value = -1 Then
                            ' Tag fields are positional and end with a semicolon. Inserting or
                            ' reordering a field shifts every later position.
                            litem.Tag = "BinWiseItemWise" & ";" & ReportFilters(6) & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Under MC" & ";" & rs1.Fields(("Name")).Value & ";" & "" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";"

                        Else
                            ' The tag for a single item depends on which detail settings are on.
                            ' These are separate Ifs, so when several are true the last one wins,
                            ' in the order MRP, batch, parameter, serial number.
                            If ReportFilters(0) = "ONE" Then
                                If InventorySettings.SerialNoWiseDetails = True Then
                                    litem.Tag = "StockLedgerItemWise;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                                ' Compared with the serial-number tag, which is the same as the
                                ' no-detail tag below, the parameter tag sets to "Y" the first of
                                ' the three flags that follow ReportFilters(13) and an "N".
                                If InventorySettings.ParameterDetails = True Then

                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If


                                ' The batch tag sets the second of those three flags to "Y".
                                If InventorySettings.EnableBatch = True Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                                ' The MRP tag sets the third flag to "Y".
                                If InventorySettings.MRPWiseDetails = True Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                                End If
                                ' Used when none of the four detail settings is on. Its fields
                                ' match the serial-number tag.
                                If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                            Else
                                ' Item scopes other than ONE drill into the alphabetical balances
                                ' view. That tag passes the item scope, "ONE" with the MC name,
                                ' the date, filters 7 and 8, the column flags, and filters 14 and
                                ' 13.
                                litem.Tag = "ClosingStockAlphabeticalBalancesOnly" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";" & "Y" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(14) & ";" & ReportFilters(13) & ";"
                            End If

                        End If
                        ' Only reached when filter 8 is "N" and the main total is not zero.
                        MastList.Items.Add(litem)
                    End If
                Else
                    ' This test is true for every ordinary number, so in this branch every MC gets
                    ' a row, including those with zero stock. The cell, footer and tag logic below
                    ' matches the "N" branch.
                    If Tot_mainQty <= 0 Or Tot_mainQty >= 0 Then
                        nullarr(0) = rs1.Fields("Name").Value
                        If ReportFilters(9) = "Y" Then

                            If Tot_mainQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_mainQty, InventorySettings.QtyDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_mainQty, InventorySettings.QtyDecimal)
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_mainQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(10) = "Y" Then

                            If Tot_altQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_altQty, InventorySettings.AltQtyDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_altQty, InventorySettings.AltQtyDecimal)
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_altQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(11) = "Y" Then

                            If Tot_subQty > 0 Then
                                nullarr(kcnt) = GetQty(Tot_subQty, InventorySettings.SubUnitDecimal)
                            Else
                                nullarr(kcnt) = GetQty(Tot_subQty, InventorySettings.SubUnitDecimal)
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_subQty, 2)
                            kcnt = kcnt + 1
                        End If
                        If ReportFilters(12) = "Y" Then

                            If Tot_amount > 0 Then
                                nullarr(kcnt) = (FormatNum(Tot_amount, 2))
                            Else
                                nullarr(kcnt) = (FormatNum(Tot_amount, 2))
                            End If
                            If Len(Trim(Throw_Total_Footer(kcnt))) = 0 Then
                                Throw_Total_Footer(kcnt) = 0
                            End If
                            Throw_Total_Footer(kcnt) = FormatNum(CDbl(Throw_Total_Footer(kcnt)) + Tot_amount, 2)
                            kcnt = kcnt + 1
                        End If
                        litem = New ListViewItem(nullarr)
                        ' The same bin-wise drill-down rule as above, driven by the MC's B6 flag.
                        If InventorySettings.EnableBin = True And rs1.Fields("B6").Value = -1 Then
                            litem.Tag = "BinWiseItemWise" & ";" & ReportFilters(6) & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Under MC" & ";" & rs1.Fields(("Name")).Value & ";" & "" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";"

                        Else
                            ' The detail-setting precedence matches the earlier branch: the last
                            ' true setting among serial number, parameter, batch and MRP decides
                            ' the tag.
                            If ReportFilters(0) = "ONE" Then
                                If InventorySettings.SerialNoWiseDetails = True Then
                                    litem.Tag = "StockLedgerItemWise;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                                If InventorySettings.ParameterDetails = True Then

                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If


                                If InventorySettings.EnableBatch = True Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                                If InventorySettings.MRPWiseDetails = True Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                                End If


                                If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                                    litem.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                                End If
                            Else
                                ' Non-ONE item scopes again get the alphabetical balances tag. Its
                                ' field layout must stay the same as the one in the other branch.
                                litem.Tag = "ClosingStockAlphabeticalBalancesOnly" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rs1.Fields("Name").Value & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";" & "Y" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(14) & ";" & ReportFilters(13) & ";"
                            End If

                        End If
                        ' Rows are added in MC name order, as the MC query returns them.
                        MastList.Items.Add(litem)
                    End If

                End If

                ' Advances to the next MC. The abort check at the top of the loop then runs before
                ' that MC's queries.
                rs1.MoveNext()
            End While
        End If
        ' rs1 is closed on the normal path and after an abort, because the loop is left with Exit
        ' While.
        rs1.Close()
        ' Sets the same completion signals as the early exit, including reportAbort, which the
        ' caller must clear again before the next full build.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden and DoEvents lets the form repaint with the finished list before
        ' returning.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
