' Builds the pending sale order adjustment-details report in a ListView. It first queries the
' order lines in vchitemref (method 1) that match the report filters and adds one row per line
' with the ordered quantity. For each such line it then queries the adjustment rows (method 2 or
' 3) that share its refcode and adds one row per adjustment, showing the adjusted quantity and the
' running pending balance. The column layout depends on ReportFilters item 8 (the unit, "All" or a
' single one) and item 9 (whether amounts are shown). Footer totals build up in Throw_Total_Footer
' at the same index as each row value.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport2


    '****************************************************************
    'PENDING ORDER ADJUSTMENT DETAILS
    '****************************************************************

    Public Sub loadSalesOrderParadet1(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tAmt As Double
        Dim addamt As Double
        Dim ln As System.Windows.Forms.ListViewItem
        Dim cnt As Integer
        Dim SearchCode As Long
        Dim sql As String
        Dim ItemGrp As MasterConfig.udtMasterItemGrp
        Dim Rs As ADODB.Recordset
        Dim SQL1 As String

        Dim InsertVoucheCode As Long
        Dim InsertRefNo As Long
        Dim catvalue As String
        ' TQty is the running pending quantity for a single-unit report; Vqty, tAQty and VQtyFt
        ' are the main, alternate and sub pending quantities in "All" mode. RateCalc is the
        ' order's amount per unit, and LastRowAmt is the amount this order last added to the
        ' amount footer.
        Dim TQty As Double
        Dim Vqty As Double
        Dim tAQty As Double
        Dim VQtyFt As Double
        Dim RateCalc As Double
        Dim TotalQtyNum As Double
        Dim LastRowAmt As Double

        ' With RefreshReport checked and a load already done, the list is not rebuilt; only the
        ' flags and progress bar are reset, and the code after the If still runs on the current
        ' list contents.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks that a load has run, so a later call with RefreshReport checked takes the skip
            ' branch above.
            ReportReload = True

            tAmt = 0
            addamt = 0
            LableHading.Text = "Pending Sale Order Statements - Adjustment Details"
            'Init Listview control
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer goes to SalesOrderParadetHead before any row is added; the totals
            ' below add onto whatever the array then holds, and a blank slot counts as zero.
            Call SalesOrderParadetHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call SalesOrderParadetHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            catvalue = ""
            ' Filter item 1 is the item name; it becomes a code under master type 6, then its
            ' parent group code, whose item-group settings are loaded.
            ItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)))

            ' The two voucher-type exclusion lists differ only in type 39, which is excluded only
            ' when the job-work-out transfer quantity flag is off.
            If CompanyFlags.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                sql = " vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                sql = " vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            'Column Width
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)

            ' "All" adds nine quantity columns (order, adjusted and pending for main, alternate
            ' and sub), and any other unit adds three. Row values must land at matching indexes:
            ' with "All" and amounts on, Amount is index 13 and Remarks 14; otherwise Amount is 7
            ' and Remarks 8.
            If ReportFilters.Item(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Pen. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)


            ' Filter positions used for headers: 8 unit, 0 party, 2 MC name, 3 bin name, and 5 and
            ' 6 the date range.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(8) & ""
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
            ' Dates are shown through GreToFy when the company date type is CDT_Gre, and otherwise
            ' as dd-MM-yyyy; rows below use the same choice.
            If AppGlobals.Comp_CompanyDateType = CDT_Gre Then
                Lbl_Header5.Text = "Date From : " & GreToFy(ReportFilters.Item(5)) & " To : " & GreToFy(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If
            If CompanyFlags.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2) & " , Bin Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2)
            End If


            ' Only indexes 0 to 15 are cleared before each row; the highest index the layouts
            ' write is 14.
            Dim orderstmt_data(40) As String

            SearchCode = -1
            InsertVoucheCode = -1
            InsertRefNo = -1
            ' pname reads the master1 column named by filter item 7 for the item (mastertype 6),
            ' and series is the tran1 series code of the row's voucher.
            SQL1 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.Itemcode and m.mastertype=6) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"


            ' Only the four unit values All, Main, Alternate and Sub add a quantity aggregate.
            ' "All" gives the aliases tmqty1, taqty1 and tsqty1; the others give a single tqty1
            ' from their own column.
            If ReportFilters.Item(8) = "All" Then
                SQL1 = SQL1 & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                SQL1 = SQL1 & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                SQL1 = SQL1 & "sum(AltQty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                SQL1 = SQL1 & "sum(SubQty) as tqty1"
            End If
            SQL1 = SQL1 & ",sum(amount) as amt"


            ' Order lines are method 1 rows of the single voucher given by filter item 4, within
            ' the date range, matched to the item, party, MC and bin codes resolved with master
            ' types 6, 2, 11 and 130.
            SQL1 = SQL1 & "  from vchitemref where  method=1 and vchcode=" & ReportFilters.Item(4) & " "
            SQL1 = SQL1 & "  and dated >= " & DateToSql(CDate(ReportFilters.Item(5)), 0, False)
            SQL1 = SQL1 & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(6)), 0, False) & " "
            SQL1 = SQL1 & "   and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)
            SQL1 = SQL1 & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            SQL1 = SQL1 & " and mccode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0)
            SQL1 = SQL1 & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 130, 0) & ""

            ' Grouping includes para1 to para5, so one order line split by those values yields
            ' several rows, each handled separately below.
            SQL1 = SQL1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,para1,para2,para3,para4,para5,partycode order by dated,vchcode,vchno,refcode"
            Rs = New ADODB.Recordset
            Rs = QueryExecutor.RunSqlQueryReturn(SQL1, 1)

            Dim tindex As Integer
            ' tindex starts at 1, so the bar reads tindex / RecordCount * 100; with 4 order rows
            ' it shows 25, 50, 75 and 100.
            tindex = 1

            TQty = 0
            Vqty = 0
            tAQty = 0
            VQtyFt = 0
            RateCalc = 0
            Dim CalcTotalQty_vatqty1 As Double = 0
            Dim CalcTotalQty_vatqty2 As Double = 0
            Dim CalcTotalQty_mainqty As Double = 0
            TotalQtyNum = 0


            While Not Rs.EOF
                ' The method itself sets reportAbort to True at its end, so the flag must be False
                ' on entry for any row to be read.
                If AppGlobals.reportAbort Then Exit While
                PrgressBar.Value = tindex / Rs.RecordCount * 100
                tindex = tindex + 1
                orderstmt_data(0) = ""
                orderstmt_data(1) = ""
                orderstmt_data(2) = ""
                orderstmt_data(3) = ""
                orderstmt_data(4) = ""
                orderstmt_data(5) = ""
                orderstmt_data(6) = ""
                orderstmt_data(7) = ""
                orderstmt_data(8) = ""
                orderstmt_data(9) = ""
                orderstmt_data(10) = ""
                orderstmt_data(11) = ""
                orderstmt_data(12) = ""
                orderstmt_data(13) = ""
                orderstmt_data(14) = ""
                orderstmt_data(15) = ""
                cnt = 0
                ' The running balances reset for each order row, so each order's pending quantity
                ' starts from its own ordered quantity.
                TQty = 0
                Vqty = 0
                tAQty = 0
                VQtyFt = 0
                RateCalc = 0

                If AppGlobals.Comp_CompanyDateType = CDT_Gre Then
                    orderstmt_data(cnt) = GreToFy(Rs.Fields("dated").Value)
                Else
                    orderstmt_data(cnt) = Format(CDate(Rs.Fields("dated").Value), "dd-MM-yyyy")
                End If

                cnt = cnt + 1
                orderstmt_data(cnt) = Trim(Rs.Fields("refno").Value)
                cnt = cnt + 1

                orderstmt_data(cnt) = Rs.Fields("pname").Value
                cnt = cnt + 1

                orderstmt_data(cnt) = Trim(Rs.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(Rs.Fields("vchtype").Value)

                cnt = cnt + 1

                ' In "All" mode the order row fills only the order columns at indexes 4, 7 and 10
                ' and leaves the adjusted and pending columns blank; the footer at each of those
                ' indexes sums ordered quantities.
                If ReportFilters.Item(8) = "All" Then

                    orderstmt_data(cnt) = NumFormat(Rs.Fields("tmqty1").Value, 2)
                    ' Footer slots are kept as formatted strings, so each one is seeded with 0
                    ' when blank and read back with CDbl before adding.
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs.Fields("tmqty1").Value), 2)
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1


                    orderstmt_data(cnt) = NumFormat(Rs.Fields("taqty1").Value, 2)


                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs.Fields("taqty1").Value), 2)
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1


                    orderstmt_data(cnt) = NumFormat(Rs.Fields("tsqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs.Fields("tsqty1").Value), 2)
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1

                    tAmt = Rs.Fields("amt").Value

                    ' The three balances start at the ordered quantities and are reduced by each
                    ' adjustment row below.
                    Vqty = Rs.Fields("tmqty1").Value
                    tAQty = Rs.Fields("taqty1").Value
                    VQtyFt = Rs.Fields("tsqty1").Value
                    ' The rate comes from the main quantity only, e.g. amount 500 over main
                    ' quantity 50 gives 10. A zero quantity gives a Double division result of
                    ' Infinity or NaN, not an exception.
                    RateCalc = tAmt / Vqty
                Else

                    orderstmt_data(cnt) = NumFormat(Rs.Fields("tqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                        Throw_Total_Footer(cnt) = 0
                    End If
                    Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs.Fields("tqty1").Value), 2)
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1
                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1


                    tAmt = Rs.Fields("amt").Value

                    TQty = Rs.Fields("tqty1").Value
                    RateCalc = tAmt / TQty
                End If


                ' LastRowAmt records what this order put into the amount footer. Each adjustment
                ' row later subtracts it and adds its own amount, so an order ends up adding only
                ' its latest pending value to the total.
                LastRowAmt = Math.Abs(tAmt)
                If ReportFilters.Item(9) = "Y" Then
                    ' Negative amounts are shown and totalled as positive values.
                    If tAmt < 0 Then
                        orderstmt_data(cnt) = NumFormat(tAmt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + (tAmt * -1), 2)
                        cnt = cnt + 1
                    Else
                        orderstmt_data(cnt) = NumFormat(tAmt, 2)

                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + tAmt, 2)
                        cnt = cnt + 1
                    End If

                End If

                ' Remarks is left empty on every row.
                orderstmt_data(cnt) = ""
                cnt = cnt + 1

                ln = New ListViewItem(orderstmt_data)
                ' The tag packs vchcode, series code and vchtype, each followed by a semicolon.
                ln.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("series").Value & ";" & Rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(ln)

                ' The adjustment query negates the sums with *-1, so a stored -20 is shown as 20
                ' and subtracted as 20 from the pending balance.
                SQL1 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.Itemcode and m.mastertype=6) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"


                If ReportFilters.Item(8) = "All" Then
                    SQL1 = SQL1 & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters.Item(8) = "Main" Then
                    SQL1 = SQL1 & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Alternate" Then
                    SQL1 = SQL1 & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Sub" Then
                    SQL1 = SQL1 & "sum(SubQty)*-1 as tqty1"
                End If


                ' Adjustments match only on refcode and the date range, not on item, party, MC or
                ' bin. If two order rows share a refcode, the same adjustments are listed under
                ' each of them.
                SQL1 = SQL1 & "  from vchitemref where    method in (2,3) and refcode=" & Rs.Fields("refcode").Value & " "
                SQL1 = SQL1 & " and dated >= " & DateToSql(CDate(ReportFilters.Item(5)), 0, False)
                SQL1 = SQL1 & "  and dated <= " & DateToSql(CDate(ReportFilters.Item(6)), 0, False) & " "
                SQL1 = SQL1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
                Dim Rs1 As ADODB.Recordset
                Rs1 = New ADODB.Recordset
                Rs1 = QueryExecutor.RunSqlQueryReturn(SQL1, 1)
                ' Each adjustment row leaves the order columns blank and fills the adjusted and
                ' pending columns, using the index layout of the order row.
                While Not Rs1.EOF
                    orderstmt_data(0) = ""
                    orderstmt_data(1) = ""
                    orderstmt_data(2) = ""
                    orderstmt_data(3) = ""
                    orderstmt_data(4) = ""
                    orderstmt_data(5) = ""
                    orderstmt_data(6) = ""
                    orderstmt_data(7) = ""
                    orderstmt_data(8) = ""
                    orderstmt_data(9) = ""
                    orderstmt_data(10) = ""
                    orderstmt_data(11) = ""
                    orderstmt_data(12) = ""
                    orderstmt_data(13) = ""
                    orderstmt_data(14) = ""
                    orderstmt_data(15) = ""

                    cnt = 0
                    If AppGlobals.Comp_CompanyDateType = CDT_Gre Then
                        orderstmt_data(cnt) = GreToFy(Rs1.Fields("dated").Value)
                    Else
                        orderstmt_data(cnt) = Format(CDate(Rs1.Fields("dated").Value), "dd-MM-yyyy")
                    End If

                    cnt = cnt + 1
                    orderstmt_data(cnt) = Trim(Rs1.Fields("refno").Value)
                    cnt = cnt + 1
                    orderstmt_data(cnt) = Rs1.Fields("pname").Value
                    cnt = cnt + 1


                    orderstmt_data(cnt) = Trim(Rs1.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(Rs1.Fields("vchtype").Value)
                    cnt = cnt + 1

                    If ReportFilters.Item(8) = "All" Then
                        orderstmt_data(cnt) = ""
                        cnt = cnt + 1
                        orderstmt_data(cnt) = NumFormat(Rs1.Fields("tmqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs1.Fields("tmqty1").Value), 2)
                        cnt = cnt + 1
                        ' Pending main quantity after this adjustment: ordered 50, then adjusted
                        ' 20, gives 30, and a further 10 gives 20.
                        Vqty = Vqty - Rs1.Fields("tmqty1").Value
                        orderstmt_data(cnt) = NumFormat(Vqty, 2)
                        cnt = cnt + 1


                        orderstmt_data(cnt) = ""
                        cnt = cnt + 1
                        orderstmt_data(cnt) = NumFormat(Rs1.Fields("taqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs1.Fields("taqty1").Value), 2)
                        cnt = cnt + 1
                        tAQty = tAQty - Rs1.Fields("taqty1").Value

                        orderstmt_data(cnt) = NumFormat(tAQty, 2)
                        cnt = cnt + 1
                        orderstmt_data(cnt) = ""
                        cnt = cnt + 1

                        orderstmt_data(cnt) = NumFormat(Rs1.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs1.Fields("tsqty1").Value), 2)
                        cnt = cnt + 1
                        VQtyFt = VQtyFt - Rs1.Fields("tsqty1").Value
                        orderstmt_data(cnt) = NumFormat(VQtyFt, 2)
                        cnt = cnt + 1

                        ' The row amount is the value still pending after this adjustment: rate 10
                        ' times a pending 30 gives 300.
                        TotalQtyNum = RateCalc * Vqty

                    Else


                        orderstmt_data(cnt) = ""
                        cnt = cnt + 1


                        orderstmt_data(cnt) = NumFormat(Rs1.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + CDbl(Rs1.Fields("tqty1").Value), 2)
                        cnt = cnt + 1
                        TQty = TQty - Rs1.Fields("tqty1").Value
                        orderstmt_data(cnt) = NumFormat(TQty, 2)
                        cnt = cnt + 1
                        ' For a single unit, the pending value is RateCalc times the pending
                        ' quantity in that unit.
                        TotalQtyNum = RateCalc * TQty

                    End If

                    If ReportFilters.Item(9) = "Y" Then
                        If TotalQtyNum < 0 Then
                            orderstmt_data(cnt) = NumFormat(TotalQtyNum * -1, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            ' The footer gains the new amount and loses the previous one for this
                            ' order: with 500 already added, a pending 300 adds 300 - 500, leaving
                            ' a net 300 for the order.
                            Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + (TotalQtyNum * -1) - LastRowAmt, 2)
                            LastRowAmt = TotalQtyNum * -1
                            cnt = cnt + 1

                        Else
                            orderstmt_data(cnt) = NumFormat(TotalQtyNum, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If
                            ' Same replacement as above for a non-negative amount; LastRowAmt then
                            ' holds this row's value for the next adjustment.
                            Throw_Total_Footer(cnt) = NumFormat(CDbl(Throw_Total_Footer(cnt)) + TotalQtyNum - LastRowAmt, 2)
                            LastRowAmt = TotalQtyNum
                            cnt = cnt + 1

                        End If

                    End If

                    orderstmt_data(cnt) = ""
                    cnt = cnt + 1

                    ln = New ListViewItem(orderstmt_data)
                    ln.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"

                    MastList.Items.Add(ln)
                    Rs1.MoveNext()
                End While
                ' Each order's adjustment recordset is closed before moving on to the next order
                ' row; Rs is closed after the loop, including when an abort exits it early.
                Rs1.Close()
                Rs.MoveNext()
            End While
            Rs.Close()
        End If

        'session
        MastList.View = View.Details '  Set View property to report
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The list is passed to AddSessionVariant under the name SalesOrderParadet1.
        AddSessionVariant("SalesOrderParadet1", MastList)

        ' Both paths end with reportAbort and tmpentercnt set to True and the progress bar hidden;
        ' DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
