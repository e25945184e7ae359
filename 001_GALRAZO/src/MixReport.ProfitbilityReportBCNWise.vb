' Builds a per-line gross-profit report for sales vouchers and fills the given ListView, with a
' batch or BCN code on each line. Each sale row comes from one main query on ItemParameterDetails.
' For each row, two further lookups run: the latest earlier inward record for the same BCN and
' item supplies the purchase rate, and the matching tran2 line supplies list price, discount, sale
' amount and net line value. Column totals go into Throw_Total_Footer at the same index as the
' column. AppGlobals.reportAbort is polled after Application.DoEvents on every row, so a second
' call through the refresh path can stop a running load.
Imports System.Data.SqlClient

Imports ADODB
Imports System.Data.SQLite

Imports System.Management


Partial Public Class MixReport

    Sub ProfitbilityReportBCNWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Long

        Dim DiscAmt, ListPrice, SaleAmount, LineNetAmt, TotalNetSale, TotalGP, RunningNetSale, TotalQtyValue, TotalGP2 As Double
        Dim lvItem As ListViewItem
        Dim pb, SubQuery As String
        Dim NetSaleValue As Double
        Dim GROUPlist, ItemList As String
        Dim PurRate, GPAmount, NetSale, TotalSaleAmt As Double

        ' When the refresh box is checked and a load has already started, this call acts as a stop
        ' request. It sets the abort flag, which the row loop of the running call sees after its
        ' next DoEvents, and builds nothing.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Setting this before the build means the next call with the refresh box checked takes
            ' the stop branch above.
            ReportReload = True


            LableHading.Text = "Profitbility Report BCN Wise"

            MastList.Items.Clear()
            MastList.Columns.Clear() : MastList.Refresh()
            ' Runs before any column is added or any total is accumulated, so the footer array is
            ' reset before rows add to it.
            ResetHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Group", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("BCN/Batch", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Disc", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Net SP Per(Cost)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Net Sales Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("GP Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("GP%", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Bill Amount", 100, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' ReportFilters uses fixed slots. Slot 0 holds the account mode, slot 1 the account
            ' group and slot 2 the account name. Slot 3 holds the item mode, slot 4 the item group
            ' and slot 5 the item name. Slots 6 and 7 hold the from and to dates. A mode matching
            ' none of these four values leaves the header text as it was.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name : All Accounts"
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name : Selected Accounts"
            End If

            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "Item Name : All Item"
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header4.Text = "Item Name : Selected Item"
            End If


            ' Only the header text depends on the company date type. The SQL below always passes
            ' the dates through SQL1.
            If AppGlobals.Comp_CompanyDateType = DateFormatMDY Then
                Lbl_Header3.Text = "Date From : " & FormatDateMDY(ReportFilters(6)) & " To : " & FormatDateMDY(ReportFilters(7))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            ' The array has slots 0 to 22, but only 0 to 20 are filled, one for each of the 21
            ' columns added above.
            Dim ST1(22) As String
            Dim tmpiteminnarr As Object
            ' Holds the vchcode of the previous row so that the bill amount is shown and totalled
            ' once per voucher. It starts as a fixed string for the first comparison.
            tmpiteminnarr = "998888998888995555"
            Dim SaleQty As Object

            ' Each branch yields an "in (...)" fragment that the main query appends after V1. The
            ' second argument of MasterName2Code is 2 here and 6 for items, matching the
            ' mastertype used by the ALL branches. In the GROUP branch, -1 is appended right after
            ' the helper's text, so an empty result still gives "in (-1)".
            If ReportFilters(0) = "ONE" Then
                GROUPlist = " in (select code from master1  where code = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                GROUPlist = " in (select code from master1  where parentgrp  in (" & FindAllUnderThisUnderlyingGroup(ReportFilters(1), False) & "-1) ) "
            ElseIf ReportFilters(0) = "ALL" Then
                GROUPlist = " in (select code from master1  where mastertype = 2) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                GROUPlist = " in (select code from master1  where code in (" & AppGlobals.TempSelectedAccount & ") ) "
            End If

            ' Same pattern as the account filter, but for item codes. The fragment is appended
            ' after ItemCode in the main query.
            If ReportFilters(3) = "ONE" Then
                ItemList = " in (select code from master1  where code = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & " ) "
            ElseIf ReportFilters(3) = "GROUP" Then
                ItemList = " in (select code from master1  where parentgrp  in (" & FindAllUnderThisUnderlyingItemGroup(ReportFilters(4)) & "-1) ) "
            ElseIf ReportFilters(3) = "ALL" Then
                ItemList = " in (select code from master1  where mastertype = 6) "
            ElseIf ReportFilters(3) = "SELECTED" Then
                ItemList = " in (select code from master1  where code in (" & AppGlobals.TempSelectedItem & ") ) "
            End If



            pb = ""

            ' Selects vchtype 9 rows whose item passes ItemList and whose tran1 voucher has a V1
            ' party passing GROUPlist, within the date range. The date range is checked on both
            ' the voucher and the row. Correlated subqueries add the item group name, item name,
            ' party name (Top 1 V1), voucher number, series code and the voucher amount as
            ' BillAmt.
            pb = "select (select name from master1  where code in(select parentgrp From master1 where code = Itemcode)) as VVVGrp, * ,(select name From master1 where code = Itemcode) as VItem ,(select name from master1 where code in (select Top 1 V1 From tran1 where tran1.vchcode = ItemParameterDetails.vchcode)) as Vparty,(select Vchno From tran1 where tran1.vchcode = ItemParameterDetails.vchcode) as VVVchno,(select SeriesCode From tran1 where tran1.vchcode = ItemParameterDetails.vchcode) as svgcode,(select amount From tran1 where tran1.vchcode = ItemParameterDetails.vchcode) as BillAmt from ItemParameterDetails where vchtype  = 9  and ItemCode " & ItemList & " and vchcode in (select vchcode from tran1 where  V1 " & GROUPlist & " and vchtype = 9 and  " & "  VchDate >= " & SQL1(CDate(ReportFilters(6)), 0, False) & "  and VchDate <= " & SQL1(CDate(ReportFilters(7)), 0, False) & ") and  VchDate >= " & SQL1(CDate(ReportFilters(6)), 0, False) & "  and VchDate <= " & SQL1(CDate(ReportFilters(7)), 0, False) & " "

            ' Sorting by vchcode within each date keeps all rows of one voucher next to each
            ' other. The once-per-voucher bill amount logic further down depends on this.
            pb = pb & "  order by VchDate,vchcode,itemsrno,srno"

            Dim RSPL, RSPL1, RSP2, RSP3, RSP4 As New ADODB.Recordset
            RSPL = QueryExecutor.RunSqlQueryReturn(pb, 1)
            ReportRowNo = 1
            Do While Not RSPL.EOF
                Application.DoEvents()
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Row numbering starts at 1, so progress is row / RecordCount * 100. For example,
                ' row 50 of 200 shows 25, and the last row reaches 100. An empty result is EOF at
                ' once, so this line never runs with a zero count.
                PrgressBar.Value = CInt(ReportRowNo / RSPL.RecordCount * 100)
                ReportRowNo = ReportRowNo + 1
                PurRate = 0
                GPAmount = 0
                Dim LineValue As Object = 0
                ' Finds the most recent record (vchdate desc) for the same BCN and item with a
                ' positive main quantity, of vchtype 0, 2, 6 or 8, dated no later than the report
                ' end date. Single quotes in the BCN are doubled so the value can sit inside the
                ' SQL literal.
                SubQuery = "select Top 1 * from ItemParameterDetails where BCN = '" & Replace(RSPL.Fields("BCN").Value & "", "'", "''") & "' and Itemcode = " & RSPL.Fields("itemcode").Value & "  and mainqty > 0 and vchtype  in (0,2,6,8) "
                SubQuery = SubQuery & "  and VchDate <= " & SQL1(CDate(ReportFilters(7)), 0, False)
                SubQuery = SubQuery & "  order by vchdate desc"
                RSP4 = QueryExecutor.RunSqlQueryReturn(SubQuery, 1)
                ' The purchase rate is the record's V5 divided by its quantity. For example, 1500
                ' / 10 gives 150.00. With no match, PurRate stays 0, and the whole net sale then
                ' counts as gross profit.
                If RSP4.RecordCount <> 0 Then PurRate = FormatNumber(RSP4.Fields("V5").Value / RSP4.Fields("MainQTY").Value, 2)
                DiscAmt = 0
                ListPrice = 0
                SaleAmount = 0
                SubQuery = ""
                ' Matches the tran2 line by voucher, the item's serial number and item code, with
                ' trantype 1. V2 is the list price, V22 the discount, V11 the sale amount and V61
                ' the line value used as net sale. All of these stay 0 if no line is found.
                SubQuery = "select Top 1 * from tran2 where vchcode = " & RSPL.Fields("Vchcode").Value & " and srno =" & RSPL.Fields("itemsrno").Value & " and mastercode1 = " & RSPL.Fields("itemcode").Value & " and trantype=1 "
                RSP4 = QueryExecutor.RunSqlQueryReturn(SubQuery, 1)
                If RSP4.RecordCount <> 0 Then
                    ListPrice = FormatNumber(RSP4.Fields("V2").Value, 2)
                    DiscAmt = FormatNumber(RSP4.Fields("V22").Value, 2)
                    SaleAmount = FormatNumber(RSP4.Fields("V11").Value, 2)
                    LineValue = FormatNumber(RSP4.Fields("V61").Value, 2)
                End If
                ST1(0) = ""
                ST1(1) = ""
                ST1(2) = ""
                ST1(3) = ""
                ST1(4) = ""
                ST1(5) = ""
                SaleQty = 0
                If AppGlobals.Comp_CompanyDateType = DateFormatMDY Then
                    ST1(0) = FormatDateMDY(RSPL.Fields("VchDate").Value)
                Else
                    ST1(0) = RSPL.Fields("VchDate").Value
                End If
                ST1(1) = LTrim(RSPL.Fields("VVVchno").Value)
                ST1(2) = RSPL.Fields("Vparty").Value
                ST1(3) = RSPL.Fields("VItem").Value
                ST1(4) = RSPL.Fields("VVVGrp").Value
                ST1(5) = RSPL.Fields("BCN").Value
                ST1(6) = MasterData.MasterParameterCode2Name(RSPL.Fields("Para1").Value)
                ST1(7) = MasterData.MasterParameterCode2Name(RSPL.Fields("Para2").Value)
                ST1(8) = MasterData.MasterParameterCode2Name(RSPL.Fields("Para3").Value)
                ST1(9) = MasterData.MasterParameterCode2Name(RSPL.Fields("Para4").Value)
                ST1(10) = FormatNumber(ListPrice, 2)
                ST1(11) = FormatNumber(DiscAmt, 2)
                ST1(12) = FormatNumber(SaleAmount, 2)
                ' Every footer cell follows the same pattern: a blank cell becomes 0, then the row
                ' value is added and the sum is rounded to two places.
                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                Throw_Total_Footer(12) = RoundAmt(CDbl(Throw_Total_Footer(12)) + SaleAmount, 2)
                TotalSaleAmt = TotalSaleAmt + CDbl(FormatNumber(SaleAmount, 2))
                SaleQty = 0
                ' Both branches negate MainQTY, so a sale stored as -3 gives SaleQty 3.00, and a
                ' row stored as +2 gives -2.00.
                If RSPL.Fields("MainQTY").Value < 0 Then
                    ST1(13) = FormatNumber(RSPL.Fields("MainQTY").Value * -1, 2)
                    SaleQty = FormatNumber(RSPL.Fields("MainQTY").Value * -1, 2)
                Else
                    ST1(13) = FormatNumber(RSPL.Fields("MainQTY").Value * -1, 2)
                    SaleQty = FormatNumber(RSPL.Fields("MainQTY").Value * -1, 2)
                End If
                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                Throw_Total_Footer(13) = RoundAmt(CDbl(Throw_Total_Footer(13)) + CDbl(SaleQty), 2)
                ' V61 is taken as an absolute value. The sign for display comes from SaleQty
                ' instead. For example, 900 over a quantity of 3 gives a per-unit figure of
                ' 300.00.
                NetSaleValue = FormatNumber(LineValue, 2)
                If NetSaleValue < 0 Then NetSaleValue *= -1
                ST1(14) = FormatNumber(NetSaleValue / SaleQty, 2)
                NetSale = 0
                NetSale = NetSaleValue
                Dim GPValue As Double = 0
                ' A positive SaleQty adds the net sale as it is. Otherwise the net sale is
                ' negated. For example, SaleQty -2 with a line value of 400 shows -400.00 and
                ' lowers both totals by 400.
                If SaleQty > 0 Then
                    ST1(15) = FormatNumber(NetSale, 2)
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                    Throw_Total_Footer(15) = RoundAmt(CDbl(Throw_Total_Footer(15)) + NetSale, 2)
                    TotalNetSale = TotalNetSale + NetSale
                    RunningNetSale = RunningNetSale + NetSale
                    LineNetAmt = RunningNetSale + NetSale
                Else
                    ST1(15) = FormatNumber(NetSale * -1, 2)
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                    Throw_Total_Footer(15) = RoundAmt(CDbl(Throw_Total_Footer(15)) + NetSale * -1, 2)
                    TotalNetSale = TotalNetSale + NetSale * -1
                    RunningNetSale = RunningNetSale + NetSale * -1
                    LineNetAmt = RunningNetSale + NetSale * -1
                End If
                ' The purchase amount is SaleQty * PurRate in both cases. For example, 3 * 150
                ' gives 450.00, and -2 * 150 gives -300.00. For negative rows, PurRate itself is
                ' flipped to -150 so the rate column and the GP step below carry the sign.
                If SaleQty > 0 Then
                    ST1(16) = FormatNumber(SaleQty * PurRate, 2)
                    ST1(17) = FormatNumber(PurRate, 2)
                Else
                    ST1(16) = FormatNumber(SaleQty * PurRate, 2)
                    ST1(17) = FormatNumber(PurRate * -1, 2)
                    PurRate *= -1
                End If
                If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                Throw_Total_Footer(16) = RoundAmt(CDbl(Throw_Total_Footer(16)) + CDbl(ST1(16)), 2)
                ' Gross profit is the rounded net sale minus the rounded purchase amount. For
                ' example, 900 - 450 gives 450.00. In the negative branch, -400 - (2 * -150) gives
                ' -100.00, so returned lines reduce total profit.
                If SaleQty > 0 Then
                    ST1(18) = FormatNumber(CDbl(FormatNumber(NetSale, 2)) - CDbl(FormatNumber(SaleQty * PurRate, 2)), 2)
                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                    Throw_Total_Footer(18) = RoundAmt(CDbl(Throw_Total_Footer(18)) + CDbl(ST1(18)), 2)
                    TotalGP = TotalGP + CDbl(FormatNumber(CDbl(FormatNumber(NetSale, 2)) - CDbl(FormatNumber(SaleQty * PurRate, 2)), 2))
                    TotalGP2 = TotalGP2 + CDbl(FormatNumber(CDbl(FormatNumber(NetSale, 2)) - CDbl(FormatNumber(SaleQty * PurRate, 2)), 2))
                    GPAmount = CDbl(FormatNumber(NetSale, 2)) - CDbl(FormatNumber(SaleQty * PurRate, 2))
                    GPValue = CDbl(FormatNumber(CDbl(FormatNumber(NetSale, 2)) - CDbl(FormatNumber(SaleQty * PurRate, 2)), 2))
                Else
                    ST1(18) = FormatNumber(CDbl(FormatNumber(NetSale * -1, 2)) - CDbl(FormatNumber(SaleQty * -1 * PurRate, 2)), 2)
                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                    Throw_Total_Footer(18) = RoundAmt(CDbl(Throw_Total_Footer(18)) + CDbl(ST1(18)), 2)
                    TotalGP = TotalGP + CDbl(FormatNumber(CDbl(FormatNumber(NetSale * -1, 2)) - CDbl(FormatNumber(SaleQty * -1 * PurRate, 2)), 2))
                    TotalGP2 = TotalGP2 + CDbl(FormatNumber(CDbl(FormatNumber(NetSale * -1, 2)) - CDbl(FormatNumber(SaleQty * -1 * PurRate, 2)), 2))
                    GPAmount = CDbl(FormatNumber(NetSale * -1, 2)) - CDbl(FormatNumber(SaleQty * -1 * PurRate, 2))
                    GPValue = CDbl(FormatNumber(CDbl(FormatNumber(NetSale * -1, 2)) - CDbl(FormatNumber(SaleQty * -1 * PurRate, 2)), 2))
                End If
                ' The GP% divides by the tran2 sale amount (V11), not by the net sale. For
                ' example, 450 / 1000 * 100 gives 45.00. A zero sale amount leaves the cell blank,
                ' so there is no division by zero.
                If Not SaleAmount = 0 Then
                    If CDbl(ST1(18)) > 0 Then
                        ST1(19) = FormatNumber(GPValue / SaleAmount * 100, 2)
                    Else
                        ST1(19) = FormatNumber(GPValue / SaleAmount * 100, 2)
                    End If
                Else
                    ST1(19) = " "
                End If
                If SaleQty > 0 Then
                    TotalQtyValue += CDbl(SaleQty * SaleAmount)
                Else
                    TotalQtyValue += CDbl(SaleQty * SaleAmount)
                End If
                ' Only the first row of each voucher shows and totals BillAmt. Later rows of the
                ' same voucher get a blank, so a bill split over several items is counted once.
                If tmpiteminnarr <> RSPL.Fields("vchcode").Value Then
                    ST1(20) = FormatNumber(RSPL.Fields("BillAmt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                    Throw_Total_Footer(20) = RoundAmt(CDbl(Throw_Total_Footer(20)) + CDbl(RSPL.Fields("BillAmt").Value), 2)
                Else
                    ST1(20) = " "
                End If
                tmpiteminnarr = RSPL.Fields("vchcode").Value
                lvItem = New ListViewItem(ST1)
                ' The tag has the form "vchcode;9;seriescode;", recording the voucher, its type
                ' and its series for that row.
                lvItem.Tag = RSPL.Fields("Vchcode").Value & ";9;" & RSPL.Fields("svgcode").Value & ";"
                MastList.Items.Add(lvItem)
                RSPL.MoveNext()
                LineNetAmt = 0
                SaleQty = 0
                ' The overall GP% is recomputed after each row from the running totals. For
                ' example, a total GP of 450 on total sales of 1000 gives 45.00. The result is
                ' written to both the footer label and footer slot 19.
                Lbl_Footer1.Text = "Net GP % On Sale Amount  " & FormatNumber(TotalGP / TotalSaleAmt * 100, 2)
                Throw_Total_Footer(19) = FormatNumber(TotalGP / TotalSaleAmt * 100, 2)
            Loop
        End If

        ' Runs after a finished load, an aborted load or a stop request. Setting both flags and
        ' hiding the bar leaves the form in the same end state in every case.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
