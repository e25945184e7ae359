' Loads the purchase return register into a ListView. It builds the columns from the report
' filters, runs one SQL query over type-10 vouchers in the chosen date range, and adds one row per
' voucher, or per item line in item mode. It can also add cancelled and other-info rows. Each row
' is filled left to right into a string array through a moving column cursor, so the order of
' cells must match the order of columns built at the start. Numeric cells are also summed into the
' caller's footer array by column position.
Imports ADODB

Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by fixed index: 0 is the account mode, 1 and 2 are the group or
    ''' account names, 3 and 4 the sales type, 5 the series name, 6 and 7 the date range, and 9 to
    ''' 18 Y/N switches. Throw_Total_Footer is changed in place. Each numeric column's slot keeps a
    ''' formatted running total that is parsed back with CDbl before every addition, so FormatAmount
    ''' output must stay readable by CDbl. ReportReload is set True once a load starts.
    ''' </summary>
    Public Sub loadPurchaseReturnRegister(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim Rsmain As ADODB.Recordset
        Dim SqlStr As String
        ' Holds the cell texts of the row being built. Its index equals the ListView column
        ' position, and CurOrder advances through it.
        Dim Header_Value() As String

        Dim ListItm As ListViewItem
        ' Holds the voucher's OtherAmt, the sum of taxable, IGST, CGST and SGST from gstsummary.
        ' It is added to GrandTotal to give the last tax column.
        Dim saleincometot As Double

        ' Column cursor. Every filled or skipped cell must advance it by one, or every later cell
        ' lands under the wrong header.
        Dim CurOrder As Double

        Dim RsItem As ADODB.Recordset
        Dim ItemStr As String

        Dim RsOTran As ADODB.Recordset
        Dim OTranStr As String

        Dim tmpamount As Double

        ' Voucher code of the last item row written in grouped item mode. It decides whether an
        ' item row starts a new voucher block.
        Dim lastvch As Double

        Dim ApprovalValue As String


        ' Handles a call made while the refresh box is checked and a load has already begun. In
        ' that case the call only sets the flags the row loop polls and loads nothing. Because the
        ' operator is And, both conditions are always evaluated.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets reportAbort so that a load still inside the Do While loop leaves at its next
            ' voucher, closing Rsmain before it exits.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True

            PrgressBar.Visible = False

            ' Lets pending window messages run, so the hidden progress bar repaints at once.
            Application.DoEvents()
        Else

            ' Marks that a load is in progress. A later call with RefreshReport checked takes the
            ' abort branch above.
            ReportReload = True

            LableHading.Text = "Purchase Return Register"

            ' Removes the rows and columns of any earlier report. The column set depends on the
            ' filters, so it is rebuilt on every load.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Receives the four header labels, the four footer labels and the footer total array
            ' before the columns are laid out.
            Call StockValuationReport.AccReportHd(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The string is converted to a Double sentinel. The first item line is compared
            ' against it, and that comparison starts the first voucher block.
            lastvch = "99999999999.99"
            CurOrder = 0


            ' Date, Vch No and Party Name always take positions 0 to 2. Every row writer relies on
            ' this.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 320, HorizontalAlignment.Left)

            ' A single ID column is added when filter 9 is Y. Its header is "GST No." unless the
            ' company GST type is VAT, in which case it is "TRN/TIN No.". The SQL picks field t10
            ' or t7 on the same test.
            If StockValuationReport.ReportOptions.Comp_GSTType <> "VAT" Then
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            Else
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
                End If
            End If

            ' Filter 10 adds the mobile number column right after the optional ID column.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            End If

            ' Purchase Return Type and Bill Amount always follow the optional ID and mobile
            ' columns. Bill Amount is the first column that gets a footer total.
            MastList.Columns.Add("Purchase Return Type", 150, HorizontalAlignment.Left)

            MastList.Columns.Add("Bill Amount", 120, HorizontalAlignment.Right)

            ' Item mode (filter 12) adds four item columns before any tax columns. The row writers
            ' put item name, material centre, quantity and rate in this same order.
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
            End If

            ' Filter 11 adds the tax columns. Outside India there are three; for India there are
            ' five.
            If ReportFilters(11) = "Y" Then

                ' Non-India layout. Taxable, Tax and Other amounts are later filled from
                ' TotalTaxableAmt, TotalSgstAmt and GrandTotal plus OtherAmt.
                If StockValuationReport.ReportOptions.Comp_Country <> "India" Then
                    MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                    MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                Else
                    ' India layout: taxable, IGST, CGST, one state-level column and Other.
                    MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)

                    MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)

                    ' Only the header changes between UTGST and SGST. Both cases are filled from
                    ' TotalSgstAmt.
                    If StockValuationReport.ReportOptions.Comp_UTState Then
                        MastList.Columns.Add("UTGST Amt", 100, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                    End If

                    MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                End If


            End If

            ' Filter 13 adds the account columns. The first and second pairs show the first
            ' account, and the sum, of tran2 lines under parent group 122 and parent group 118.
            If ReportFilters(13) = "Y" Then

                MastList.Columns.Add("Purchase Return Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Purchase Return Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
            End If

            ' Detail view with grid lines and full-row selection is needed for the multi-column
            ' register layout.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called once every column exists, so it applies to the final column set for this
            ' report key.
            Call StockValuationReport.SetReportColWidth("PurchaseReturnRegister", MastList)

            ' Creates slots 0 to 23. The widest layout uses 20 columns (3 + 1 + 1 + 2 + 4 + 5 +
            ' 4), so the cursor stays in range.
            ReDim Header_Value(23)
            saleincometot = 0

            ApprovalValue = "1"

            ' When filter 18 is Y, ApprovalValue becomes the two-value list "1,1001". Otherwise it
            ' is "1".
            If ReportFilters(18) = "Y" Then    'Approval Chk
                ApprovalValue = "1,1001"
            End If

            ' Called again after the column layout and before the header labels are filled from
            ' the filters below.
            Call StockValuationReport.AccReportHd(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header 2 describes the account selection. The GROUP text uses filter 1, while the
            ' SQL for GROUP uses filter 2. An unknown mode leaves the label as set by AccReportHd.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If

            ' Header 3 shows the single sales type only in ONE mode. Any other value prints "All".
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters(5)

            ' Dates show through Get_Date_AD when the company date type equals DateFormatTag.
            ' Otherwise they print as dd-MM-yyyy. Each row's Date cell uses the same test, so
            ' headers and rows agree.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & StockValuationReport.Get_Date_AD(ReportFilters(6)) & " To : " & StockValuationReport.Get_Date_AD(ReportFilters(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If


            ' An inner query returns one row per voucher with derived fields. The outer query adds
            ' OtherAmt as the sum of the four gstsummary totals and sorts the result. If any of
            ' those four sums is NULL, OtherAmt is NULL too, and saleincometot then stays 0.
            SqlStr = "select *,(TotalTaxableAmt+TotalIgstAmt+TotalCgstAmt+TotalSgstAmt) as OtherAmt from (select dated,vchno,vchcode,amount as GrandTotal,seriescode,Cancelled,v40 as vchaproval,ApprovalStatus as vchaproval1,"
            ' seriescode1 is the series name. The plain seriescode column is kept and later put
            ' into each row's Tag.
            SqlStr = SqlStr & "(select name from master1 where code in (tran1.seriescode)) as seriescode1,"
            SqlStr = SqlStr & "(select Name from master1 where code in (tran1.v1)) as AccountName ,"

            ' First account, by TOP 1, among the voucher's tran2 lines of trantype 0 whose master
            ' has parent group 122. It is NULL when no such line exists.
            SqlStr = SqlStr & "(select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran1.vchcode and t1.trantype=0  )) as salesaccount,"
            ' Sum of v3 over the same trantype-0 lines under parent group 122. It fills the second
            ' account column and is added to that column's footer total.
            SqlStr = SqlStr & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as salesamt,"

            ' Same pair of lookups for parent group 118. They fill the third and fourth account
            ' columns.
            SqlStr = SqlStr & "(select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode and t1.trantype=0  )) as taxaccount,"
            SqlStr = SqlStr & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as taxamount,"

            ' SalePurType is the master name of tran1.v3. It is written to the type column without
            ' a null check.
            SqlStr = SqlStr & "(select name from master1 where code in (tran1.v3)) as SalePurType ,"

            ' The ID column value comes from master field t10, or from t7 for VAT companies. This
            ' matches the header chosen for the column.
            If StockValuationReport.ReportOptions.Comp_GSTType <> "VAT" Then
                SqlStr = SqlStr & "(select t10 from master1 where code in (tran1.v1)) as GstNo,"
            Else
                SqlStr = SqlStr & "(select t7 from master1 where code in (tran1.v1)) as GstNo,"
            End If

            ' MobileNo is always selected but is shown only when filter 10 is Y and shipping info
            ' is off.
            SqlStr = SqlStr & "(select t18 from master1 where code in (tran1.v1)) as MobileNo,"


            ' The BillSettlement columns are selected only when filter 15 is Y. Every read of
            ' PartyBillShip, gsttinBillShip or mobilenoBillShip sits under the same test, because
            ' the field is missing otherwise.
            If ReportFilters(15) = "Y" Then ''With Shipping Info
                SqlStr = SqlStr & " (select partyname from BillSettlement where vchcode=tran1.vchcode) as PartyBillShip, "
                SqlStr = SqlStr & " (select add1 from BillSettlement where vchcode=tran1.vchcode) as add1BillShip, "
                SqlStr = SqlStr & " (select add2 from BillSettlement where vchcode=tran1.vchcode) as add2BillShip, "
                SqlStr = SqlStr & " (select add3 from BillSettlement where vchcode=tran1.vchcode) as add3BillShip, "
                SqlStr = SqlStr & " (select add4 from BillSettlement where vchcode=tran1.vchcode) as add4BillShip, "
                SqlStr = SqlStr & " (select name from master1 where code in(select statename from BillSettlement where vchcode=tran1.vchcode)) as statenameBillShip, "
                SqlStr = SqlStr & " (select statecode from BillSettlement where vchcode=tran1.vchcode) as statecodeBillShip, "
                SqlStr = SqlStr & " (select mobileno from BillSettlement where vchcode=tran1.vchcode) as mobilenoBillShip, "
                SqlStr = SqlStr & " (select emailid from BillSettlement where vchcode=tran1.vchcode) as emailidBillShip, "
                SqlStr = SqlStr & " (select itpan from BillSettlement where vchcode=tran1.vchcode) as itpanBillShip, "
                SqlStr = SqlStr & " (select gsttin from BillSettlement where vchcode=tran1.vchcode) as gsttinBillShip, "
                SqlStr = SqlStr & " (select aadharno from BillSettlement where vchcode=tran1.vchcode) as aadharnoBillShip, "

            End If

            ' Per-voucher sums from gstsummary. The tax cells show them with their sign flipped
            ' through NegDbAmount.
            SqlStr = SqlStr & "(select sum(taxamt) from gstsummary where vchcode=tran1.vchcode) as TotalTaxableAmt  ,"
            SqlStr = SqlStr & "(select sum(igstamt) from gstsummary where vchcode=tran1.vchcode) as TotalIgstAmt ,"
            SqlStr = SqlStr & "(select sum(cgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalCgstAmt ,"
            SqlStr = SqlStr & "(select  sum(sgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalSgstAmt ,"

            ' OtherAmt5 sums v3 over trantype-2 lines. It ends the select list, so it carries no
            ' trailing comma.
            SqlStr = SqlStr & "(select sum(t.v3) from tran2 as t  where t.trantype=2 and t.vchcode=tran1.vchcode) as OtherAmt5 "

            ' The inner query reads only voucher type 10. Every following condition is appended
            ' with " and ".
            SqlStr = SqlStr & "   from tran1 where vchtype=10   "

            ' only approve vouchers show not unapprove vouchers

            If ReportFilters(18) <> "Y" Then    'Approval Chk
                ' Keeps rows where ApprovalStatus is 0 or v40 is nonzero. With filter 18 on, this
                ' filter is dropped, and the rows it would have removed (v40 = 0 and
                ' ApprovalStatus <> 0) are painted maroon later.
                SqlStr = SqlStr & " and ( ApprovalStatus = 0 or v40 <> 0 )"
            End If
            ' Cancelled vouchers are excluded only when filter 17 is exactly "N". Any other value
            ' keeps them, and they are then shown as "Cancelled" rows.
            If ReportFilters(17) = "N" Then
                SqlStr = SqlStr & " and Cancelled = 0 "
            End If

            ' The literal "--All Series--" means no series condition. Any other name is turned
            ' into a code through MasterSeriesName2Code with type 10.
            If ReportFilters(5) = "--All Series--" Then
                SqlStr = SqlStr & ""
            Else
                SqlStr = SqlStr & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If


            ' The account mode adds a v1 condition. Each mode except GROUP-less ALL also adds the
            ' optional sales type condition on v3 when filter 3 is ONE.
            If ReportFilters(0) = "ONE" Then
                ' The single account name in filter 2 becomes its master code through
                ' MasterName2Code with type 2.
                SqlStr = SqlStr & " and v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"

                If ReportFilters(3) = "ONE" Then
                    SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If

            ElseIf ReportFilters(0) = "ALL" Then
                ' ALL adds no v1 condition, only the optional sales type filter.
                If ReportFilters(3) = "ONE" Then
                    SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The helper's code list is followed directly by -1. If it returns nothing the
                ' condition reads "in (-1)". Otherwise its text must end with a comma.
                SqlStr = SqlStr & " and v1 in (" & StockValuationReport.GetAcGrpOrHdGrpCodeStr(ReportFilters(2), False) & "-1)"
                If ReportFilters(3) = "ONE" Then
                    SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED uses the code list already stored in TempSelectedAccount. It must be
                ' non-empty for the IN list to parse.
                SqlStr = SqlStr & " and v1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
                If ReportFilters(3) = "ONE" Then
                    SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters(0) = "CATEGORY" Then

                ' CATEGORY matches accounts linked in mastercategory to the category code of
                ' filter 2, found through MasterName2Code with type 101.
                SqlStr = SqlStr & " and v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"

                If ReportFilters(3) = "ONE" Then
                    SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If

            End If

            ' Both ends of the date range are inclusive. Filters 6 and 7 must be convertible by
            ' CDate, or the load fails here.
            SqlStr = SqlStr & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False)
            SqlStr = SqlStr & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False)
            SqlStr = SqlStr & "  "

            ' Sorting by date, voucher number and voucher code gives a stable order, so the
            ' voucher rows come out in date order.
            SqlStr = SqlStr & " ) as m order by dated,vchno,vchcode"

            Rsmain = New ADODB.Recordset
            ' The Recordset created on the line above is replaced by the one that
            ' RunSqlQueryReturn returns.
            Rsmain = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            ' The counter is not declared in this method. It is reset to 1 on each load so the
            ' progress bar restarts.
            ProgressCounter = 1

            ' When the query returns no rows, the loop is skipped, the list keeps only its
            ' headers, and the end-of-load steps still run.
            If Rsmain.RecordCount > 0 Then

                Do While Not Rsmain.EOF
                    ' Checked once per voucher. If reportAbort is already True when a load starts,
                    ' the loop leaves on the first record and the progress bar stays visible.
                    If StockValuationReport.ReportOptions.reportAbort = True Then
                        Rsmain.Close()
                        Exit Sub
                    End If

                    ' The value is the percentage of vouchers begun. With 4 vouchers the bar shows
                    ' 25, 50, 75 and 100, because the counter starts at 1.
                    PrgressBar.Value = ((ProgressCounter / Rsmain.RecordCount) * 100)

                    ProgressCounter = ProgressCounter + 1

                    ' Clears the row buffer for each voucher, so a shorter row never shows cells
                    ' left over from a longer one.
                    Header_Value(0) = ""
                    Header_Value(1) = ""
                    Header_Value(2) = ""
                    Header_Value(3) = ""
                    Header_Value(4) = ""
                    Header_Value(5) = ""
                    Header_Value(6) = ""
                    Header_Value(7) = ""
                    Header_Value(8) = ""
                    Header_Value(9) = ""
                    Header_Value(10) = ""
                    Header_Value(11) = ""
                    Header_Value(12) = ""
                    Header_Value(13) = ""
                    Header_Value(14) = ""
                    Header_Value(15) = ""
                    Header_Value(16) = ""
                    Header_Value(17) = ""
                    Header_Value(18) = ""
                    Header_Value(19) = ""
                    Header_Value(20) = ""
                    Header_Value(21) = ""
                    Header_Value(22) = ""

                    ''solditems start


                    If ReportFilters(12) = "Y" Then
                        ' Item lines are read per voucher. Only item lines (trantype 1) with a
                        ' material centre (mastercode2 > 0) count as items.
                        ItemStr = " "
                        'item details
                        ItemStr = ItemStr & "select vchcode,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre "

                        ItemStr = ItemStr & ",(select name from master1 where code=tran2.mastercode1) as ItemName "
                        ItemStr = ItemStr & ",v145 * -1  as qty,v2 as price "

                        ' Only type-10 lines of this voucher are read. The voucher code is put
                        ' into the SQL text directly. Quantity is v145 negated: v145 = 5 gives qty
                        ' -5.
                        ItemStr = ItemStr & " from tran2 where vchtype=" & 10 & " and mastercode2 > 0 and trantype=1 and vchcode=" & Rsmain("vchcode").Value & " "

                        RsItem = New ADODB.Recordset
                        RsItem = AppGlobals.QueryExecutor.RunSqlQueryReturn(ItemStr, 1)


                        ' Item rows are written only for vouchers that are not cancelled and have
                        ' at least one qualifying line. A voucher with no such lines gets no row
                        ' at all in item mode.
                        If RsItem.RecordCount > 0 And Rsmain.Fields("Cancelled").Value = 0 Then

                            Do While Not RsItem.EOF


                                ' Each item row starts from an empty buffer. In grouped mode the
                                ' skipped voucher columns must be blank, not copies of the
                                ' previous row.
                                Header_Value(0) = ""
                                Header_Value(1) = ""
                                Header_Value(2) = ""
                                Header_Value(3) = ""
                                Header_Value(4) = ""
                                Header_Value(5) = ""
                                Header_Value(6) = ""
                                Header_Value(7) = ""
                                Header_Value(8) = ""
                                Header_Value(9) = ""
                                Header_Value(10) = ""
                                Header_Value(11) = ""
                                Header_Value(12) = ""
                                Header_Value(13) = ""
                                Header_Value(14) = ""
                                Header_Value(15) = ""
                                Header_Value(16) = ""
                                Header_Value(17) = ""
                                Header_Value(18) = ""
                                Header_Value(19) = ""
                                Header_Value(20) = ""
                                Header_Value(21) = ""
                                Header_Value(22) = ""


                                ' Filter 16 Y repeats the full voucher data on every item row.
                                ' Otherwise only a voucher's first item row carries it.
                                If ReportFilters(16) = "Y" Then
                                    ' The cursor restarts at column 0 for each item row.
                                    CurOrder = 0


                                    saleincometot = 0

                                    ' FormatAmount rounds OtherAmt to the currency decimals. The
                                    ' result is converted back to a Double for the sums below.
                                    If Not IsDBNull(Rsmain("OtherAmt").Value) Then
                                        saleincometot = NumberToWords.FormatAmount(Rsmain("OtherAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If

                                    'Date
                                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                        Header_Value(CurOrder) = StockValuationReport.Get_Date_AD(Rsmain("dated").Value)
                                    Else
                                        Header_Value(CurOrder) = Format(Rsmain("dated").Value, "dd-MM-yyyy")
                                    End If

                                    CurOrder = CurOrder + 1

                                    ' vchno
                                    Header_Value(CurOrder) = Trim$(Rsmain("VchNo").Value)

                                    CurOrder = CurOrder + 1


                                    ' With shipping info on, the party cell shows the
                                    ' BillSettlement party name instead of the account name. A
                                    ' null leaves the cell blank, but the cursor still moves on.
                                    If ReportFilters(15) = "Y" Then
                                        If Not IsDBNull(Rsmain("PartyBillShip").Value) Then
                                            Header_Value(CurOrder) = Rsmain("PartyBillShip").Value
                                        End If

                                        CurOrder = CurOrder + 1
                                    Else
                                        If Not IsDBNull(Rsmain("AccountName").Value) Then
                                            Header_Value(CurOrder) = Rsmain("AccountName").Value
                                        End If

                                        CurOrder = CurOrder + 1
                                    End If


                                    ' Gst No.
                                    If ReportFilters(9) = "Y" Then

                                        ' The ID cell uses the shipping GSTIN when shipping info
                                        ' is on, otherwise the master GST or TRN value.
                                        If ReportFilters(15) = "Y" Then
                                            If Not IsDBNull(Rsmain("gsttinBillShip").Value) Then
                                                Header_Value(CurOrder) = Rsmain("gsttinBillShip").Value
                                            End If

                                            CurOrder = CurOrder + 1
                                        Else

                                            If Not IsDBNull(Rsmain("GstNo").Value) Then
                                                Header_Value(CurOrder) = Rsmain("GstNo").Value
                                            End If

                                            CurOrder = CurOrder + 1

                                        End If

                                    End If

                                    ' The mobile cell follows the same shipping-or-master choice.
                                    ' The cursor advances even when the value is null.
                                    If ReportFilters(10) = "Y" Then
                                        If ReportFilters(15) = "Y" Then
                                            If Not IsDBNull(Rsmain("mobilenoBillShip").Value) Then
                                                Header_Value(CurOrder) = Rsmain("mobilenoBillShip").Value
                                            End If

                                            CurOrder = CurOrder + 1
                                        Else
                                            If Not IsDBNull(Rsmain("MobileNo").Value) Then
                                                Header_Value(CurOrder) = Rsmain("MobileNo").Value
                                            End If

                                            CurOrder = CurOrder + 1
                                        End If
                                    End If

                                    'slptype
                                    Header_Value(CurOrder) = Rsmain("SalePurType").Value

                                    CurOrder = CurOrder + 1

                                    ' The bill amount always uses 2 decimals, whatever the
                                    ' currency setting.
                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("GrandTotal").Value, 2)

                                    ' A blank footer slot is seeded with 0 so CDbl can parse it.
                                    ' For example, "" becomes 0, then 0 + 1180 is stored as the
                                    ' formatted 1180.00.
                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("GrandTotal").Value), 2)

                                    CurOrder = CurOrder + 1

                                    ' The item name and material centre come from the item
                                    ' recordset. They fill the four item columns together with qty
                                    ' and rate.
                                    Header_Value(CurOrder) = RsItem("ItemName").Value

                                    CurOrder = CurOrder + 1

                                    Header_Value(CurOrder) = RsItem("MaterialCentre").Value

                                    CurOrder = CurOrder + 1

                                    'Qty
                                    If RsItem("qty").Value < 0 Then

                                        Header_Value(CurOrder) = NumberToWords.FormatAmount((RsItem("qty").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                            Throw_Total_Footer(CurOrder) = 0
                                        End If

                                        Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("qty").Value * -1), 2)

                                        CurOrder = CurOrder + 1
                                    Else

                                        Header_Value(CurOrder) = NumberToWords.FormatAmount(RsItem("qty").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                            Throw_Total_Footer(CurOrder) = 0
                                        End If

                                        Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("qty").Value), 2)

                                        CurOrder = CurOrder + 1
                                    End If


                                    'price
                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(RsItem("price").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("price").Value), 2)

                                    CurOrder = CurOrder + 1

                                    ' tmpamount is reset before each tax block. Without the tax
                                    ' columns it is not used.
                                    If ReportFilters(11) = "Y" Then

                                        tmpamount = 0

                                        If StockValuationReport.ReportOptions.Comp_Country <> "India" Then

                                            ' NegDbAmount turns a null into 0 and flips the sign.
                                            ' A TotalTaxableAmt of -1000 is shown and totalled as
                                            ' 1000.
                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                            CurOrder = CurOrder + 1

                                            ' In the three-column layout the Tax Amt cell holds
                                            ' the sign-flipped TotalSgstAmt.
                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                            CurOrder = CurOrder + 1

                                            ' The last tax column is GrandTotal plus OtherAmt. For
                                            ' example, 1180 with an OtherAmt of -1180 gives 0, and
                                            ' 500 with -450 gives 50.
                                            tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                            ' Only a negative tmpamount is rounded to the currency
                                            ' decimals before display. A positive one goes
                                            ' straight to the formatted cell.
                                            If tmpamount < 0 Then
                                                tmpamount = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                            CurOrder = CurOrder + 1

                                        Else


                                            ' The India layout writes taxable, IGST, CGST, then
                                            ' SGST into whichever state column header was added,
                                            ' then the combined other amount.
                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                            CurOrder = CurOrder + 1

                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalIgstAmt").Value), 2)

                                            CurOrder = CurOrder + 1

                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalCgstAmt").Value), 2)

                                            CurOrder = CurOrder + 1


                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                            CurOrder = CurOrder + 1

                                            tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                            If tmpamount < 0 Then
                                                tmpamount = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                            CurOrder = CurOrder + 1

                                        End If

                                    End If


                                    ' Account cells are written even when the lookup is null, as
                                    ' blanks. This keeps the four account columns aligned.
                                    If ReportFilters(13) = "Y" Then

                                        If Not IsDBNull(Rsmain("salesaccount").Value) Then
                                            Header_Value(CurOrder) = Rsmain("salesaccount").Value

                                            CurOrder = CurOrder + 1
                                        Else

                                            Header_Value(CurOrder) = ""

                                            CurOrder = CurOrder + 1
                                        End If

                                        If Not IsDBNull(Rsmain("salesamt").Value) Then
                                            ' Only the non-null amount columns add to the footer.
                                            ' A null leaves that column's total unchanged.
                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("salesamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("salesamt").Value), 2)

                                            CurOrder = CurOrder + 1
                                        Else

                                            Header_Value(CurOrder) = ""

                                            CurOrder = CurOrder + 1
                                        End If

                                        If Not IsDBNull(Rsmain("taxaccount").Value) Then
                                            Header_Value(CurOrder) = Rsmain("taxaccount").Value

                                            CurOrder = CurOrder + 1
                                        Else

                                            Header_Value(CurOrder) = ""

                                            CurOrder = CurOrder + 1
                                        End If


                                        If Not IsDBNull(Rsmain("taxamount").Value) Then
                                            Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("taxamount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                Throw_Total_Footer(CurOrder) = 0
                                            End If

                                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("taxamount").Value), 2)

                                            CurOrder = CurOrder + 1
                                        Else

                                            Header_Value(CurOrder) = ""

                                            CurOrder = CurOrder + 1
                                        End If


                                    End If

                                    ' The row uses all 24 buffer slots. Only as many show as the
                                    ' ListView has columns.
                                    ListItm = New ListViewItem(Header_Value)
                                    ' The Tag keeps the voucher code and the series code, each
                                    ' followed by a semicolon. Other-info rows get no Tag.
                                    ListItm.Tag = Rsmain.Fields("Vchcode").Value & ";" & Rsmain.Fields("seriescode").Value & ";"

                                    ' Maroon marks, when approval rows are included, vouchers with
                                    ' v40 = 0 and ApprovalStatus nonzero. Those are the rows the
                                    ' approval filter would otherwise have dropped.
                                    If ReportFilters(18) = "Y" And Rsmain.Fields("vchaproval").Value = 0 And Rsmain.Fields("vchaproval1").Value <> 0 Then
                                        ListItm.ForeColor = Color.Maroon
                                    End If

                                    MastList.Items.Add(ListItm)

                                Else

                                    ' Grouped item mode. The first item row of a voucher carries
                                    ' the voucher columns, and later rows of the same voucher
                                    ' leave them blank.
                                    CurOrder = 0

                                    ' A different voucher code starts a new block. If voucher 501
                                    ' has items A and B, row A shows the date, number, party and
                                    ' bill amount, and row B does not.
                                    If lastvch <> RsItem.Fields("Vchcode").Value Then

                                        ' saleincometot is recomputed only on a block's first row.
                                        ' That is the only row where the tax columns use it.
                                        saleincometot = 0

                                        If Not IsDBNull(Rsmain("OtherAmt").Value) Then
                                            saleincometot = NumberToWords.FormatAmount(Rsmain("OtherAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        'Date
                                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                            Header_Value(CurOrder) = StockValuationReport.Get_Date_AD(Rsmain("dated").Value)
                                        Else
                                            Header_Value(CurOrder) = Format(Rsmain("dated").Value, "dd-MM-yyyy")
                                        End If

                                        CurOrder = CurOrder + 1

                                        ' vchno
                                        Header_Value(CurOrder) = Trim$(Rsmain("VchNo").Value)

                                        CurOrder = CurOrder + 1

                                        If ReportFilters(15) = "Y" Then
                                            If Not IsDBNull(Rsmain("PartyBillShip").Value) Then
                                                Header_Value(CurOrder) = Rsmain("PartyBillShip").Value
                                            End If

                                            CurOrder = CurOrder + 1
                                        Else
                                            If Not IsDBNull(Rsmain("AccountName").Value) Then
                                                Header_Value(CurOrder) = Rsmain("AccountName").Value
                                            End If

                                            CurOrder = CurOrder + 1
                                        End If

                                        ' Gst No.
                                        If ReportFilters(9) = "Y" Then
                                            If ReportFilters(15) = "Y" Then
                                                If Not IsDBNull(Rsmain("gsttinBillShip").Value) Then
                                                    Header_Value(CurOrder) = Rsmain("gsttinBillShip").Value
                                                End If

                                                CurOrder = CurOrder + 1
                                            Else
                                                If Not IsDBNull(Rsmain("GstNo").Value) Then
                                                    Header_Value(CurOrder) = Rsmain("GstNo").Value
                                                End If

                                                CurOrder = CurOrder + 1
                                            End If

                                        End If

                                        If ReportFilters(10) = "Y" Then
                                            If ReportFilters(15) = "Y" Then
                                                If Not IsDBNull(Rsmain("mobilenoBillShip").Value) Then
                                                    Header_Value(CurOrder) = Rsmain("mobilenoBillShip").Value
                                                End If

                                                CurOrder = CurOrder + 1
                                            Else
                                                If Not IsDBNull(Rsmain("MobileNo").Value) Then
                                                    Header_Value(CurOrder) = Rsmain("MobileNo").Value
                                                End If

                                                CurOrder = CurOrder + 1
                                            End If
                                        End If

                                        'slptype
                                        Header_Value(CurOrder) = Rsmain("SalePurType").Value

                                        CurOrder = CurOrder + 1

                                        Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("GrandTotal").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                            Throw_Total_Footer(CurOrder) = 0
                                        End If

                                        Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("GrandTotal").Value), 2)

                                        CurOrder = CurOrder + 1

                                    Else
                                        ' The blank cells must match the voucher columns one for
                                        ' one: date, number, party, optional ID, optional mobile,
                                        ' type and bill amount. Otherwise the item columns shift.
                                        Header_Value(CurOrder) = ""
                                        CurOrder = CurOrder + 1
                                        Header_Value(CurOrder) = ""
                                        CurOrder = CurOrder + 1
                                        Header_Value(CurOrder) = ""
                                        CurOrder = CurOrder + 1


                                        If ReportFilters(9) = "Y" Then
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                        End If
                                        If ReportFilters(10) = "Y" Then
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                        End If
                                        Header_Value(CurOrder) = ""
                                        CurOrder = CurOrder + 1

                                        Header_Value(CurOrder) = ""
                                        CurOrder = CurOrder + 1

                                    End If

                                    ' Item columns are written on every row of the block, whether
                                    ' or not the voucher columns were blanked.
                                    Header_Value(CurOrder) = RsItem("ItemName").Value

                                    CurOrder = CurOrder + 1

                                    Header_Value(CurOrder) = RsItem("MaterialCentre").Value

                                    CurOrder = CurOrder + 1

                                    'Qty
                                    If RsItem("qty").Value < 0 Then

                                        Header_Value(CurOrder) = NumberToWords.FormatAmount((RsItem("qty").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                            Throw_Total_Footer(CurOrder) = 0
                                        End If

                                        Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("qty").Value * -1), 2)

                                        CurOrder = CurOrder + 1
                                    Else

                                        Header_Value(CurOrder) = NumberToWords.FormatAmount(RsItem("qty").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                            Throw_Total_Footer(CurOrder) = 0
                                        End If

                                        Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("qty").Value), 2)

                                        CurOrder = CurOrder + 1
                                    End If


                                    'price
                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(RsItem("price").Value, AppGlobals.InventorySettings.ItemPriceDecimal)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(RsItem("price").Value), 2)

                                    CurOrder = CurOrder + 1

                                    ' lastvch is updated only after the row is built, so this test
                                    ' gives the same answer as the one at the start of the row.
                                    If lastvch <> RsItem.Fields("Vchcode").Value Then

                                        If ReportFilters(11) = "Y" Then
                                            ' Taxable Amount
                                            tmpamount = 0

                                            If StockValuationReport.ReportOptions.Comp_Country <> "India" Then

                                                ' Same non-India tax cells as in repeat mode, filled
                                                ' once per voucher block.
                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                                CurOrder = CurOrder + 1

                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                                CurOrder = CurOrder + 1


                                                tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                                If tmpamount < 0 Then
                                                    tmpamount = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                                CurOrder = CurOrder + 1

                                            Else

                                                ' India tax cells for the first row of the block,
                                                ' summed into the footers once per voucher.
                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                                CurOrder = CurOrder + 1

                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalIgstAmt").Value), 2)

                                                CurOrder = CurOrder + 1

                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalCgstAmt").Value), 2)

                                                CurOrder = CurOrder + 1


                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                                CurOrder = CurOrder + 1

                                                tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                                If tmpamount < 0 Then
                                                    tmpamount = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                                CurOrder = CurOrder + 1

                                            End If
                                        End If

                                        If ReportFilters(13) = "Y" Then
                                            If Not IsDBNull(Rsmain("salesaccount").Value) Then
                                                Header_Value(CurOrder) = Rsmain("salesaccount").Value

                                                CurOrder = CurOrder + 1
                                            Else

                                                Header_Value(CurOrder) = ""

                                                CurOrder = CurOrder + 1
                                            End If

                                            If Not IsDBNull(Rsmain("salesamt").Value) Then
                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("salesamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("salesamt").Value), 2)

                                                CurOrder = CurOrder + 1
                                            Else

                                                Header_Value(CurOrder) = ""

                                                CurOrder = CurOrder + 1
                                            End If

                                            If Not IsDBNull(Rsmain("taxaccount").Value) Then
                                                Header_Value(CurOrder) = Rsmain("taxaccount").Value

                                                CurOrder = CurOrder + 1
                                            Else

                                                Header_Value(CurOrder) = ""

                                                CurOrder = CurOrder + 1
                                            End If


                                            If Not IsDBNull(Rsmain("taxamount").Value) Then
                                                Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("taxamount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                                If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                                    Throw_Total_Footer(CurOrder) = 0
                                                End If

                                                Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("taxamount").Value), 2)

                                                CurOrder = CurOrder + 1
                                            Else

                                                Header_Value(CurOrder) = ""

                                                CurOrder = CurOrder + 1
                                            End If

                                        End If

                                    Else

                                        ' Later rows of a block leave blank tax cells, 3 or 5 of
                                        ' them to match the layout, so the account columns that
                                        ' follow stay aligned.
                                        If ReportFilters(11) = "Y" Then
                                            If StockValuationReport.ReportOptions.Comp_Country <> "India" Then
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                            Else
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                                Header_Value(CurOrder) = ""
                                                CurOrder = CurOrder + 1
                                            End If
                                        End If

                                        ' Four blanks for the account columns on later rows of a
                                        ' block.
                                        If ReportFilters(13) = "Y" Then
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                            Header_Value(CurOrder) = ""
                                            CurOrder = CurOrder + 1
                                        End If
                                    End If


                                    ' Records this row's voucher, so the next item row of the same
                                    ' voucher is written as a follow-on row.
                                    lastvch = RsItem.Fields("vchcode").Value


                                    ' Follow-on rows get the same Tag and the same approval
                                    ' colouring as the voucher's first row.
                                    ListItm = New ListViewItem(Header_Value)
                                    ListItm.Tag = Rsmain.Fields("Vchcode").Value & ";" & Rsmain.Fields("seriescode").Value & ";"

                                    If ReportFilters(18) = "Y" And Rsmain.Fields("vchaproval").Value = 0 And Rsmain.Fields("vchaproval1").Value <> 0 Then
                                        ListItm.ForeColor = Color.Maroon
                                    End If

                                    MastList.Items.Add(ListItm)

                                End If
                                ' Moves to the next item line. The loop ends when the item
                                ' recordset reaches EOF.
                                RsItem.MoveNext()

                            Loop
                        End If
                        ' The item recordset is closed on every item-mode voucher, including
                        ' cancelled ones whose item lines were not listed.
                        RsItem.Close()

                    Else

                        ' Voucher mode (filter 12 not Y) adds exactly one row per voucher.
                        CurOrder = 0

                        ' A cancelled voucher fills only date, number and the text "Cancelled".
                        ' Its other cells stay blank from the clearing at the top of the loop, and
                        ' no footer total changes.
                        If Rsmain.Fields("Cancelled").Value <> 0 Then

                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Header_Value(0) = StockValuationReport.Get_Date_AD(Rsmain("dated").Value)
                            Else
                                Header_Value(0) = Format(Rsmain("dated").Value, "dd-MM-yyyy")
                            End If

                            Header_Value(1) = Trim$(Rsmain("VchNo").Value)
                            Header_Value(2) = "Cancelled"

                        Else

                            ' As in item mode, saleincometot stays 0 when OtherAmt is null.
                            saleincometot = 0

                            If Not IsDBNull(Rsmain("OtherAmt").Value) Then
                                saleincometot = NumberToWords.FormatAmount(Rsmain("OtherAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If

                            'Date
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Header_Value(CurOrder) = StockValuationReport.Get_Date_AD(Rsmain("dated").Value)
                            Else
                                Header_Value(CurOrder) = Format(Rsmain("dated").Value, "dd-MM-yyyy")
                            End If

                            CurOrder = CurOrder + 1

                            ' vchno
                            Header_Value(CurOrder) = Trim$(Rsmain("VchNo").Value)

                            CurOrder = CurOrder + 1

                            If ReportFilters(15) = "Y" Then
                                If Not IsDBNull(Rsmain("PartyBillShip").Value) Then
                                    ' The party name is written straight into slot 2 rather than
                                    ' through the cursor.
                                    Header_Value(2) = Rsmain("PartyBillShip").Value
                                End If
                            Else
                                If Not IsDBNull(Rsmain("AccountName").Value) Then
                                    Header_Value(2) = Rsmain("AccountName").Value
                                End If
                            End If


                            ' The cursor is set to 3 explicitly because the party cell above did
                            ' not advance it.
                            CurOrder = 3

                            ' Gst No.
                            If ReportFilters(9) = "Y" Then
                                If ReportFilters(15) = "Y" Then
                                    If Not IsDBNull(Rsmain("gsttinBillShip").Value) Then
                                        Header_Value(CurOrder) = Rsmain("gsttinBillShip").Value
                                    End If

                                    CurOrder = CurOrder + 1
                                Else
                                    If Not IsDBNull(Rsmain("GstNo").Value) Then
                                        Header_Value(CurOrder) = Rsmain("GstNo").Value
                                    End If
                                    CurOrder = CurOrder + 1
                                End If
                            End If


                            If ReportFilters(10) = "Y" Then
                                If ReportFilters(15) = "Y" Then
                                    If Not IsDBNull(Rsmain("mobilenoBillShip").Value) Then
                                        Header_Value(CurOrder) = Rsmain("mobilenoBillShip").Value
                                    End If

                                    CurOrder = CurOrder + 1
                                Else
                                    If Not IsDBNull(Rsmain("MobileNo").Value) Then
                                        Header_Value(CurOrder) = Rsmain("MobileNo").Value
                                    End If
                                    CurOrder = CurOrder + 1
                                End If
                            End If

                            'slptype
                            Header_Value(CurOrder) = Rsmain("SalePurType").Value

                            CurOrder = CurOrder + 1

                            Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("GrandTotal").Value, 2)

                            If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                Throw_Total_Footer(CurOrder) = 0
                            End If

                            Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("GrandTotal").Value), 2)

                            CurOrder = CurOrder + 1

                            If ReportFilters(11) = "Y" Then
                                ' Taxable Amount
                                tmpamount = 0

                                ' Non-India layout for voucher rows: sign-flipped taxable,
                                ' sign-flipped SGST, then GrandTotal plus OtherAmt.
                                If StockValuationReport.ReportOptions.Comp_Country <> "India" Then

                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                    CurOrder = CurOrder + 1


                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                    CurOrder = CurOrder + 1


                                    ' Here tmpamount goes straight to formatting. There is no
                                    ' separate rounding step for negative values.
                                    tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                    CurOrder = CurOrder + 1


                                Else
                                    ' India layout for voucher rows, in the same column order as
                                    ' the header: taxable, IGST, CGST, state tax, other.
                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalTaxableAmt").Value), 2)

                                    CurOrder = CurOrder + 1

                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalIgstAmt").Value), 2)

                                    CurOrder = CurOrder + 1


                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalCgstAmt").Value), 2)

                                    CurOrder = CurOrder + 1


                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(NegDbAmount(Rsmain("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + NegDbAmount(Rsmain("TotalSgstAmt").Value), 2)

                                    CurOrder = CurOrder + 1


                                    tmpamount = CDbl(Rsmain("GrandTotal").Value) + saleincometot

                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(tmpamount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + tmpamount, 2)

                                    CurOrder = CurOrder + 1

                                End If

                            End If

                            ' Account cells for voucher rows. A null name or amount is written as
                            ' a blank cell so the columns stay aligned.
                            If ReportFilters(13) = "Y" Then
                                If Not IsDBNull(Rsmain("salesaccount").Value) Then
                                    Header_Value(CurOrder) = Rsmain("salesaccount").Value

                                    CurOrder = CurOrder + 1
                                Else

                                    Header_Value(CurOrder) = ""

                                    CurOrder = CurOrder + 1
                                End If

                                If Not IsDBNull(Rsmain("salesamt").Value) Then
                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("salesamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("salesamt").Value), 2)

                                    CurOrder = CurOrder + 1
                                Else

                                    Header_Value(CurOrder) = ""

                                    CurOrder = CurOrder + 1
                                End If

                                If Not IsDBNull(Rsmain("taxaccount").Value) Then
                                    Header_Value(CurOrder) = Rsmain("taxaccount").Value

                                    CurOrder = CurOrder + 1
                                Else

                                    Header_Value(CurOrder) = ""

                                    CurOrder = CurOrder + 1
                                End If


                                If Not IsDBNull(Rsmain("taxamount").Value) Then

                                    Header_Value(CurOrder) = NumberToWords.FormatAmount(Rsmain("taxamount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(CurOrder))) = 0 Then
                                        Throw_Total_Footer(CurOrder) = 0
                                    End If

                                    Throw_Total_Footer(CurOrder) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(CurOrder)) + CDbl(Rsmain("taxamount").Value), 2)

                                    CurOrder = CurOrder + 1
                                Else

                                    Header_Value(CurOrder) = ""

                                    CurOrder = CurOrder + 1
                                End If

                            End If

                        End If

                        ' One row per voucher in voucher mode. The Tag format matches the
                        ' item-mode rows.
                        ListItm = New ListViewItem(Header_Value)
                        ListItm.Tag = Rsmain.Fields("Vchcode").Value & ";" & Rsmain.Fields("seriescode").Value & ";"

                        ' Cancelled voucher rows are drawn in chocolate, the others in black.
                        If Rsmain.Fields("Cancelled").Value = 0 Then
                            ListItm.ForeColor = Color.Black
                        Else
                            ListItm.ForeColor = Color.Chocolate
                        End If

                        MastList.Items.Add(ListItm)

                    End If
                    ''solditems end


                    If ReportFilters(12) = "Y" Then

                        ' In item mode a cancelled voucher lists no item lines and adds only its
                        ' own "Cancelled" row. Only slots 0 to 2 are set for that row.
                        If Rsmain.Fields("Cancelled").Value <> 0 Then

                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                Header_Value(0) = StockValuationReport.Get_Date_AD(Rsmain("dated").Value)
                            Else
                                Header_Value(0) = Format(Rsmain("dated").Value, "dd-MM-yyyy")
                            End If

                            Header_Value(1) = Trim$(Rsmain("VchNo").Value)
                            Header_Value(2) = "Cancelled"

                            ' The cancelled row comes after the item block. The item loop already
                            ' skipped this voucher, so this is its only row.
                            ListItm = New ListViewItem(Header_Value)
                            ListItm.Tag = Rsmain.Fields("Vchcode").Value & ";" & Rsmain.Fields("seriescode").Value & ";"
                            ListItm.ForeColor = Color.Chocolate

                            MastList.Items.Add(ListItm)
                        End If

                    End If


                    'Show Other info

                    If ReportFilters(14) = "Y" Then

                        ' Filter 14 adds one green summary row per voucher that has records in
                        ' vchotherinfo.
                        RsOTran = New ADODB.Recordset

                        ' noofop is field v14 of the voucher's series master. It gives how many op
                        ' fields, op1 to opN, are read from each vchotherinfo record.
                        OTranStr = "select * ,(select v14 from master1 as m where m.code=" & Rsmain.Fields("seriescode").Value & ") as noofop from vchotherinfo as m where m.vchcode=" & Rsmain.Fields("vchcode").Value & ""

                        RsOTran = AppGlobals.QueryExecutor.RunSqlQueryReturn(OTranStr, 1)

                        ' These are declared inside the voucher loop but reset below, so nothing
                        ' carries over from the previous voucher.
                        Dim p, c As Integer
                        Dim OpFld_title As String


                        p = 0
                        c = 0
                        OpFld_title = ""


                        If RsOTran.RecordCount > 0 Then

                            Do While Not RsOTran.EOF


                                ' The buffer is cleared for each record, but only slot 2 is filled
                                ' later.
                                Header_Value(0) = ""
                                Header_Value(1) = ""
                                Header_Value(2) = ""
                                Header_Value(3) = ""
                                Header_Value(4) = ""
                                Header_Value(5) = ""
                                Header_Value(6) = ""

                                Header_Value(7) = ""
                                Header_Value(8) = ""
                                Header_Value(9) = ""
                                Header_Value(10) = ""
                                Header_Value(11) = ""
                                Header_Value(12) = ""
                                Header_Value(13) = ""
                                Header_Value(14) = ""
                                Header_Value(15) = ""
                                Header_Value(16) = ""
                                Header_Value(17) = ""
                                Header_Value(18) = ""
                                Header_Value(19) = ""
                                Header_Value(20) = ""
                                Header_Value(21) = ""
                                Header_Value(22) = ""

                                'Other TRan

                                c = RsOTran.Fields("noofop").Value

                                ' Builds a " , "-joined list of option names. With noofop = 3 and
                                ' codes naming A, B and C, the result is "A , B , C". With 0 the
                                ' loop body is skipped.
                                For p = 1 To c


                                    ' p = 1 overwrites the text, so each record's list replaces
                                    ' the previous record's list.
                                    If p = 1 Then
                                        OpFld_title = AppGlobals.MasterData.MasterOptFldCode2Name(RsOTran.Fields("op" & p & "").Value)

                                    Else
                                        OpFld_title = OpFld_title & " , " & AppGlobals.MasterData.MasterOptFldCode2Name(RsOTran.Fields("op" & p & "").Value)

                                    End If

                                Next p

                                RsOTran.MoveNext()
                            Loop

                            ' After the loop, slot 2 holds the list from the last record with
                            ' noofop of at least 1, or "" if no record had any.
                            Header_Value(2) = OpFld_title

                            ListItm = New ListViewItem(Header_Value)
                            ' The green row is added without a Tag, so it does not carry a voucher
                            ' code like the data rows do.
                            ListItm.ForeColor = Color.Green

                            MastList.Items.Add(ListItm)


                        End If
                        ' The recordset is closed whether or not it returned records.
                        RsOTran.Close()

                    End If

                    ' Moves to the next voucher. The other-info row always comes after the
                    ' voucher's own rows.
                    Rsmain.MoveNext()

                Loop

            End If
            ' Reached after a full pass or an empty result. The abort path closes Rsmain itself.
            Rsmain.Close()

            ' Sets the same flags as the refresh branch, so after a finished load reportAbort is
            ' True until it is reset before the next load.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True

            ' The progress bar is hidden only on a finished load or in the refresh branch. The
            ' abort exit inside the loop leaves it visible.
            PrgressBar.Visible = False

            Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' Turns a database amount into a Double with the sign flipped. DBNull gives 0, so a voucher
    ''' with no gstsummary rows shows 0. A value of -250.5 gives 250.5.
    ''' </summary>
    Private Function NegDbAmount(ByVal Value As Object) As Double
        If IsDBNull(Value) Then
            Return 0
        End If
        Return CDbl(Value) * -1
    End Function

End Class
