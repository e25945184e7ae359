' Builds the item day book for one item into a ListView. It first works out the opening stock from
' the item's opening rows plus all qualifying movement before the From date. It then walks every
' voucher line for that item between From and To and writes one row per line: in and out quantity,
' a running daily balance in the main, alternate and sub units, and optional amounts. Rows are
' filled before the columns are added, so the cell order must match the column order added
' afterwards. Footer totals build up by column index in Throw_Total_Footer, and the header and
' footer labels get the opening and closing balances. Every exit sets AppGlobals.reportAbort and
' tmpentercnt to True, and the row loop stops as soon as reportAbort is True, so callers must
' clear reportAbort before each call.
Imports System.IO.Directory
Imports System.Data.SQLite

Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 item name, 1 From date, 2 To date, 3 a master1 column
    ''' used for item and party names, 4 amounts ("Y"), 5 serial-number sub-rows ("Y"), 6
    ''' alternate-unit columns ("Y"), 7 sub-unit columns ("Y"), and 8 the voucher-type filter.
    ''' ReportReload and Throw_Total_Footer are written back to the caller through ByRef.
    ''' Lbl_Footer1, 3 and 4 are only handed to FillBlank1.
    ''' </summary>
    Public Sub loadItemDayBook(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Row counter that feeds the progress bar; it is also reset to 1 inside the loop.
        Dim clvSrNo As Long
        ' When the refresh box is ticked and a load has already set ReportReload, the method
        ' rebuilds nothing. It jumps to the shared cleanup at L10, which leaves the list as it was
        ' and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo L10
        End If
        ' Set before any work, so the next call sees a finished or running load through the ByRef
        ' flag.
        ReportReload = True
        Dim Mainunitname, Aunitname, Sunitname As String
        Dim qrybrgcondition1 As String
        Dim MaterialCentre As String
        Dim tmpavgqty, avgqty As Double
        LableHading.Text = "Item Day Book"

        ' Both rows and columns are cleared here; the real columns are added again only after the
        ' row loop.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        FillBlank1(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        qrybrgcondition1 = ""

        ' The branch clause is used only by the main row query and the last-purchase lookup. The
        ' opening, closing and costing figures are not restricted by branch. "ONE" and "GROUP"
        ' differ only in the second argument passed to QuotedStr.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                qrybrgcondition1 = qrybrgcondition1 & " and seriescode in (" & QuotedStr(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                qrybrgcondition1 = qrybrgcondition1 & " and seriescode in (" & QuotedStr(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FillBlank1(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Dumispresent As Int32 = 0
        Dim StockValueCode As Integer = 0
        ' Read once; it selects the valuation branch used for every row when amounts are shown.
        StockValueCode = InventorySettings.StkValueMethod
        Dim strsqlquerystring As String = ""
        Dim tmpqryname As String
        Dim tmprate As Double = 0
        Dim tmpqty As Double = 0
        Dim tmpFull As Double = 0
        Dim AmtRate As Double = 0
        Dim AmtFull As Double = 0
        Dim AmtQty As Double = 0

        Dim vchview As String
        ' The same vchview text is spliced into the opening, closing, valuation and row queries,
        ' so changing it moves all of them together. With "N", a fixed list of voucher types is
        ' left out, and type 39 stays included only when the job-work transfer setting is on. Any
        ' other value keeps every type except -999.
        If ReportFilters(8) = "N" Then
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                vchview = "vchtype not in(12,13,26,27,28,29,31,32,5,36)"
            Else
                vchview = "vchtype not in(12,13,26,27,28,29,31,32,5,39,36)"
            End If
        Else
            vchview = "vchtype not in(-999)"
        End If
        ' Slots 0 to 3 hold date, type, number and particulars. The cells from slot 4 on depend on
        ' the filters, and at most 12 of them are used (up to slot 15). Slots 0 to 21 are blanked
        ' for each row.
        Dim StrArr(25) As String
        Dim LvItm As ListViewItem
        MastList.BeginUpdate()
        AddColumsToListView("ItemDayBook", MastList)

        ' The Daily balances are what each row shows. The M balances carry the running total from
        ' one row to the next. The tmp...1 values hold the opening. The Cls values hold the
        ' closing balance shown in the footer.
        Dim DailyBalance As Double = 0
        Dim AltDailyBalance As Double = 0
        Dim SubDailyBalance As Double = 0
        Dim tmpdailybal1 As Double = 0
        Dim tmpaltdailybal1 As Double = 0
        Dim tmpsubdailybal1 As Double = 0
        Dim tmpdailyamount1 As Double = 0
        Dim ClsDailyBal As Double = 0
        Dim ClsAltDailyBal As Double = 0
        Dim ClsSubDailyBal As Double = 0
        Dim ItemWiseCostingvalue As Double = 0
        Dim MdailyBalance As Double = 0
        Dim MaltDailyBalance As Double = 0
        Dim MsubDailyBalance As Double = 0
        Dim amount1 As Double = 0
        ' 1 until the first row has been processed; that row starts the running balance from the
        ' opening instead of from the previous row.
        Dim firstrecord As Integer = 1
        Dim resetcount As Integer
        Dim tmpdailybal, tmpaltdailbal, tmpsubdailbal As Double

        Dim AmtIn As Double

        Dim rs As New ADODB.Recordset
        Dim rsunit As ADODB.Recordset
        Dim cn1 As ADODB.Recordset

        ' Each returned row is one opening-stock entry for the item, one per material centre: v1,
        ' v2 and v3 are quantities in the three units, v4 is the amount, and mastercode2 is the
        ' centre. The munit, aunit and sunit subqueries are not read in the loop below.
        rs = QueryExecutor.RunSqlQueryReturn("select v1,v2,v3,v4,mastercode2,(select v1 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") as munit,(select v4 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") as aunit,(select v8 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") as sunit from masteropnitem as m where m.mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & "", 1)
        rsunit = New ADODB.Recordset
        rsunit = QueryExecutor.RunSqlQueryReturn("select v1 as munit, v4 as  aunit , v8 as  sunit  from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & "", 1)

        ' Sums every opening row into the opening quantities and amount.
        While Not rs.EOF
            tmpdailybal1 = tmpdailybal1 + rs.Fields("v1").Value
            tmpaltdailybal1 = tmpaltdailybal1 + rs.Fields("v2").Value
            tmpsubdailybal1 = tmpsubdailybal1 + rs.Fields("v3").Value
            tmpdailyamount1 = tmpdailyamount1 + rs.Fields("v4").Value
            ' An unset String compares equal to "" in VB. So one opening row names its material
            ' centre, and a second row turns the label into "ALL" for good. Example: rows for two
            ' centres give "ALL"; a single row gives that centre's name.
            MaterialCentre = If(MaterialCentre = "", MasterData.MasterCode2Name(rs.Fields("mastercode2").Value), "ALL")
            rs.MoveNext()
        End While
        ' The movement before From is in the opening, valued the day before From, as the item ledger (InvRepModule.loadItemWise) opens.
        rs = AccountingVoucherUDT.RunParamQuery("select sum(v145) as v1,sum(v146) as v2,sum(v147) as v3 from tran2 where " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and vchcode in (select vchcode from tran1 where v40 <> 0) and trantype<>0 and mastercode1 = ? and dated < ?", New Object() {MasterData.MasterName2Code(ReportFilters(0), 6, 0), CDate(ReportFilters(1))})
        ' SUM over no rows returns NULL. So when nothing moved before From, the opening stays at
        ' the plain masteropnitem totals, including their stored amount.
        If Not IsDBNull(rs.Fields("v1").Value) Then
            tmpdailybal1 = tmpdailybal1 + rs.Fields("v1").Value : tmpaltdailybal1 = tmpaltdailybal1 + rs.Fields("v2").Value : tmpsubdailybal1 = tmpsubdailybal1 + rs.Fields("v3").Value
            ' Once earlier movement exists, the stored opening amount is dropped. It is replaced
            ' by the costing value summed over every master of type 11, taken as of the day before
            ' From. Example: From 01-04 values at 31-03.
            tmpdailyamount1 = 0
            ' rs is reused here; the opening recordset is no longer needed at this point.
            rs = QueryExecutor.RunSqlQueryReturn("select code from master1 where mastertype = 11", 1)
            While Not rs.EOF
                tmpdailyamount1 = tmpdailyamount1 + MasterData.ItemCostingValue(MasterData.MasterName2Code(ReportFilters(0), 6, 0), rs.Fields("code").Value, DateAdd(DateInterval.Day, -1, CDate(ReportFilters(1))))
                rs.MoveNext()
            End While
        End If
        ' If the item row is missing, the unit names stay unset and the column headers read like
        ' "Qty. In ()".
        If rsunit.RecordCount > 0 Then
            Mainunitname = MasterData.MasterCode2Name(rsunit.Fields("munit").Value)
            Aunitname = MasterData.MasterCode2Name(rsunit.Fields("aunit").Value)
            Sunitname = MasterData.MasterCode2Name(rsunit.Fields("sunit").Value)
        End If

        ' One result row per voucher line of the item. Names of the material centre, item, party
        ' and the three units come from master1 subqueries. Quantities come from v145, v146 and
        ' v147, and the amount from v151.
        tmpqryname = "select seriescode,dated,vchtype,vchcode,vchno,mastercode2,(select name from master1 as m where m.code=tran2.mastercode2) as mcname,"
        ' ReportFilters(3) is spliced in as a column name, so it must name a real master1 column.
        tmpqryname = tmpqryname & " (select " & ReportFilters(3) & " from master1 as m where m.code=tran2.mastercode1) as Iname,"
        tmpqryname = tmpqryname & "(select v2 from master1 as m  where m.code=tran2.mastercode1) as opnqty,"
        tmpqryname = tmpqryname & "(select v7 from master1 as m  where m.code=tran2.mastercode1) as aopnqty,"
        tmpqryname = tmpqryname & "(select v11 from master1 as m  where m.code=tran2.mastercode1) as sopnqty,"
        tmpqryname = tmpqryname & "(select v3 from master1 as m  where m.code=tran2.mastercode1) as opnamt,"
        tmpqryname = tmpqryname & " (select " & ReportFilters(3) & " from master1 as m where m.code=tran2.v80)as party,"
        tmpqryname = tmpqryname & " (select name from master1 where code=tran2.v4) as munit, (select name from master1 where code=tran2.v7) as aunit,(select name from master1 where code=tran2.v10) as sunit,"
        tmpqryname = tmpqryname & "v145 as mqty,v146 as aqty, v147 as sqty,v151 as amount"
        tmpqryname = tmpqryname & " from tran2 where " & vchview & qrybrgcondition1
        ' Both date bounds are inclusive, and the order by dated, seriescode at the end of the
        ' query sets the order in which the running balance accumulates.
        tmpqryname = tmpqryname & " and  dated>= " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & " and dated<=" & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & ""
        tmpqryname = tmpqryname & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchcode in (select vchcode from tran1 where v40 <> 0)   order by dated,seriescode"
        cn1 = New ADODB.Recordset
        cn1 = QueryExecutor.RunSqlQueryReturn(tmpqryname, 1)
        clvSrNo = 1
        ' Main loop, one list row per voucher line. Balances and valuation state carry over from
        ' row to row through variables declared above.
        While Not cn1.EOF
            ' Checked before each row; a set flag skips straight to the cleanup at L10.
            If AppGlobals.reportAbort Then GoTo L10
            ' Percent of cn1.RecordCount; for example, counter 50 of 200 rows gives 25.
            PrgressBar.Value = (clvSrNo / cn1.RecordCount) * 100
            clvSrNo = clvSrNo + 1
            StrArr(0) = ""
            StrArr(1) = ""
            StrArr(2) = ""
            StrArr(3) = ""
            StrArr(4) = ""
            StrArr(5) = ""
            StrArr(6) = ""
            StrArr(7) = ""
            StrArr(8) = ""
            StrArr(9) = ""
            StrArr(10) = ""
            StrArr(11) = ""
            StrArr(12) = ""
            StrArr(13) = ""
            StrArr(14) = ""
            StrArr(15) = ""
            StrArr(16) = ""
            StrArr(17) = ""
            StrArr(18) = ""
            StrArr(19) = ""
            StrArr(20) = ""
            StrArr(21) = ""

            ' Snapshot of the opening quantities, used as the starting stock by the valuation code
            ' below.
            tmpdailybal = tmpdailybal1
            tmpaltdailbal = tmpaltdailybal1
            tmpsubdailbal = tmpsubdailybal1

            Dim dummyqry As String
            ' The inner union gives two rows: all qualifying movement up to and including To, with
            ' no lower date bound, and the item's opening rows. The outer select adds them into
            ' one closing row. No cn1 field is used, so every iteration gives the same figures. If
            ' cn1 is empty, ClsDailyBal and the closing amount stay 0.
            dummyqry = "select sum(dailymainbal) as bal1,sum(adailymainbal) as bal2,sum(sdailymainbal) as bal3,sum(dlamt) as dt from(select sum(v145) as dailymainbal,sum(v146) as adailymainbal,sum(v147) as sdailymainbal,sum(v19) as dlamt from tran2 where  " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and vchcode in (select vchcode from tran1 where v40 <> 0) and trantype<>0 and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " "
            dummyqry = dummyqry & " and dated <= " & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & " "
            dummyqry = dummyqry & " union all "
            dummyqry = dummyqry & "select sum(v1) as dailymainbal,sum(v2) as adailymainbal,sum(v3) as sdailymainbal,sum(v4) as dlamt from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") as m"
            Dim rsdummydailybalance As ADODB.Recordset
            rsdummydailybalance = New ADODB.Recordset
            rsdummydailybalance = QueryExecutor.RunSqlQueryReturn(dummyqry, 1)
            clvSrNo = 1
            While Not rsdummydailybalance.EOF
                ' A NULL sum leaves the previous closing value in place.
                If Not IsDBNull(rsdummydailybalance.Fields("bal1").Value) Then ClsDailyBal = CDbl(Format11CurrencyWithoutSymbols(rsdummydailybalance.Fields("bal1").Value, 2))
                If Not IsDBNull(rsdummydailybalance.Fields("bal2").Value) Then ClsAltDailyBal = CDbl(Format11CurrencyWithoutSymbols(rsdummydailybalance.Fields("bal2").Value, 2))
                If Not IsDBNull(rsdummydailybalance.Fields("bal3").Value) Then ClsSubDailyBal = CDbl(Format11CurrencyWithoutSymbols(rsdummydailybalance.Fields("bal3").Value, 2))

                ItemWiseCostingvalue = 0
                ' The closing amount is the sum of ItemCostingValue as of the To date, over every
                ' master of type 11. Like the opening amount, it is not limited by branch.
                Dim rsMC As ADODB.Recordset = QueryExecutor.RunSqlQueryReturn("select code from master1 where mastertype = 11", 1)
                While Not rsMC.EOF
                    ItemWiseCostingvalue = ItemWiseCostingvalue + MasterData.ItemCostingValue(MasterData.MasterName2Code(ReportFilters(0), 6, 0), rsMC.Fields("code").Value, ReportFilters(2))
                    rsMC.MoveNext()
                End While
                rsdummydailybalance.MoveNext()
            End While
            ' First row: the balance is the opening plus this row's quantity. For the listed
            ' voucher types the row's quantity is not added. The inner test repeats the outer one,
            ' so a listed type is handled by the outer block and the inner Else handles every
            ' other type. Example: opening 10, first row mqty 5 gives 15.
            If firstrecord = 1 Then

                ' This voucher-type list must stay identical to the lists at the later balance
                ' step and at the quantity-display step, or a row would show a quantity that the
                ' balance ignores.
                If cn1.Fields("vchtype").Value = 12 Or cn1.Fields("vchtype").Value = 13 Or cn1.Fields("vchtype").Value = 26 Or cn1.Fields("vchtype").Value = 27 Or cn1.Fields("vchtype").Value = 31 Or cn1.Fields("vchtype").Value = 30 Or cn1.Fields("vchtype").Value = 42 Or cn1.Fields("vchtype").Value = 35 Then
                    DailyBalance = tmpdailybal1 + 0
                    AltDailyBalance = tmpaltdailybal1 + 0
                    SubDailyBalance = tmpsubdailybal1 + 0
                    MdailyBalance = tmpdailybal1 + 0
                    MaltDailyBalance = tmpaltdailybal1 + 0
                    MsubDailyBalance = tmpsubdailybal1 + 0
                    firstrecord = 2


                Else
                    If cn1.Fields("vchtype").Value = 12 Or cn1.Fields("vchtype").Value = 13 Or cn1.Fields("vchtype").Value = 26 Or cn1.Fields("vchtype").Value = 27 Or cn1.Fields("vchtype").Value = 31 Or cn1.Fields("vchtype").Value = 30 Or cn1.Fields("vchtype").Value = 42 Or cn1.Fields("vchtype").Value = 35 Then
                        DailyBalance = tmpdailybal1 + 0
                        AltDailyBalance = tmpaltdailybal1 + 0
                        SubDailyBalance = tmpsubdailybal1 + 0
                        MdailyBalance = tmpdailybal1 + 0
                        MaltDailyBalance = tmpaltdailybal1 + 0
                        MsubDailyBalance = tmpsubdailybal1 + 0
                        firstrecord = 2
                    Else
                        DailyBalance = tmpdailybal1 + cn1.Fields("mqty").Value
                        AltDailyBalance = tmpaltdailybal1 + cn1.Fields("aqty").Value
                        SubDailyBalance = tmpsubdailybal1 + cn1.Fields("sqty").Value
                        MdailyBalance = tmpdailybal1 + cn1.Fields("mqty").Value
                        MaltDailyBalance = tmpaltdailybal1 + cn1.Fields("aqty").Value
                        MsubDailyBalance = tmpsubdailybal1 + cn1.Fields("sqty").Value
                        firstrecord = 2
                    End If
                End If


            Else
                ' amount1 is not assigned anywhere else in this method.
                If amount1 < 0 Then amount1 = amount1 * -1
                ' Later rows add their quantity to the carried balance, except for the listed
                ' types, which keep it unchanged. Example: carried 15, row mqty -3 gives 12.
                If cn1.Fields("vchtype").Value = 12 Or cn1.Fields("vchtype").Value = 13 Or cn1.Fields("vchtype").Value = 26 Or cn1.Fields("vchtype").Value = 27 Or cn1.Fields("vchtype").Value = 31 Or cn1.Fields("vchtype").Value = 30 Or cn1.Fields("vchtype").Value = 42 Or cn1.Fields("vchtype").Value = 35 Then
                    DailyBalance = MdailyBalance + 0
                    AltDailyBalance = MaltDailyBalance + 0
                    SubDailyBalance = MsubDailyBalance + 0

                Else
                    DailyBalance = MdailyBalance + cn1.Fields("mqty").Value
                    AltDailyBalance = MaltDailyBalance + cn1.Fields("aqty").Value
                    SubDailyBalance = MsubDailyBalance + cn1.Fields("sqty").Value

                End If

                ' The carry-forward goes through md with each unit's configured decimals, so the
                ' next row adds to that rounded value. The first row's carry is not passed through
                ' md.
                MdailyBalance = CDbl(md(DailyBalance, InventorySettings.QtyDecimal))
                MaltDailyBalance = CDbl(md(AltDailyBalance, InventorySettings.AltQtyDecimal))
                MsubDailyBalance = CDbl(md(SubDailyBalance, InventorySettings.SubUnitDecimal))

            End If

            ' Valuation runs only when amounts are shown. Of the methods below, only the AmtRate,
            ' AmtFull and AmtQty values reach the list, through AmtRate in the balance-amount
            ' column.
            If ReportFilters(4) = "Y" Then
                If StockValueCode = 1 Then
                    ' Takes the latest voucher of type 2 in the range for the same material centre
                    ' and branch; its rate is v151 divided by the quantity in each unit.
                    strsqlquerystring = "select top 1 v145,v146,v147,v151 from tran2 where " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and vchcode in (select vchcode from tran1 where v40 <> 0)   and  mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchtype=2  "
                    strsqlquerystring = strsqlquerystring & " and dated >= " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & " and dated <= " & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & "  " & qrybrgcondition1
                    strsqlquerystring = strsqlquerystring & " and mastercode2=" & cn1.Fields("mastercode2").Value & " "
                    strsqlquerystring = strsqlquerystring & " order by dated desc "
                    Dim cn1stockvalue As New ADODB.Recordset
                    cn1stockvalue = QueryExecutor.RunSqlQueryReturn(strsqlquerystring, 1)
                    If cn1stockvalue.RecordCount > 0 Then
                        While Not cn1stockvalue.EOF
                            If Not IsDBNull(cn1stockvalue.Fields("v145").Value) Then
                                tmprate = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v145").Value)
                            End If
                            If Not IsDBNull(cn1stockvalue.Fields("v146").Value) Then
                                tmpqty = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v146").Value)
                            End If
                            If Not IsDBNull(cn1stockvalue.Fields("v147").Value) Then
                                tmpFull = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v147").Value)
                            End If
                            cn1stockvalue.MoveNext()
                        End While
                    End If

                ElseIf StockValueCode = 5 Then
                    ' The same master1 v31 value fills all three rate variables.
                    strsqlquerystring = "select v31 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " "
                    Dim cn1stockvalue As New ADODB.Recordset
                    cn1stockvalue = QueryExecutor.RunSqlQueryReturn(strsqlquerystring, 1)
                    If cn1stockvalue.RecordCount > 0 Then
                        While Not cn1stockvalue.EOF
                            tmprate = cn1stockvalue.Fields("v31").Value
                            tmpqty = cn1stockvalue.Fields("v31").Value
                            tmpFull = cn1stockvalue.Fields("v31").Value
                            cn1stockvalue.MoveNext()
                        End While
                    End If
                ElseIf StockValueCode = 2 Then
                    ' Same lookup as method 1, but for voucher type 9 and without the branch
                    ' clause. The quantities are negated before dividing.
                    strsqlquerystring = "select top 1 v145,v146,v147,v151 from tran2 where " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and vchcode in (select vchcode from tran1 where v40 <> 0)   and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchtype=9  "
                    strsqlquerystring = strsqlquerystring & " and dated >= " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & " and dated <= " & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & "  "
                    strsqlquerystring = strsqlquerystring & "  and mastercode2=" & cn1.Fields("mastercode2").Value & " "
                    strsqlquerystring = strsqlquerystring & " order by dated desc "
                    Dim cn1stockvalue As New ADODB.Recordset
                    cn1stockvalue = QueryExecutor.RunSqlQueryReturn(strsqlquerystring, 1)

                    If cn1stockvalue.RecordCount > 0 Then
                        While Not cn1stockvalue.EOF
                            If Not IsDBNull(cn1stockvalue.Fields("v145").Value) Then
                                tmprate = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v145").Value * -1)
                            End If
                            If Not IsDBNull(cn1stockvalue.Fields("v146").Value) Then
                                tmpqty = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v146").Value * -1)
                            End If
                            If Not IsDBNull(cn1stockvalue.Fields("v147").Value) Then
                                tmpFull = CDbl(cn1stockvalue.Fields("v151").Value) / CDbl(cn1stockvalue.Fields("v147").Value * -1)
                            End If
                            cn1stockvalue.MoveNext()
                        End While
                    End If
                ElseIf StockValueCode = 0 Then
                    If cn1.Fields("vchtype").Value = 9 Then
                        strsqlquerystring = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
                        strsqlquerystring = strsqlquerystring & " and mastercode2=" & cn1.Fields("mastercode2").Value & " "
                        strsqlquerystring = strsqlquerystring & "   union all"
                        strsqlquerystring = strsqlquerystring & " select  v145,v151,vchcode from tran2 where " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchtype=2  "
                        strsqlquerystring = strsqlquerystring & " and dated >= " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & " and dated <= " & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & "  "
                        strsqlquerystring = strsqlquerystring & " and mastercode2=" & cn1.Fields("mastercode2").Value & " "
                        strsqlquerystring = strsqlquerystring & "   ) as v and v.vchcode in (select vchcode from tran1 where v40 <> 0)   order by vchcode desc"

                        Dim cn4 As New ADODB.Recordset
                        cn4 = QueryExecutor.RunSqlQueryReturn(strsqlquerystring, 1)
                        tmpavgqty = 0
                        avgqty = tmpdailybal + CDbl(Format11CurrencyWithoutSymbols(cn1.Fields("mainv1").Value, 2))
                        If cn4.RecordCount > 0 Then
                            While Not cn4.EOF
                                If avgqty - CDbl(cn4.Fields("v1").Value) > 0 Then
                                    avgqty = avgqty - CDbl(cn4.Fields("v1").Value)
                                    tmpavgqty = tmpavgqty + CDbl(cn4.Fields("v4").Value)
                                Else
                                    tmpavgqty = tmpavgqty + ((CDbl(cn4.Fields("v4").Value) / CDbl(cn4.Fields("v1").Value)) * avgqty)
                                End If
                                cn4.MoveNext()
                            End While
                        End If
                        AmtRate = tmpavgqty
                        AmtFull = tmpavgqty
                        AmtQty = tmpavgqty

                    Else
                        AmtRate = AmtRate + AmtIn
                        AmtFull = AmtFull + AmtIn
                        AmtQty = AmtQty + AmtIn
                    End If
                ElseIf StockValueCode = 3 Then

                    ' The opening row for this item and material centre is listed first (vchtype
                    ' 0, dated 0). It is followed by tran2 lines of the current voucher only,
                    ' ordered by date, type and voucher.
                    Dim tmpsqlquerystring As String
                    tmpsqlquerystring = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated,0 as SrNo from masteropnitem where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " "
                    tmpsqlquerystring = tmpsqlquerystring & " and mastercode2=" & cn1.Fields("mastercode2").Value & " "
                    tmpsqlquerystring = tmpsqlquerystring & " union all "
                    tmpsqlquerystring = tmpsqlquerystring & "  select  v145,v151,vchcode,vchtype,dated,SrNo from tran2 where " & vchview & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and vchcode in (select vchcode from tran1 where v40 <> 0)   and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "  "
                    tmpsqlquerystring = tmpsqlquerystring & "  and dated >= " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & " "
                    tmpsqlquerystring = tmpsqlquerystring & " and mastercode2=" & cn1.Fields("mastercode2").Value & " and vchcode=" & cn1.Fields("vchcode").Value & " "
                    tmpsqlquerystring = tmpsqlquerystring & "  order by dated,vchtype,vchcode  "
                    ' avgqty (stock) and tmpavgqty (value) are declared outside the row loop, so
                    ' the running average carries from one voucher to the next.
                    Dim cn4 As New ADODB.Recordset
                    cn4 = QueryExecutor.RunSqlQueryReturn(tmpsqlquerystring, 1)

                    If cn4.RecordCount > 0 Then
                        While Not cn4.EOF
                            ' Dumispresent counts rows handled in the Else branch. The first two
                            ' cn4 rows go through that branch, so the opening row can be counted
                            ' there. After that, vchtype 0 rows are ignored, so the opening is not
                            ' added again for later vouchers.
                            If Dumispresent > 1 Then
                                If cn4.Fields("vchtype").Value <> 0 Then
                                    ' An outward line keeps the average: value is scaled by
                                    ' remaining over previous stock. Example: stock 10, value 500,
                                    ' line -4 gives remaining 6 and value 500/10*6 = 300, with
                                    ' stock becoming 6.
                                    If cn4.Fields("v1").Value < 0 Then
                                        Dim tmpval1 As Double
                                        tmpval1 = avgqty + cn4.Fields("v1").Value
                                        tmpavgqty = tmpavgqty / avgqty * tmpval1
                                        avgqty = avgqty + cn4.Fields("v1").Value
                                        AmtRate = tmpavgqty
                                        AmtFull = tmpavgqty
                                        AmtQty = tmpavgqty
                                        avgqty = avgqty + 0
                                        tmpavgqty = tmpavgqty + 0
                                        AmtRate = tmpavgqty
                                        AmtFull = tmpavgqty
                                        AmtQty = tmpavgqty
                                    Else
                                        ' An inward line adds both its quantity and its value.
                                        ' Example: stock 6, value 300, line +5 worth 260 gives
                                        ' stock 11 and value 560.
                                        avgqty = avgqty + cn4.Fields("v1").Value
                                        tmpavgqty = tmpavgqty + cn4.Fields("v4").Value
                                        AmtRate = tmpavgqty
                                        AmtFull = tmpavgqty
                                        AmtQty = tmpavgqty
                                    End If
                                End If

                            Else
                                ' Same outward and inward arithmetic as above, applied while the
                                ' opening row may still be counted.
                                If cn4.Fields("v1").Value < 0 Then
                                    Dim tmpval1 As Double
                                    tmpval1 = avgqty + cn4.Fields("v1").Value
                                    tmpavgqty = tmpavgqty / avgqty * tmpval1
                                    avgqty = avgqty + cn4.Fields("v1").Value
                                    AmtRate = tmpavgqty
                                    AmtFull = tmpavgqty
                                    AmtQty = tmpavgqty
                                    avgqty = avgqty + 0
                                    tmpavgqty = tmpavgqty + 0
                                    AmtRate = tmpavgqty
                                    AmtFull = tmpavgqty
                                    AmtQty = tmpavgqty
                                Else
                                    avgqty = avgqty + cn4.Fields("v1").Value
                                    tmpavgqty = tmpavgqty + cn4.Fields("v4").Value
                                    AmtRate = tmpavgqty
                                    AmtFull = tmpavgqty
                                    AmtQty = tmpavgqty
                                End If

                                Dumispresent = Dumispresent + 1
                            End If

                            cn4.MoveNext()
                        End While
                    End If
                End If
            End If

            ' resetcount is the next free cell after the four fixed ones. Every branch below
            ' writes a cell, even a blank one, so the index stays lined up with the columns added
            ' after the loop. Example: amounts off, alternate on, sub off fills 4 in, 5 out, 6
            ' balance, 7 to 9 alternate in, out and balance.
            resetcount = 4
            ' The date cell follows the company calendar setting; otherwise it is shown as
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = EngCalType Then
                StrArr(0) = ConvertstringtoDate(cn1.Fields("dated").Value)
            Else
                StrArr(0) = Trim(Format(cn1.Fields("dated").Value, "dd-MM-yyyy"))
            End If
            StrArr(1) = MasterData.Vchtype2ShortName(cn1.Fields("vchtype").Value)
            StrArr(2) = Trim(cn1.Fields("vchno").Value)
            ' For these voucher types the particulars show the material centre name; all others
            ' show the party from v80. A NULL name leaves the cell blank.
            If (cn1.Fields("vchtype").Value = 8 Or cn1.Fields("vchtype").Value = 30 Or cn1.Fields("vchtype").Value = 5 Or cn1.Fields("vchtype").Value = 31 Or cn1.Fields("vchtype").Value = 6) Then
                If IsDBNull(cn1.Fields("mcname").Value) Then
                    StrArr(3) = ""
                Else
                    StrArr(3) = cn1.Fields("mcname").Value
                End If
            Else
                If IsDBNull(cn1.Fields("party").Value) Then
                    StrArr(3) = ""
                Else
                    StrArr(3) = cn1.Fields("party").Value
                End If
            End If
            Dim Tmpmqty As Double = 0
            Dim Tmpaqty As Double = 0
            Dim Tmpsqty As Double = 0
            ' Listed voucher types show zero quantity in every unit, matching the rows whose
            ' quantity the balance step skips.
            If cn1.Fields("vchtype").Value = 12 Or cn1.Fields("vchtype").Value = 13 Or cn1.Fields("vchtype").Value = 26 Or cn1.Fields("vchtype").Value = 27 Or cn1.Fields("vchtype").Value = 31 Or cn1.Fields("vchtype").Value = 30 Or cn1.Fields("vchtype").Value = 42 Or cn1.Fields("vchtype").Value = 35 Then
                Tmpmqty = 0
                Tmpaqty = 0
                Tmpsqty = 0
            Else
                Tmpmqty = md(cn1.Fields("mqty").Value, InventorySettings.QtyDecimal)
                Tmpaqty = md(cn1.Fields("aqty").Value, InventorySettings.AltQtyDecimal)
                Tmpsqty = md(cn1.Fields("sqty").Value, InventorySettings.SubUnitDecimal)
            End If
            ' A positive quantity fills the In cell (and its amount), and a negative one fills the
            ' Out cell with the sign removed. Zero leaves both blank. Example: mqty -3 gives a
            ' blank In and Out "3". The footer total at the same index starts from 0 when blank
            ' and adds the shown value.
            If Tmpmqty > 0 Then
                StrArr(resetcount) = md(Tmpmqty, InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + Tmpmqty, 2)
                resetcount = resetcount + 1

                If ReportFilters(4) = "Y" Then
                    ' The amount is shown as stored, with its own sign, under whichever side the
                    ' quantity fell on.
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(cn1.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + CDbl(cn1.Fields("amount").Value), 2)
                    resetcount = resetcount + 1
                End If

            Else
                StrArr(resetcount) = ""
                resetcount = resetcount + 1

                If ReportFilters(4) = "Y" Then
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If

            End If

            If Tmpmqty < 0 Then
                StrArr(resetcount) = md(Tmpmqty * -1, InventorySettings.QtyDecimal)

                If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + Tmpmqty * -1, 2)
                resetcount = resetcount + 1
                If ReportFilters(4) = "Y" Then
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(cn1.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + CDbl(cn1.Fields("amount").Value), 2)
                    resetcount = resetcount + 1
                End If
            Else
                StrArr(resetcount) = ""
                resetcount = resetcount + 1
                If ReportFilters(4) = "Y" Then
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If

            End If
            ' The balance is shown without a sign, so stock of -2 appears as "2". Balances are not
            ' added to the footer totals.
            If DailyBalance > 0 Then
                StrArr(resetcount) = Format11CurrencyWithoutSymbols(DailyBalance, 2)
                resetcount = resetcount + 1
            Else
                StrArr(resetcount) = Format11CurrencyWithoutSymbols(DailyBalance * -1, 2)
                resetcount = resetcount + 1
            End If
            ' AmtRate is added into the footer total on every row, whether or not it changed on
            ' that row.
            If ReportFilters(4) = "Y" Then
                If AmtRate > 0 Then
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(AmtRate, 2)

                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + AmtRate, 2)
                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(AmtRate * -1, 2)
                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + AmtRate * -1, 2)

                    resetcount = resetcount + 1

                End If
            End If

            ' The alternate-unit block writes three cells (in, out, balance) using the same sign
            ' rules as the main unit.
            If ReportFilters(6) = "Y" Then

                If Tmpaqty > 0 Then
                    StrArr(resetcount) = md(Tmpaqty, InventorySettings.AltQtyDecimal)

                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + Tmpaqty, 2)

                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If
                If Tmpaqty < 0 Then
                    StrArr(resetcount) = md(Tmpaqty * -1, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + (Tmpaqty * -1), 2)
                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If
                If AltDailyBalance > 0 Then
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(AltDailyBalance, 2)
                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(AltDailyBalance * -1, 2)
                    resetcount = resetcount + 1
                End If
            End If
            ' The sub-unit block writes three cells in the same way, after the alternate block.
            If ReportFilters(7) = "Y" Then

                If Tmpsqty > 0 Then
                    StrArr(resetcount) = md(Tmpsqty, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + Tmpsqty, 2)

                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If
                If Tmpsqty < 0 Then
                    StrArr(resetcount) = md(Tmpsqty * -1, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(resetcount))) = 0 Then Throw_Total_Footer(resetcount) = 0
                    Throw_Total_Footer(resetcount) = Format11CurrencyWithoutSymbols(Throw_Total_Footer(resetcount) + (Tmpsqty * -1), 2)

                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = ""
                    resetcount = resetcount + 1
                End If
                If SubDailyBalance > 0 Then
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(SubDailyBalance, 2)
                    resetcount = resetcount + 1
                Else
                    StrArr(resetcount) = Format11CurrencyWithoutSymbols(SubDailyBalance * -1, 2)
                    resetcount = resetcount + 1
                End If
            End If

            AddToListView(MastList, StrArr, cn1.Fields("Vchcode").Value, 1, 1, 1, cn1.Fields("seriescode").Value)
            LvItm = New ListViewItem(StrArr)
            ' Tag holds voucher code, voucher type and series code, each followed by ";". Example:
            ' "1042;9;3;".
            LvItm.Tag = cn1.Fields("VchCode").Value & ";" & cn1.Fields("VchType").Value & ";" & cn1.Fields("seriescode").Value & ";"
            MastList.Items.Add(LvItm)
            ' Serial sub-rows match on item, voucher type and voucher code. Each one shows serial,
            ' MRP and sale price in the particulars cell in chocolate colour, with no Tag. The
            ' running balance and totals are not touched.
            If ReportFilters(5) = "Y" Then
                Dim rssrno As ADODB.Recordset
                rssrno = New ADODB.Recordset
                rssrno = QueryExecutor.RunSqlQueryReturn("select serialno,vchtype,mrp,saleprice1 from itemserialnumer where itemcode=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and vchtype=" & cn1.Fields("vchtype").Value & " and vchcode=" & cn1.Fields("vchcode").Value & " and dated> " & ConvertDatetoString(CDate(ReportFilters(1)), 0, False) & " and dated<=" & ConvertDatetoString(CDate(ReportFilters(2)), 0, False) & " and PostApprovalStatus <> 0", 1)
                clvSrNo = 1
                While Not rssrno.EOF
                    If rssrno.Fields("vchtype").Value <> 0 Then
                        StrArr(0) = ""
                        StrArr(1) = ""
                        StrArr(2) = ""
                        StrArr(3) = rssrno.Fields("serialno").Value & " " & Space(5) & " " & rssrno.Fields("mrp").Value & " " & Space(5) & " " & rssrno.Fields("saleprice1").Value
                        StrArr(4) = ""
                        StrArr(5) = ""
                        StrArr(6) = ""
                        StrArr(7) = ""
                        StrArr(8) = ""
                        StrArr(9) = ""
                        StrArr(10) = ""
                        StrArr(11) = ""
                        StrArr(12) = ""
                        StrArr(13) = ""
                        StrArr(14) = ""
                        StrArr(15) = ""
                        StrArr(16) = ""
                        StrArr(17) = ""
                        StrArr(18) = ""
                        StrArr(19) = ""
                        StrArr(20) = ""
                        StrArr(21) = ""
                        LvItm = New ListViewItem(StrArr)
                        LvItm.ForeColor = Color.Chocolate
                        MastList.Items.Add(LvItm)
                    End If
                    rssrno.MoveNext()
                End While

            End If
            cn1.MoveNext()
        End While
        ' Columns are added in exactly the order the loop filled cells. Any new cell must be added
        ' in both places, at the same position.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. In (" & Mainunitname & ")", 100, HorizontalAlignment.Right)

        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
        End If


        MastList.Columns.Add("Qty. Out (" & Mainunitname & ")", 100, HorizontalAlignment.Right)
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)

        End If

        MastList.Columns.Add("Daily Balance (" & Mainunitname & ")", 150, HorizontalAlignment.Right)
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Amt. DailyBal", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Qty. In (" & Aunitname & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out (" & Aunitname & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Daily Balance (" & Aunitname & ")", 150, HorizontalAlignment.Right)

        End If

        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Qty. In (" & Sunitname & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out (" & Sunitname & ")", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Daily Balance (" & Sunitname & ")", 150, HorizontalAlignment.Right)

        End If


        ListviewColumnSet(MastList)
        Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
        If AppGlobals.Comp_CompanyDateType = EngCalType Then
            Lbl_Header3.Text = "From : " & ConvertstringtoDate(CDate(ReportFilters(1))) & " To : " & ConvertstringtoDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Lbl_Header4.Text = "Material Centre : " & MaterialCentre
        ' The header shows the opening that includes pre-From movement and its amount. The footer
        ' shows the closing quantities and the costing value at To. The unit names listed follow
        ' filters 6 and 7.
        If ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpdailybal1, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(tmpaltdailybal1, 2) & "(" & Aunitname & ")" & " ," & Format11CurrencyWithoutSymbols(tmpsubdailybal1, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsDailyBal, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(ClsAltDailyBal, 2) & "(" & Aunitname & ")" & " ," & Format11CurrencyWithoutSymbols(ClsSubDailyBal, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""
        ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpdailybal1, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(tmpaltdailybal1, 2) & "(" & Aunitname & ") " & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsDailyBal, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(ClsAltDailyBal, 2) & "(" & Aunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""

        ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpdailybal1, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(tmpsubdailybal1, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsDailyBal, 2) & "(" & Mainunitname & ") " & "," & Format11CurrencyWithoutSymbols(ClsSubDailyBal, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""
        ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "N" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpdailybal1, 2) & "(" & Mainunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsDailyBal, 2) & "(" & Mainunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""

        ElseIf ReportFilters(7) = "Y" And ReportFilters(6) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpaltdailybal1, 2) & "(" & Aunitname & ")" & " ," & Format11CurrencyWithoutSymbols(tmpsubdailybal1, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsAltDailyBal, 2) & "(" & Aunitname & ") " & "," & Format11CurrencyWithoutSymbols(ClsSubDailyBal, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""
        ElseIf ReportFilters(7) = "N" And ReportFilters(6) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpaltdailybal1, 2) & "(" & Aunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsAltDailyBal, 2) & "(" & Aunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""

        ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
            Lbl_Header5.Text = "Opening Balance : " & Format11CurrencyWithoutSymbols(tmpsubdailybal1, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(tmpdailyamount1, 2) & ""
            Lbl_Footer2.Text = "Closing Balance : " & Format11CurrencyWithoutSymbols(ClsSubDailyBal, 2) & "(" & Sunitname & ")" & " , Amount : " & Format11CurrencyWithoutSymbols(ItemWiseCostingvalue, 2) & ""

        End If
        MastList.EndUpdate()
        ' Throw_Total_Footer is replaced by what GrandTotal returns, after the per-column totals
        ' have been built up in the loop.
        Throw_Total_Footer = GrandTotal(MastList, Throw_Total_Footer)

' Every path reaches this cleanup: the refresh skip, an abort during the loop, and a normal
' finish. It leaves reportAbort True and hides the progress bar.
L10:    AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
