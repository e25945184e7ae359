' Builds a stock activity grid in a ListView, one row per master1 record with mastertype 6,
' showing opening, inward, return, outward, closing, sale, cost and profit columns, and keeps a
' running total per column in Throw_Total_Footer. A single query fetches each item's opening
' figures and its sums within the period. For each item, a second query then walks that item's
' tran2 entries dated before the period start, day by day, to roll an opening quantity and amount
' forward to the start date. That rolled balance seeds the in-period calculation, whose figures
' are written into the row array and added to the footer total at the same index as their column.
' The AppGlobals flags tmpentercnt and reportAbort are set on both exits, and reportAbort is
' polled per item to stop early.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read as item 0 the start date, item 1 the end date, and item 2 a "Y" switch
    ''' for the Price and Stock Value columns. ReportReload is set True below and, being ByRef,
    ''' stays True in the caller's variable, so a later call with RefreshReport checked returns at
    ''' once.
    ''' </summary>
    Public Sub loadStockActivity(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Long
        ' Leaves before anything is cleared, so the grid keeps its rows, while the flags and the
        ' hidden progress bar end up as they do after a normal finish.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Stock Activity"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Runs before the columns are built. The footer totals below are added onto whatever
        ' Throw_Total_Footer holds, with blank entries counted as zero.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Opn. Price", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Opn. Amt", 90, HorizontalAlignment.Right)

        MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
        MastList.Columns.Add("Pur. Value", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Purchase Return", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Purchase Return Amt.", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Sale Return", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 90, HorizontalAlignment.Right)

        ' Column order must match the order in which cells are written into SearchText further
        ' down, because both shift by two when this flag is "Y".
        If ReportFilters.Item(2) = "Y" Then
            MastList.Columns.Add("Price", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Stock Value", 90, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Sale Value", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Cost Value", 90, HorizontalAlignment.Right)
        MastList.Columns.Add("Profit Amt", 90, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call AddBlankListColumn("StockActivity", MastList)

        ' Holds one row's cells, indexed the same as the columns. At most indices 0 to 16 are
        ' written per row.
        Dim SearchText() As String = New String(30) {}
        Dim Lst_Line As ListViewItem
        Dim i As Double
        Dim Oquantity, PQty, PRQty, SQty, SRQty As Double
        Dim OAmt, ClosingPrice, PAmt, PRAmt, SQAmt, SRAmt As Double
        Dim OpeningQty, OpeningAmt, PurBalQty, ClosingQty, ClosingAmt, SaleValue, CostValue, ProfitAmt, PrevQty, PrevAmt As Double
        Dim SQL_Qry As String

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        If AppGlobals.Comp_CompanyDateType = compFinYear Then
            Lbl_Header2.Text = "Date From : " & GetTranDBDate(CDate(ReportFilters.Item(0))) & " To : " & GetTranDBDate(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        ' Each subquery returns NULL for an item with no matching rows, and the reads below turn
        ' NULL into zero. The opening sums from masteropnitem have no date filter. Every other sum
        ' is limited to the inclusive start-to-end range, keyed on tran2 voucher types for
        ' quantities and purchase values and on GSTSummary for the two sale amounts.
        SQL_Qry = " select name as itemname,code,"
        SQL_Qry = SQL_Qry & "(select sum(v1) from masteropnitem where mastercode1=master1.code ) as Oqty, "
        SQL_Qry = SQL_Qry & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=2 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as PQty,"
        SQL_Qry = SQL_Qry & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=10 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as PRQty,"
        SQL_Qry = SQL_Qry & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=9 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as SQty,"
        SQL_Qry = SQL_Qry & "(select sum(v145) from tran2 where  mastercode1=master1.code and vchtype=3 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as SRQty,"

        SQL_Qry = SQL_Qry & "(select sum(v4) from masteropnitem where mastercode1=master1.code ) as OAmt, "
        SQL_Qry = SQL_Qry & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=2 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as PAmt,"
        SQL_Qry = SQL_Qry & "(select sum(v151) from tran2 where  mastercode1=master1.code and vchtype=10 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as PRAmt,"
        SQL_Qry = SQL_Qry & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=9 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as SQAmt,"
        SQL_Qry = SQL_Qry & "(select sum(taxamt) from GSTSummary where  itemcode=master1.code and vchtype=3 and dated>= " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & " and dated<= " & RetDateQryFrManat(CDate(ReportFilters.Item(1)), 0, False) & ") as SRAmt"
        SQL_Qry = SQL_Qry & " from master1 where mastertype=6    order by name"

        Dim rsTrain As ADODB.Recordset = New ADODB.Recordset
        Dim rsTrainB As ADODB.Recordset = New ADODB.Recordset
        rsTrain = QueryExecutor.RunSqlQueryReturn(SQL_Qry, 1)
        ReportRowNo = 1

        ' Ends at the end of the recordset or as soon as reportAbort is set.
        Do While Not rsTrain.EOF
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If
            ' Percent of items reached: the 3rd of 200 gives 1.5, stored as 2 in the integer
            ' Value. ReportRowNo starts at 1, so the last item gives 100.
            PrgressBar.Value = (ReportRowNo / rsTrain.RecordCount) * 100
            ReportRowNo = ReportRowNo + 1
            ' Each item's rolled balance starts from its own opening figures, never from the
            ' previous item's.
            Oquantity = 0 : OAmt = 0 : PrevAmt = 0 : PrevQty = 0
            If IsDBNull(rsTrain.Fields("Oqty").Value) = False Then Oquantity = ValueInDecimal(CDbl(rsTrain.Fields("Oqty").Value), 2)
            If IsDBNull(rsTrain.Fields("OAmt").Value) = False Then OAmt = ValueInDecimal(CDbl(rsTrain.Fields("OAmt").Value), 2)
            PrevAmt = OAmt
            PrevQty = Oquantity
            ' Returns one row per date before the start date on which the item has tran2 entries,
            ' oldest first, each carrying that day's sums per voucher type. Sale amounts are not
            ' fetched here, and the daily step below uses none.
            SQL_Qry = " select  Dated,mastercode1 "
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v145) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=2 and t2.dated=tran2.Dated ) as PQty"
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v145) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=10 and t2.dated=tran2.Dated ) as PRQty"
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v145) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=9 and t2.dated=tran2.Dated ) as SQty"
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v145) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=3 and t2.dated=tran2.Dated ) as SRQty"
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v151) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=2 and t2.dated=tran2.Dated ) as PAmt"
            SQL_Qry = SQL_Qry & " ,(select sum(t2.v151) from tran2 as t2 where  t2.mastercode1=tran2.mastercode1 and t2.vchtype=10 and t2.dated=tran2.Dated ) as PRAmt"
            SQL_Qry = SQL_Qry & " from tran2 where mastercode1=" & rsTrain.Fields("Code").Value & " and dated< " & RetDateQryFrManat(CDate(ReportFilters.Item(0)), 0, False) & ""
            SQL_Qry = SQL_Qry & " group by Dated,mastercode1 order by Dated "
            rsTrainB = QueryExecutor.RunSqlQueryReturn(SQL_Qry, 1)
            ' With no earlier dates the loop is skipped and the rolled balance stays equal to the
            ' opening figures.
            If rsTrainB.RecordCount > 0 Then
                Do While Not rsTrainB.EOF

                    PQty = 0 : PRQty = 0 : SQty = 0 : SRQty = 0 : PAmt = 0 : PRAmt = 0
                    If IsDBNull(rsTrainB.Fields("PQty").Value) = False Then PQty = ValueInDecimal(CDbl(rsTrainB.Fields("PQty").Value), 2)
                    If IsDBNull(rsTrainB.Fields("PRQty").Value) = False Then PRQty = ValueInDecimal(CDbl(rsTrainB.Fields("PRQty").Value), 2)
                    If IsDBNull(rsTrainB.Fields("SQty").Value) = False Then SQty = ValueInDecimal(CDbl(rsTrainB.Fields("SQty").Value), 2)
                    If IsDBNull(rsTrainB.Fields("SRQty").Value) = False Then SRQty = ValueInDecimal(CDbl(rsTrainB.Fields("SRQty").Value), 2)
                    If IsDBNull(rsTrainB.Fields("PAmt").Value) = False Then PAmt = ValueInDecimal(CDbl(rsTrainB.Fields("PAmt").Value), 2)
                    If IsDBNull(rsTrainB.Fields("PRAmt").Value) = False Then PRAmt = ValueInDecimal(CDbl(rsTrainB.Fields("PRAmt").Value), 2)

                    ' Each day's opening is the previous day's closing. Price is the day's
                    ' purchase value over its purchase quantity, so 500 over 50 gives 10. With no
                    ' purchase value it falls back to the running average, so 200 over 20 gives
                    ' 10. A purchase value with zero quantity leaves the price at 0.
                    ClosingPrice = 0 : OpeningQty = ValueInDecimal(PrevQty, 2) : OpeningAmt = ValueInDecimal(PrevAmt, 2)
                    If Not PAmt = 0 Then
                        If Not PQty = 0 Then ClosingPrice = ValueInDecimal(PAmt / PQty, 2)
                    Else
                        If Not OpeningQty = 0 Then ClosingPrice = ValueInDecimal(OpeningAmt / OpeningQty, 2)
                    End If
                    PurBalQty = ValueInDecimal(OpeningQty + PQty, 2)
                    ' Quantities are added as stored, so the sign each sum carries in tran2
                    ' decides whether it raises or lowers the balance.
                    ClosingQty = ValueInDecimal(PurBalQty + PRQty + SQty + SRQty, 2)
                    ' Cost is taken as a magnitude. With SQty -30, SRQty 5 and price 10 it is
                    ' -250, kept as 250, and the closing amount then becomes 200 + 500 - PRAmt -
                    ' 250.
                    CostValue = ValueInDecimal((SQty + SRQty) * ClosingPrice, 2)
                    If PRAmt < 0 Then PRAmt = ValueInDecimal(PRAmt * -1, 2)
                    If CostValue < 0 Then CostValue = ValueInDecimal(CostValue * -1, 2)
                    ClosingAmt = ValueInDecimal(OpeningAmt + PAmt - PRAmt - CostValue, 2)
                    PrevQty = ValueInDecimal(ClosingQty, 2) : PrevAmt = ValueInDecimal(ClosingAmt, 2)

                    rsTrainB.MoveNext()
                Loop
            End If
            ' Clears the previous item's cells before this row is filled.
            SearchText(0) = "" : SearchText(1) = "" : SearchText(2) = "" : SearchText(3) = "" : SearchText(4) = "" : SearchText(5) = "" : SearchText(6) = "" : SearchText(7) = "" : SearchText(8) = "" : SearchText(9) = "" : SearchText(10) = "" : SearchText(11) = "" : SearchText(12) = "" : SearchText(13) = "" : SearchText(14) = "" : SearchText(15) = "" : SearchText(16) = "" : SearchText(17) = "" : SearchText(18) = "" : SearchText(19) = ""


            ' Zeroed so that an item with NULL period sums shows zeros rather than values left
            ' over from the last roll-forward day.
            i = 0 : PQty = 0 : PRQty = 0 : SQty = 0 : SRQty = 0 : ClosingPrice = 0 : PAmt = 0 : PRAmt = 0 : SQAmt = 0 : SRAmt = 0
            OpeningQty = 0 : OpeningAmt = 0 : PurBalQty = 0 : ClosingQty = 0 : ClosingAmt = 0 : SaleValue = 0 : CostValue = 0 : ProfitAmt = 0

            If IsDBNull(rsTrain.Fields("PQty").Value) = False Then PQty = ValueInDecimal(CDbl(rsTrain.Fields("PQty").Value), 2)
            If IsDBNull(rsTrain.Fields("PRQty").Value) = False Then PRQty = ValueInDecimal(CDbl(rsTrain.Fields("PRQty").Value), 2)
            If IsDBNull(rsTrain.Fields("SQty").Value) = False Then SQty = ValueInDecimal(CDbl(rsTrain.Fields("SQty").Value), 2)
            If IsDBNull(rsTrain.Fields("SRQty").Value) = False Then SRQty = ValueInDecimal(CDbl(rsTrain.Fields("SRQty").Value), 2)
            If IsDBNull(rsTrain.Fields("PAmt").Value) = False Then PAmt = ValueInDecimal(CDbl(rsTrain.Fields("PAmt").Value), 2)
            If IsDBNull(rsTrain.Fields("PRAmt").Value) = False Then PRAmt = ValueInDecimal(CDbl(rsTrain.Fields("PRAmt").Value), 2)
            If IsDBNull(rsTrain.Fields("SQAmt").Value) = False Then SQAmt = ValueInDecimal(CDbl(rsTrain.Fields("SQAmt").Value), 2)
            If IsDBNull(rsTrain.Fields("SRAmt").Value) = False Then SRAmt = ValueInDecimal(CDbl(rsTrain.Fields("SRAmt").Value), 2)

            ' Uses the same calculation as the daily step, run once over the whole period with the
            ' rolled balance as the opening.
            ClosingPrice = 0 : OpeningQty = ValueInDecimal(PrevQty, 2)
            PurBalQty = ValueInDecimal(OpeningQty + PQty, 2)
            ClosingQty = ValueInDecimal(PurBalQty + PRQty + SQty + SRQty, 2)
            OpeningAmt = ValueInDecimal(PrevAmt, 2)

            ' Applied here but not in the daily step: an item whose rolled quantity is zero starts
            ' the period with zero amount, so no leftover amount carries into its closing amount.
            If OpeningQty = 0 Then OpeningAmt = 0
            If Not PAmt = 0 Then
                If Not PQty = 0 Then ClosingPrice = ValueInDecimal(PAmt / PQty, 2)
            Else
                If Not OpeningQty = 0 Then ClosingPrice = ValueInDecimal(OpeningAmt / OpeningQty, 2)
            End If
            CostValue = ValueInDecimal((SQty + SRQty) * ClosingPrice, 2)
            If PRAmt < 0 Then PRAmt = ValueInDecimal(PRAmt * -1, 2)
            If CostValue < 0 Then CostValue = ValueInDecimal(CostValue * -1, 2)

            ClosingAmt = ValueInDecimal(OpeningAmt + PAmt - PRAmt - CostValue, 2)
            ' Sum of the two GSTSummary amounts, kept as a magnitude.
            SaleValue = ValueInDecimal(SQAmt + SRAmt, 2)
            If SaleValue < 0 Then SaleValue = ValueInDecimal(SaleValue * -1, 2)
            ' For example, a sale value of 480 against a cost of 360 gives 120. A cost above the
            ' sale value gives a loss, which is shown and totaled below as a negative profit.
            ProfitAmt = ValueInDecimal(SaleValue - CostValue, 2)

            SearchText(i) = rsTrain.Fields("itemname").Value : i = i + 1
            ' From here on, each value but the profit is shown and totaled as its magnitude.
            If OpeningQty < 0 Then OpeningQty = OpeningQty * -1
            SearchText(i) = ValueInDecimal(OpeningQty, 2)
            ' i doubles as the column index into Throw_Total_Footer, so each total sits under its
            ' own column. A blank entry is first set to 0 so CDbl can read it.
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + OpeningQty, 2) : i = i + 1
            If ClosingPrice < 0 Then ClosingPrice = ClosingPrice * -1
            ' The Opn. Price column shows the price derived for the period above and is not added
            ' to any total.
            SearchText(i) = ValueInDecimal(ClosingPrice, 2) : i = i + 1
            If OpeningAmt < 0 Then OpeningAmt = OpeningAmt * -1
            SearchText(i) = ValueInDecimal(OpeningAmt, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + OpeningAmt, 2) : i = i + 1
            If PQty < 0 Then PQty = PQty * -1
            SearchText(i) = ValueInDecimal(PQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + PQty, 2) : i = i + 1
            If PAmt < 0 Then PAmt = PAmt * -1
            SearchText(i) = ValueInDecimal(PAmt, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + PAmt, 2) : i = i + 1
            If PurBalQty < 0 Then PurBalQty = PurBalQty * -1
            SearchText(i) = ValueInDecimal(PurBalQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + PurBalQty, 2) : i = i + 1

            If PRQty < 0 Then PRQty = PRQty * -1
            SearchText(i) = ValueInDecimal(PRQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + PRQty, 2) : i = i + 1

            If PRAmt < 0 Then PRAmt = PRAmt * -1
            SearchText(i) = ValueInDecimal(PRAmt, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + PRAmt, 2) : i = i + 1
            If SQty < 0 Then SQty = SQty * -1
            SearchText(i) = ValueInDecimal(SQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + SQty, 2) : i = i + 1
            If SRQty < 0 Then SRQty = SRQty * -1
            SearchText(i) = ValueInDecimal(SRQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + SRQty, 2) : i = i + 1
            If ClosingQty < 0 Then ClosingQty = ClosingQty * -1
            SearchText(i) = ValueInDecimal(ClosingQty, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + ClosingQty, 2) : i = i + 1

            ' Adds Price, which is not totaled, and Stock Value, moving Sale, Cost and Profit from
            ' indices 12 to 14 up to 14 to 16.
            If ReportFilters.Item(2) = "Y" Then
                If ClosingPrice < 0 Then ClosingPrice = ClosingPrice * -1
                SearchText(i) = ValueInDecimal(ClosingPrice, 2) : i = i + 1
                If ClosingAmt < 0 Then ClosingAmt = ClosingAmt * -1
                SearchText(i) = ValueInDecimal(ClosingAmt, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + ClosingAmt, 2) : i = i + 1
            End If

            If SaleValue < 0 Then SaleValue = SaleValue * -1
            SearchText(i) = ValueInDecimal(SaleValue, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + SaleValue, 2) : i = i + 1
            If CostValue < 0 Then CostValue = CostValue * -1
            SearchText(i) = ValueInDecimal(CostValue, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + CostValue, 2) : i = i + 1
            SearchText(i) = ValueInDecimal(ProfitAmt, 2)
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = ValueInDecimal(CDbl(Throw_Total_Footer(i)) + ProfitAmt, 2) : i = i + 1

            ' The row is built from the whole array, item name first, in column order.
            Lst_Line = New ListViewItem(SearchText)
            MastList.Items.Add(Lst_Line)
            rsTrain.MoveNext()

        Loop

        ' Set on a normal finish and also after an abort, the same as at the early exit at the
        ' top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
