' Builds a per-item stock activity report into a ListView. One SQL query totals each item's
' opening stock and its voucher quantities and amounts, split into "before the from date" and
' "within the date range", and the loop turns those totals into opening, in, out, balance, cost
' and profit figures. ReportFilters supplies the from date at index 0 and the to date at index 1,
' and a "Y" at index 2 adds the Price and Stock Value columns, so the column layout and the row
' cells change together. Column totals build up in the caller's footer array, by the same cell
' index as each row. The shared AppGlobals abort flag is checked on each row, and both global
' flags are set to True at the end of every call.
Option Explicit On
Imports ADODB
Imports System
Imports System.Data.SqlClient
Partial Public Class MixReport

    ''' <summary>
    ''' Throw_Total_Footer is read and written by cell index up to 16, so it must hold at least as
    ''' many entries as a row has cells (15, or 17 with the price columns).
    ''' </summary>
    Sub loadStockActivity_123565(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' When the refresh box is ticked and a report is already loaded, the call only stops the
        ' run and hides the bar; any other call rebuilds the whole list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpenterCnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' Set before building, so that while the refresh box is ticked, the next call takes
            ' the stop branch instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Stock Activity"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Receives the footer array before any row is added; the loop below adds each row's
            ' figures into that same array.
            SetReportHeadingNFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The column order here must match the order of cells written into ProdLine below: 0
            ' is the name, 1 to 11 are fixed, 12 and 13 are optional, and the last three are sale
            ' value, cost value and profit.
            MastList.Columns.Add("Item Name", 100, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Opn. Qty.", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Opn. Price", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Opn. Amt", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. In", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Pur. Value", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Return", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Return Amt.", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Qty. Out", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 90, System.Windows.Forms.HorizontalAlignment.Right)
            ' With "Y" there are 17 columns; otherwise there are 15, and the last three columns
            ' move down by two places.
            If ReportFilters(2) = "Y" Then
                MastList.Columns.Add("Price", 90, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Stock Value", 90, System.Windows.Forms.HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sale Value", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Cost Value", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Profit Amt", 90, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Runs after every column has been added, so it acts on the full set.
            Call hideSupergridColumns("StockActivity", MastList)

            ' Row buffer reused for each item; only indices 0 to 19 are blanked per row, which
            ' covers the at most 17 cells written.
            Dim ProdLine(30) As String
            Dim ListItm As Windows.Forms.ListViewItem
            ' v is the running cell index into both ProdLine and Throw_Total_Footer, so each cell
            ' and its footer total share an index.
            Dim v As Double = 0
            Dim OpQty As Double = 0
            Dim OpPOQty As Double = 0
            Dim OpPROQty As Double = 0
            Dim OpSOQty As Double = 0
            Dim OpSROQty As Double = 0
            Dim INPQty As Double = 0
            Dim INPRQty As Double = 0
            Dim OUTQty As Double = 0
            Dim INQty As Double = 0
            Dim OpAMT As Double = 0
            Dim OpAMT1 As Double = 0
            Dim OpPOAMT As Double = 0
            Dim OpPROAMT As Double = 0
            Dim OpSOAMT As Double = 0
            Dim OpSROAMT As Double = 0
            Dim INAmt As Double = 0
            Dim INPRAmt As Double = 0
            Dim OUTAmt As Double = 0
            Dim INPAmt As Double = 0
            Dim OpQty1 As Double = 0
            Dim OpValue1 As Double = 0
            Dim INQty1 As Double = 0
            Dim OUTQty1 As Double = 0
            Dim INAmt1 As Double = 0
            Dim OUTSAmt1 As Double = 0
            Dim OUTAmt1 As Double = 0
            Dim OUTSRAmt1 As Double = 0
            Dim OpSOQty1 As Double = 0
            Dim OpSROQty1 As Double = 0
            Dim OpTotQty As Double = 0
            Dim ProcQty As Double = 0
            Dim SaleAmt1 As Double = 0
            Dim SaleQty1 As Double = 0
            Dim OpSaleCost As Double = 0
            Dim SaleRAmt1 As Double = 0

            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The header shows the two filter dates, in the company's month-name format when that
            ' format is set, and as dd-MM-yyyy otherwise.
            If AppGlobals.Comp_CompanyDateType = MonthNameType Then
                Lbl_Header2.Text = "Date From : " & FormatCompanyDate(CDate(ReportFilters(0))) & " To : " & FormatCompanyDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If


            Dim UrRec As ADODB.Recordset
            Dim WstrQur As String
            ' Returns one row per master1 record with mastertype 6, ordered by name; each figure
            ' is a correlated subquery on master1.code. Opening quantity and amount come from
            ' masteropnitem with no date filter, while tran2 sums are split per voucher type into
            ' rows dated before the from date and rows dated from the from date to the to date
            ' inclusive.
            WstrQur = " select name as itemname,code,"
            WstrQur = WstrQur & "(select sum(v1) from masteropnitem where mastercode1=master1.code ) as Oqty, "
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=2 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as POQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=2 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as PQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=10 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as PROQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=10 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as PRQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=9 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as SOQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=9 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as SQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=3 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as SROQty,"
            WstrQur = WstrQur & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=3 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as SRQty,"

            ' Amounts for voucher types 2 and 10 come from tran2.v151, but those for types 9 and 3
            ' come from GSTSummary.taxamt matched on itemcode, so the sale values follow that
            ' table and not tran2.
            WstrQur = WstrQur & "(select sum(v4) from masteropnitem where mastercode1=master1.code ) as OAmt, "
            WstrQur = WstrQur & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=2 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as POAmt,"
            WstrQur = WstrQur & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=2 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as PAmt,"
            WstrQur = WstrQur & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=10 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as PROAmt,"
            WstrQur = WstrQur & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=10 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as PRAmt,"
            WstrQur = WstrQur & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=9 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as SOAmt,"
            WstrQur = WstrQur & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=9 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as SQAmt,"
            WstrQur = WstrQur & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=3 and dated< " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & ") as SROAmt,"
            WstrQur = WstrQur & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=3 and dated>= " & FormatDateReport(CDate(ReportFilters(0)), 0, False) & " and dated<= " & FormatDateReport(CDate(ReportFilters(1)), 0, False) & ") as SRAmt"
            WstrQur = WstrQur & " from master1 where mastertype=6  order by name"

            UrRec = New ADODB.Recordset
            UrRec = QueryExecutor.RunSqlQueryReturn(WstrQur, 1)

            ' i counts rows from 1, so the last row sets the bar to 100.
            i = 1
            Do While UrRec.EOF = False
                ' The flag is only read here and never cleared, so it must be False on entry for
                ' any row to be listed; if it turns True during the run, the rows already added
                ' stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' With 4 records the bar reads 25, 50, 75 and 100.
                PrgressBar.Value = (i / UrRec.RecordCount) * 100
                i = i + 1
                ' Blanking the buffer and zeroing every figure keeps one item's values from
                ' carrying into the next item when a column comes back NULL.
                ProdLine(0) = ""
                ProdLine(1) = ""
                ProdLine(2) = ""
                ProdLine(3) = ""
                ProdLine(4) = ""
                ProdLine(5) = ""
                ProdLine(6) = ""
                ProdLine(7) = ""
                ProdLine(8) = ""
                ProdLine(9) = ""
                ProdLine(10) = ""
                ProdLine(11) = ""
                ProdLine(12) = ""
                ProdLine(13) = ""
                ProdLine(14) = ""
                ProdLine(15) = ""
                ProdLine(16) = ""
                ProdLine(17) = ""
                ProdLine(18) = ""
                ProdLine(19) = ""
                v = 0
                OpQty = 0
                OpPOQty = 0
                OpPROQty = 0
                OpSOQty = 0
                OpSROQty = 0
                INPQty = 0
                INPRQty = 0
                OUTQty = 0
                INQty = 0
                OpAMT = 0
                OpAMT1 = 0
                OpPOAMT = 0
                OpPROAMT = 0
                OpSOAMT = 0
                OpSROAMT = 0
                INAmt = 0
                INPRAmt = 0
                OUTAmt = 0
                INPAmt = 0
                OpQty1 = 0
                OpValue1 = 0
                INQty1 = 0
                OUTQty1 = 0
                INAmt1 = 0
                OUTSAmt1 = 0
                OUTAmt1 = 0
                OUTSRAmt1 = 0
                OpSOQty1 = 0
                OpSROQty1 = 0
                OpTotQty = 0
                ProcQty = 0
                SaleAmt1 = 0
                SaleQty1 = 0
                OpSaleCost = 0
                SaleRAmt1 = 0
                ' SUM over no matching rows yields NULL, so each guard leaves its figure at 0 for
                ' an item with no such activity.
                If IsDBNull(UrRec.Fields("Oqty").Value) = False Then OpQty = UrRec.Fields("Oqty").Value
                If IsDBNull(UrRec.Fields("POQty").Value) = False Then OpPOQty = UrRec.Fields("POQty").Value
                If IsDBNull(UrRec.Fields("PROQty").Value) = False Then OpPROQty = UrRec.Fields("PROQty").Value
                If IsDBNull(UrRec.Fields("SOQty").Value) = False Then OpSOQty = UrRec.Fields("SOQty").Value
                If IsDBNull(UrRec.Fields("SROQty").Value) = False Then OpSROQty = UrRec.Fields("SROQty").Value
                If IsDBNull(UrRec.Fields("PQty").Value) = False Then INPQty = UrRec.Fields("PQty").Value
                If IsDBNull(UrRec.Fields("PRQty").Value) = False Then INPRQty = UrRec.Fields("PRQty").Value
                If IsDBNull(UrRec.Fields("SQty").Value) = False Then OUTQty = UrRec.Fields("SQty").Value
                If IsDBNull(UrRec.Fields("SRQty").Value) = False Then INQty = UrRec.Fields("SRQty").Value
                '
                If IsDBNull(UrRec.Fields("OAmt").Value) = False Then OpAMT = UrRec.Fields("OAmt").Value
                If IsDBNull(UrRec.Fields("POAmt").Value) = False Then OpPOAMT = UrRec.Fields("POAmt").Value
                If IsDBNull(UrRec.Fields("PROAmt").Value) = False Then OpPROAMT = UrRec.Fields("PROAmt").Value
                If IsDBNull(UrRec.Fields("SOAmt").Value) = False Then OpSOAMT = UrRec.Fields("SOAmt").Value
                If IsDBNull(UrRec.Fields("SROAmt").Value) = False Then OpSROAMT = UrRec.Fields("SROAmt").Value
                If IsDBNull(UrRec.Fields("PAmt").Value) = False Then INAmt = UrRec.Fields("PAmt").Value
                If IsDBNull(UrRec.Fields("PRAmt").Value) = False Then INPRAmt = UrRec.Fields("PRAmt").Value
                If IsDBNull(UrRec.Fields("SQAmt").Value) = False Then OUTAmt = UrRec.Fields("SQAmt").Value
                If IsDBNull(UrRec.Fields("SRAmt").Value) = False Then INPAmt = UrRec.Fields("SRAmt").Value
                ' The return amount before the from date is made positive, so it is always
                ' subtracted below, whatever sign it is stored with.
                If OpPROAMT < 0 Then OpPROAMT = OpPROAMT * -1
                'OpTotalQty
                OpTotQty = OpQty + OpPOQty
                ' ProcQty, the opening quantity at the from date, adds the prior quantities of all
                ' four voucher types with the signs they carry.
                ProcQty = OpTotQty + OpPROQty + OpSOQty + OpSROQty
                ' Average cost before the range: opening plus prior type-2 value, less prior
                ' type-10 value, over their quantities. For example, opening 10 at 100, prior
                ' POQty 5 at 65, no returns: rate 165/15 = 11. If that sum is not positive, the
                ' rate stays 0 and no sale cost is taken off.
                If OpTotQty + OpPROQty > 0 Then
                    OpAMT1 = (OpAMT + OpPOAMT - OpPROAMT) / (OpTotQty + OpPROQty)
                End If
                ' Prior type-9 and type-3 quantities are priced at that average and removed from
                ' the value; with SOQty -3 the cost is |-3*11| = 33, so SaleAmt1 = 165 - 33 = 132
                ' and ProcQty = 12.
                OpSaleCost = (OpSOQty + OpSROQty) * OpAMT1
                If OpSaleCost < 0 Then OpSaleCost = OpSaleCost * -1
                'sale-cost value
                SaleAmt1 = OpAMT + OpPOAMT - OpPROAMT - OpSaleCost
                ' Cleared so that the opening price below is worked out fresh from the opening
                ' value and quantity.
                OpAMT1 = 0
                'ProcQty1
                OpQty1 = ProcQty
                'INQty1
                INQty1 = OpQty1 + INPQty
                ' The closing balance adds all four period quantities with the signs they carry,
                ' so its result depends on how each voucher type's quantity is signed.
                OUTQty1 = INQty1 + INPRQty + OUTQty + INQty
                OpValue1 = SaleAmt1
                'rate
                If OpQty1 <> 0 Then OpAMT1 = OpValue1 / OpQty1
                ' Cost value prices the period's type-9 and type-3 quantities at the opening price
                ' and then takes the magnitude; SQty -4 gives |-4*11| = 44.
                OUTAmt1 = (OUTQty + INQty) * OpAMT1
                ' Made positive so the return value is always subtracted in the stock value below.
                If INPRAmt < 0 Then INPRAmt = INPRAmt * -1
                If OUTAmt1 < 0 Then OUTAmt1 = OUTAmt1 * -1
                'balance-price
                INAmt1 = OpValue1 + INAmt - INPRAmt - OUTAmt1
                ' Sale value adds the period GSTSummary totals for types 9 and 3 and takes the
                ' magnitude; with SQAmt 60 it is 60, so the profit below is 60 - 44 = 16.
                OUTSAmt1 = OUTAmt + INPAmt
                If OUTSAmt1 < 0 Then OUTSAmt1 = OUTSAmt1 * -1
                ' Profit is sale value less cost value. A cost above the sale value gives a loss,
                ' which is shown and totalled below as a negative profit.
                OUTSRAmt1 = OUTSAmt1 - OUTAmt1
                ' The item name fills cell 0, which gets no footer total.
                ProdLine(v) = UrRec.Fields("itemname").Value
                v = v + 1
                ' From here each figure but the profit is made non-negative only for display and
                ' the footer. The balances and values above already used the signed numbers, so
                ' these conversions must stay after them.
                If OpQty1 < 0 Then OpQty1 = OpQty1 * -1 '_____________________OpQty1
                ProdLine(v) = FormatDecimal(OpQty1, 2)
                ' A blank footer entry is set to 0 first, because CDbl fails on an empty string;
                ' the running total is stored back as formatted text and parsed again on the next
                ' row.
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OpQty1, 2)
                v = v + 1
                ' The price cell at index 2, and its repeat at 12, is shown but never added into
                ' the footer.
                If OpAMT1 < 0 Then OpAMT1 = OpAMT1 * -1
                ProdLine(v) = FormatDecimal(OpAMT1, 2)
                v = v + 1
                If OpValue1 < 0 Then OpValue1 = OpValue1 * -1
                ProdLine(v) = FormatDecimal(OpValue1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OpValue1, 2)
                v = v + 1
                If INPQty < 0 Then INPQty = INPQty * -1 '_______________________IN PURQty
                ProdLine(v) = FormatDecimal(INPQty, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INPQty, 2)
                v = v + 1
                If INAmt < 0 Then INAmt = INAmt * -1 '____________________IN AMt
                ProdLine(v) = FormatDecimal(INAmt, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INAmt, 2)
                v = v + 1
                ' Balance after period purchases, taken from the signed opening quantity before it
                ' was made positive.
                If INQty1 < 0 Then INQty1 = INQty1 * -1
                ProdLine(v) = FormatDecimal(INQty1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INQty1, 2)
                v = v + 1
                If INPRQty < 0 Then INPRQty = INPRQty * -1
                ProdLine(v) = FormatDecimal(INPRQty, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INPRQty, 2)
                v = v + 1
                If INPRAmt < 0 Then INPRAmt = INPRAmt * -1 '____________________IN PURRetAMt
                ProdLine(v) = FormatDecimal(INPRAmt, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INPRAmt, 2)
                v = v + 1
                If OUTQty < 0 Then OUTQty = OUTQty * -1 '___________________________________OUTSALEQty
                ProdLine(v) = FormatDecimal(OUTQty, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OUTQty, 2)
                v = v + 1
                ' INQty holds the period type-3 quantity (alias SRQty), shown under the Sale
                ' Return heading.
                If INQty < 0 Then INQty = INQty * -1 '___________________________________OUTSALERETQty
                ProdLine(v) = FormatDecimal(INQty, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INQty, 2)
                v = v + 1
                If OUTQty1 < 0 Then OUTQty1 = OUTQty1 * -1
                ProdLine(v) = FormatDecimal(OUTQty1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OUTQty1, 2)
                v = v + 1
                ' Must test the same filter as the column check above, or every later cell would
                ' sit under the wrong heading.
                If ReportFilters(2) = "Y" Then
                    ' OpAMT1 was already made positive at cell 2, so the same price repeats here.
                    If OpAMT1 < 0 Then OpAMT1 = OpAMT1 * -1
                    ProdLine(v) = FormatDecimal(OpAMT1, 2)
                    v = v + 1
                    If INAmt1 < 0 Then INAmt1 = INAmt1 * -1
                    ProdLine(v) = FormatDecimal(INAmt1, 2)
                    If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                    Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + INAmt1, 2)
                    v = v + 1
                End If
                ' These last three cells always take the final three columns, whether or not the
                ' price columns are present.
                If OUTSAmt1 < 0 Then OUTSAmt1 = OUTSAmt1 * -1
                ProdLine(v) = FormatDecimal(OUTSAmt1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OUTSAmt1, 2)
                v = v + 1
                '--------------------------------------------------------------cost value
                If OUTAmt1 < 0 Then OUTAmt1 = OUTAmt1 * -1
                ProdLine(v) = FormatDecimal(OUTAmt1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OUTAmt1, 2)
                v = v + 1
                ''-------------------------------------------------------------profit amt
                ProdLine(v) = FormatDecimal(OUTSRAmt1, 2)
                If Len(Trim(Throw_Total_Footer(v))) = 0 Then Throw_Total_Footer(v) = 0
                Throw_Total_Footer(v) = FormatDecimal(CDbl(Throw_Total_Footer(v)) + OUTSRAmt1, 2)
                v = v + 1
                ' The whole buffer becomes the item: entry 0 is its text and the rest are its
                ' subitems.
                ListItm = New Windows.Forms.ListViewItem(ProdLine)
                MastList.Items.Add(ListItm)
                UrRec.MoveNext()
            Loop
        End If
        ' Reached after both branches, so every call ends with both flags True and the bar hidden;
        ' DoEvents lets the form repaint before returning.
        AppGlobals.tmpenterCnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub

End Class
