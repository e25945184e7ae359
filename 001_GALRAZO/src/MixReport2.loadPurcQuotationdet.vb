' Builds the "Pending Purchase Quotation Statements - Adjustment Details" list from two levels of
' queries. One grouped query returns each quotation reference (method=1 rows) for the chosen
' voucher, item, party, MC, bin and date range. For each of those rows, a second query returns its
' adjustment rows (method=2 rows with the same refcode), which are listed directly beneath it. A
' running pending balance is kept per quotation, and each pending balance is priced at the
' quotation's amount-per-quantity rate. Throw_Total_Footer gathers column totals by the same index
' used for each cell. The ReportReload/RefreshReport pair turns a repeat call into an abort
' request instead of a rebuild.
Partial Public Class MixReport2
    Public Sub loadPurcQuotationdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When RefreshReport is checked and a build has already set ReportReload, the call only
        ' raises the abort flags and hides the progress bar. A build still running sees
        ' reportAbort at the next quotation row and stops there.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here means a later call made while RefreshReport is checked
            ' takes the abort branch instead of starting a second build.
            ReportReload = True
            Dim curAmt As Double = 0, curQty As Double = 0, ListItm As ListViewItem, Vno As String, cntFull As Integer, cntPart As Integer, cntQtyBal As Integer, cntAmtBal As Integer, MainGD As String, MGDS As String, cntField As Long, cntRow As Long
            LableHading.Text = "Pending Purchase Quotation Statements - Adjustment Details"
            ' The columns depend on the unit and amount filters, so the whole column set is
            ' dropped and rebuilt on every run.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Type", 100, HorizontalAlignment.Center)
            ' ReportFilters is positional. Item 0 is the party name, 1 the item name, 2 the MC
            ' name, 3 the bin name, 4 the voucher code, 5 and 6 the date range, 7 the party-name
            ' column expression, 8 the unit choice, 9 the amount flag and 10 the record type. The
            ' column order set up here must match the order in which cells are filled in both
            ' loops below.
            If ReportFilters.Item(8) = "All" Then
                MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                ' The Alt and Sub column triples exist only when their decimal setting is -1. The
                ' same tests at the cell-filling steps keep data aligned with these headers.
                If Depends.AltQtyDecimal = -1 Then
                    MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Pen. Qty", 100, HorizontalAlignment.Right)
                End If
                If Depends.SubUnitDecimal = -1 Then
                    MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Quotation Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column is added only when item 9 is "Y". The amount cells are gated on
            ' the same test, so the Remarks column shifts left by one when amounts are off.
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            ' Dates are shown either through Mydate or as dd-MM-yyyy, depending on the company
            ' date type. The same switch is used for every row's date column.
            If AppGlobals.Comp_CompanyDateType = CompDate1 Then
                Lbl_Header5.Text = "From : " & Mydate(ReportFilters.Item(5)) & " To : " & Mydate(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If
            If Depends.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2) & " , Bin Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2)
            End If
            Dim ArrColHdrs(0 To 40) As String, TmpLi As ListViewItem, ItmIndx As Integer, vchSt As Long = -1, vchLt As Long = -1
            Dim sSofDate As String = " and ip.dated>=" & Date2String(ReportFilters.Item(5), 0, False) & "  and ip.dated<=" & Date2String(ReportFilters.Item(6), 0, False) & "", mString As String, rcdno As Long = -1
            ' Party name and series are fetched by correlated subqueries. Item 7 supplies the
            ' master1 column that is read as the party name.
            Dim sSql As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' "All" produces three sums (tmqty1, taqty1, tsqty1). Any single unit produces one
            ' sum, aliased tqty1. The row code reads whichever alias matches the same filter test.
            If ReportFilters.Item(8) = "All" Then
                sSql = sSql & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                sSql = sSql & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                sSql = sSql & "sum(AltQty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                sSql = sSql & "sum(SubQty) as tqty1"
            End If
            sSql = sSql & ",sum(amount) as amt"
            ' Only quotation-side rows (method=1) of the chosen voucher code and record type are
            ' selected here. Adjustment rows are fetched separately, per reference.
            sSql = sSql & "  from vchitemref where rectype=" & ReportFilters.Item(10) & " and method=1 and vchcode=" & ReportFilters.Item(4) & " "
            sSql = sSql & "  and dated>=" & Date2String(ReportFilters.Item(5), 0, False) & "  and dated<=" & Date2String(ReportFilters.Item(6), 0, False) & " "
            ' Each name filter is turned into a master code through MasterName2Code before it is
            ' compared, so the query matches on codes rather than on names.
            sSql = sSql & "  and itemcode=" & gobjMaster.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & gobjMaster.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and mccode=" & gobjMaster.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and bincode=" & gobjMaster.MasterName2Code(ReportFilters.Item(3), 130, 0) & ""
            ' Grouping by reference and voucher gives one row per quotation reference. Ordering by
            ' date puts the quotations in chronological order.
            sSql = sSql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
            Dim adotemp As ADODB.Recordset = New ADODB.Recordset, gdQuoQty As Double : Dim gdMainQuoQty As Double, gdAltQuoQty As Double, gdSubQuoQty As Double, dblRate As Double
            Dim dblAdjQty As Double, dblPenQty As Double, TotEditAltQty As Double, TotEditQty As Double
            adotemp = BaseReportsDataBase.RunSqlQueryReturn(sSql, 1)
            Dim gintCtr As Integer
            ' The counter starts at 1 so that the last row reaches 100 percent. With 3 rows, the
            ' bar gets 33, 67 and then 100 once each value is assigned to the integer property.
            gintCtr = 1
            gdQuoQty = 0 : gdMainQuoQty = 0 : gdAltQuoQty = 0 : gdSubQuoQty = 0 : dblRate = 0 : dblAdjQty = 0 : dblPenQty = 0 : TotEditAltQty = 0 : TotEditQty = 0
            Do While adotemp.EOF = False
                ' The abort flag is checked once per quotation row. A quotation's adjustment rows
                ' are always finished before the check happens again.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = (gintCtr / adotemp.RecordCount) * 100 : gintCtr = gintCtr + 1
                ' The widest layout has 4 fixed columns, 9 quantity columns, Amount and Remarks,
                ' which is 15 cells (slots 0 to 14). Clearing slots 0 to 15 therefore blanks every
                ' cell a row can use before it is filled.
                ArrColHdrs(0) = "" : ArrColHdrs(1) = "" : ArrColHdrs(2) = "" : ArrColHdrs(3) = "" : ArrColHdrs(4) = "" : ArrColHdrs(5) = "" : ArrColHdrs(6) = "" : ArrColHdrs(7) = "" : ArrColHdrs(8) = "" : ArrColHdrs(9) = "" : ArrColHdrs(10) = "" : ArrColHdrs(11) = "" : ArrColHdrs(12) = "" : ArrColHdrs(13) = "" : ArrColHdrs(14) = "" : ArrColHdrs(15) = ""
                ' The balances and rate are reset per quotation. They are then loaded from this
                ' row's totals and reduced by each adjustment row below it.
                ItmIndx = 0 : gdQuoQty = 0 : gdMainQuoQty = 0 : gdAltQuoQty = 0 : gdSubQuoQty = 0 : dblRate = 0
                If AppGlobals.Comp_CompanyDateType = CompDate1 Then ArrColHdrs(ItmIndx) = Mydate(adotemp.Fields("dated").Value) Else ArrColHdrs(ItmIndx) = Format(adotemp.Fields("dated").Value, "dd-MM-yyyy")
                ItmIndx = ItmIndx + 1
                ArrColHdrs(ItmIndx) = Trim(adotemp.Fields("refno").Value)
                ItmIndx = ItmIndx + 1
                ArrColHdrs(ItmIndx) = adotemp.Fields("pname").Value
                ItmIndx = ItmIndx + 1
                ArrColHdrs(ItmIndx) = Trim(adotemp.Fields("vchno").Value) & "/" & gobjMaster.Vchtype2ShortName(adotemp.Fields("vchtype").Value)
                ItmIndx = ItmIndx + 1
                ' A quotation row shows only its quantity. The Adj. and Pen. cells are left blank,
                ' and those columns are filled only on adjustment rows.
                If ReportFilters.Item(8) = "All" Then
                    ArrColHdrs(ItmIndx) = FormatValue(adotemp.Fields("tmqty1").Value, 2)
                    ' A footer slot that is still empty is seeded with 0 so CDbl can parse it. The
                    ' total is kept as a formatted string and parsed again on each addition, at
                    ' the same index as the cell it totals.
                    If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                    Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adotemp.Fields("tmqty1").Value), 2)
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = ""
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = ""
                    ItmIndx = ItmIndx + 1
                    If Depends.AltQtyDecimal = -1 Then
                        ArrColHdrs(ItmIndx) = FormatValue(adotemp.Fields("taqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adotemp.Fields("taqty1").Value), 2)
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                    End If
                    If Depends.SubUnitDecimal = -1 Then
                        ArrColHdrs(ItmIndx) = FormatValue(adotemp.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adotemp.Fields("tsqty1").Value), 2)
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                    End If
                    ' In "All" mode the rate comes from the main quantity only. For example, an
                    ' amount of 500 over a main quantity of 50 gives a rate of 10, and that rate
                    ' later prices the main pending balance.
                    curAmt = adotemp.Fields("amt").Value : gdMainQuoQty = adotemp.Fields("tmqty1").Value : gdAltQuoQty = adotemp.Fields("taqty1").Value : gdSubQuoQty = adotemp.Fields("tsqty1").Value
                    dblRate = (curAmt / gdMainQuoQty)
                Else
                    ArrColHdrs(ItmIndx) = FormatValue(adotemp.Fields("tqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                    Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adotemp.Fields("tqty1").Value), 2)
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = ""
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = ""
                    ItmIndx = ItmIndx + 1
                    ' In single-unit mode, both the rate and the running balance use the quantity
                    ' of the selected unit.
                    curAmt = adotemp.Fields("amt").Value : gdQuoQty = adotemp.Fields("tqty1").Value
                    dblRate = (curAmt / gdQuoQty)
                End If
                If ReportFilters.Item(9) = "Y" Then
                    ' Negative amounts are shown and totalled as positive values. An amount of
                    ' -500 appears as 500 and adds 500 to the Amount footer.
                    If curAmt < 0 Then
                        ArrColHdrs(ItmIndx) = FormatValue(curAmt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + (curAmt * -1), 2)
                        ItmIndx = ItmIndx + 1
                    Else
                        ArrColHdrs(ItmIndx) = FormatValue(curAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + curAmt, 2)
                        ItmIndx = ItmIndx + 1
                    End If
                End If
                ' The Remarks cell is always left blank. It occupies the last slot so the cell
                ' count matches the header count.
                ArrColHdrs(ItmIndx) = ""
                ItmIndx = ItmIndx + 1
                ' The Tag holds vchcode, series and vchtype, each followed by a semicolon, for
                ' example "12;3;9;". It is built the same way on both quotation and adjustment
                ' rows.
                TmpLi = New ListViewItem(ArrColHdrs) : TmpLi.Tag = adotemp.Fields("vchcode").Value & ";" & adotemp.Fields("series").Value & ";" & adotemp.Fields("vchtype").Value & ";" : MastList.Items.Add(TmpLi)
                ' The adjustment query mirrors the main query's columns but negates each quantity
                ' sum. It selects method=2 rows whose refcode matches the current quotation. It
                ' keeps the record type and date range filters but not the item, party, MC or bin
                ' filters.
                Dim sSqlAdj As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(8) = "All" Then
                    sSqlAdj = sSqlAdj & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters.Item(8) = "Main" Then
                    sSqlAdj = sSqlAdj & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Alternate" Then
                    sSqlAdj = sSqlAdj & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Sub" Then
                    sSqlAdj = sSqlAdj & "sum(SubQty)*-1 as tqty1"
                End If
                ' No amount is summed for adjustment rows. Their Amount cell is derived from the
                ' quotation's rate and the remaining balance instead.
                sSqlAdj = sSqlAdj & "  from vchitemref where rectype=" & ReportFilters.Item(10) & " and method=2 and refcode=" & adotemp.Fields("refcode").Value & " "
                sSqlAdj = sSqlAdj & "  and dated>=" & Date2String(ReportFilters.Item(5), 0, False) & "  and dated<=" & Date2String(ReportFilters.Item(6), 0, False) & ""
                sSqlAdj = sSqlAdj & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
                ' A separate recordset is opened for every quotation row, so the number of queries
                ' grows with the number of quotations listed.
                Dim adoQuery As ADODB.Recordset = New ADODB.Recordset : adoQuery = BaseReportsDataBase.RunSqlQueryReturn(sSqlAdj, 1)

                ' Each adjustment row leaves its Qty cell blank, puts the adjusted quantity in the
                ' Adj. cell and shows the balance left after it in the Pen. cell.
                Do While adoQuery.EOF = False
                    ArrColHdrs(0) = "" : ArrColHdrs(1) = "" : ArrColHdrs(2) = "" : ArrColHdrs(3) = "" : ArrColHdrs(4) = "" : ArrColHdrs(5) = "" : ArrColHdrs(6) = "" : ArrColHdrs(7) = "" : ArrColHdrs(8) = "" : ArrColHdrs(9) = "" : ArrColHdrs(10) = "" : ArrColHdrs(11) = "" : ArrColHdrs(12) = "" : ArrColHdrs(13) = "" : ArrColHdrs(14) = "" : ArrColHdrs(15) = ""
                    ItmIndx = 0
                    If AppGlobals.Comp_CompanyDateType = CompDate1 Then ArrColHdrs(ItmIndx) = Mydate(adoQuery.Fields("dated").Value) Else ArrColHdrs(ItmIndx) = Format(adoQuery.Fields("dated").Value, "dd-MM-yyyy")
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = Trim(adoQuery.Fields("refno").Value)
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = adoQuery.Fields("pname").Value
                    ItmIndx = ItmIndx + 1
                    ArrColHdrs(ItmIndx) = Trim(adoQuery.Fields("vchno").Value) & "/" & gobjMaster.Vchtype2ShortName(adoQuery.Fields("vchtype").Value)
                    ItmIndx = ItmIndx + 1
                    If ReportFilters.Item(8) = "All" Then
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = FormatValue(adoQuery.Fields("tmqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adoQuery.Fields("tmqty1").Value), 2)
                        ItmIndx = ItmIndx + 1
                        ' The balance is cumulative across all adjustment rows of one quotation.
                        ' For example, with a quantity of 100 and adjustments of 30 and then 20,
                        ' the pending cells read 70 and then 50.
                        gdMainQuoQty = gdMainQuoQty - adoQuery.Fields("tmqty1").Value
                        ArrColHdrs(ItmIndx) = FormatValue(gdMainQuoQty, 2)
                        ItmIndx = ItmIndx + 1
                        If Depends.AltQtyDecimal = -1 Then
                            ArrColHdrs(ItmIndx) = ""
                            ItmIndx = ItmIndx + 1
                            ArrColHdrs(ItmIndx) = FormatValue(adoQuery.Fields("taqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                            Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adoQuery.Fields("taqty1").Value), 2)
                            ItmIndx = ItmIndx + 1
                            ' The alternate balance is reduced in the same way, from the
                            ' quotation's taqty1 total. It is shown only when its columns exist.
                            gdAltQuoQty = gdAltQuoQty - adoQuery.Fields("taqty1").Value
                            ArrColHdrs(ItmIndx) = FormatValue(gdAltQuoQty, 2)
                            ItmIndx = ItmIndx + 1
                        End If
                        If Depends.SubUnitDecimal = -1 Then
                            ArrColHdrs(ItmIndx) = ""
                            ItmIndx = ItmIndx + 1
                            ArrColHdrs(ItmIndx) = FormatValue(adoQuery.Fields("tsqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                            Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adoQuery.Fields("tsqty1").Value), 2)
                            ItmIndx = ItmIndx + 1
                            gdSubQuoQty = gdSubQuoQty - adoQuery.Fields("tsqty1").Value
                            ArrColHdrs(ItmIndx) = FormatValue(gdSubQuoQty, 2)
                            ItmIndx = ItmIndx + 1
                        End If
                        ' In "All" mode the pending value prices only the main balance. With a
                        ' rate of 10 and a main balance of 50, the Amount cell shows 500.
                        TotEditQty = (dblRate * gdMainQuoQty)
                    Else
                        ArrColHdrs(ItmIndx) = ""
                        ItmIndx = ItmIndx + 1
                        ArrColHdrs(ItmIndx) = FormatValue(adoQuery.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                        Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + CDbl(adoQuery.Fields("tqty1").Value), 2)
                        ItmIndx = ItmIndx + 1
                        ' The single-unit balance falls by each adjustment's tqty1. The remaining
                        ' value is that balance multiplied by the quotation rate.
                        gdQuoQty = gdQuoQty - adoQuery.Fields("tqty1").Value
                        ArrColHdrs(ItmIndx) = FormatValue(gdQuoQty, 2)
                        ItmIndx = ItmIndx + 1
                        TotEditQty = (dblRate * gdQuoQty)
                    End If
                    If ReportFilters.Item(9) = "Y" Then
                        ' The pending value is shown and totalled as positive. It is added into
                        ' the same Amount footer slot as the quotation amounts, so that footer
                        ' mixes both kinds of row.
                        If TotEditQty < 0 Then
                            ArrColHdrs(ItmIndx) = FormatValue(TotEditQty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                            Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + (TotEditQty * -1), 2)
                            ItmIndx = ItmIndx + 1
                        Else
                            ArrColHdrs(ItmIndx) = FormatValue(TotEditQty, 2)
                            If Len(Trim(Throw_Total_Footer(ItmIndx))) = 0 Then Throw_Total_Footer(ItmIndx) = 0
                            Throw_Total_Footer(ItmIndx) = FormatValue(CDbl(Throw_Total_Footer(ItmIndx)) + TotEditQty, 2)
                            ItmIndx = ItmIndx + 1
                        End If
                    End If
                    ' A blank Remarks cell ends the adjustment row, matching the quotation row
                    ' layout.
                    ArrColHdrs(ItmIndx) = ""
                    ItmIndx = ItmIndx + 1
                    TmpLi = New ListViewItem(ArrColHdrs) : TmpLi.Tag = adoQuery.Fields("vchcode").Value & ";" & adoQuery.Fields("series").Value & ";" & adoQuery.Fields("vchtype").Value & ";" : MastList.Items.Add(TmpLi)
                    adoQuery.MoveNext()

                Loop
                ' The inner recordset is closed before the outer one advances, so at most two
                ' recordsets are open at a time.
                adoQuery.Close()
                adotemp.MoveNext()

            Loop
            adotemp.Close()
        End If
        ' This runs on both the build and abort paths. It restores detail view and grid settings,
        ' applies the saved "PurcQuotationdet" list settings and hides the progress bar. It also
        ' leaves reportAbort set to True.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : ApplyListSettings("PurcQuotationdet", MastList) : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
