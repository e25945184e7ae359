' Builds a sales return register in a ListView from tran1 vouchers of vchtype 3, reading filter
' choices by position from ReportFilters and company settings from
' StockValuationReport.ReportState. One SQL query returns a row per voucher with names, GST
' summary sums and account splits. The loop turns each row into one or more list rows, and runs
' extra per-voucher queries for item lines and other-info fields when those options are on.
' Columns are added first, and every row builder must advance its column index in that same order
' while Throw_Total_Footer gathers running totals per column. ReportState.reportAbort is checked
' before each voucher, and both it and tmpentercnt are raised when the method ends.
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 account mode, 1 group name, 2 account or category name,
    ''' 3 and 4 sales type mode and name, 5 series name, 6 and 7 the date range. The Y/N switches
    ''' are 9 GST number, 10 mobile, 11 tax split, 12 item rows, 13 account split, 14 other-info
    ''' rows, 15 bill-ship party data, 16 repeat voucher data on each item row, 17 include cancelled
    ''' and 18 include unapproved. Throw_Total_Footer is indexed by list column.
    ''' </summary>
    Public Sub loadSalesReturnRegister(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' This is a re-entry guard. When RefreshReport is ticked and ReportReload is already True,
        ' the method only marks the report finished and returns. Otherwise it sets ReportReload,
        ' so the next ticked call takes this exit. Because ReportReload is ByRef, the caller's
        ' variable carries this state from one call to the next.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportState.tmpentercnt = True
            StockValuationReport.ReportState.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the progress bar hidden before control goes back
            ' to the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        ' RsMasterMain holds one row per voucher for the whole run. RsOtherInfo is reopened for
        ' each voucher when filter 14 is on.
        Dim SqlStr As String
        Dim RsOtherInfo As ADODB.Recordset
        Dim RsMasterMain As ADODB.Recordset


        LableHading.Text = "Sales Return  Register"
        ' Items and columns are cleared together so rows from an earlier run never sit under a
        ' different column layout.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header labels and footer totals are reset here, before any column or row writes to them.
        StockValuationReport.ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' In grouped item mode, TempVchCode holds the vchcode of the last item row written. Its
        ' starting value, converted from the string, only has to differ from the first voucher's
        ' code so that voucher's header cells get filled.
        Dim TempVchCode As Double = "99999999999.99"
        Dim Counter As Integer = 0

        ' The column order set here is the contract for every row builder below: Date, Vch No,
        ' Party, optional GST and Mobile, type, Bill Amount, then the optional item, tax and
        ' account blocks. For example, with filters 9, 10 and 12 on, Bill Amount is column 6, Item
        ' Name column 7 and Rate column 10.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 320, HorizontalAlignment.Left)
        ' The heading of the tax number column follows the company's tax type. The query below
        ' picks t10 or t7 on the same test, so the two branches must stay paired.
        If StockValuationReport.ReportState.Comp_GSTType <> "VAT" Then
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
        Else
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
        End If
        ' The Mobile column is optional, and every row builder advances past it only when filter
        ' 10 is Y.
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        ' The type and Bill Amount columns are always present, right after the optional GST and
        ' Mobile columns.
        MastList.Columns.Add("Sales Return  Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Bill Amount", 120, HorizontalAlignment.Right)
        ' Filter 12 adds the item columns here, and the same flag switches the row loop into item
        ' mode.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        End If
        ' Non-India companies get three tax columns and India companies get five. The UTGST or
        ' SGST heading is chosen by Comp_UTState, but in both cases that column is filled from
        ' TotalSgstAmt, so only the heading changes.
        If ReportFilters(11) = "Y" Then
            If StockValuationReport.ReportState.Comp_Country <> "India" Then
                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
                If StockValuationReport.ReportState.Comp_UTState Then
                    MastList.Columns.Add("UTGST Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The four account split columns are added together under filter 13. The row builders
        ' always fill or blank all four at once, so the cells after them never shift.
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Sales Return  Acc.", 200, HorizontalAlignment.Left)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Sales Return  Amt.", 120, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
        If ReportFilters(13) = "Y" Then MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)

        ' Details view, grid lines and full-row selection are set before setListViewDesign runs
        ' with the key SalesReturnRegister, at a point where the full column set already exists.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        StockValuationReport.setListViewDesign("SalesReturnRegister", MastList)

        ' TmpStrArr is the reusable cell buffer for one row. With 24 slots it covers the widest
        ' layout of 20 columns. Slots 0 to 22 are cleared before each row, so cells from the
        ' previous row never leak into blank positions.
        Dim TmpStrArr(23) As String
        Dim TmpCurCol As Double
        ' tmpOtherAmt holds the voucher's taxable-plus-GST total, so the Other Amt cell can show
        ' GrandTotal minus it.
        Dim tmpOtherAmt As Double = 0


        StockValuationReport.ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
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
        ' Any sales type mode other than ONE is labelled All. This matches the query, which adds a
        ' v3 clause only for ONE.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
        Else
            Lbl_Header3.Text = "Sales Type : All"
        End If


        ' The series name is shown exactly as chosen, including the all-series entry.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(5)
        ' The date range uses the company's own format when Comp_CompanyDateType equals
        ' DateFormatTag, and the fixed dd-MM-yyyy pattern otherwise. The same test is repeated for
        ' every row date below.
        If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(6))) & " To : " & FormatCompanyDate(CDate(ReportFilters(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If


        Dim TmpMultiSeries As String = "1"
        If ReportFilters(18) = "Y" Then TmpMultiSeries = "1,1001"
        ' The voucher query is wrapped in an outer select so OtherAmt can add the four GST summary
        ' aliases, which the inner select can't reference at its own level. If any of the four
        ' sums is NULL because a voucher has no gstsummary rows, OtherAmt is NULL too. For
        ' example, taxable 1000, IGST 0, CGST 90 and SGST 90 give an OtherAmt of 1180.
        SqlStr = "select *,(TotalTaxableAmt+TotalIgstAmt+TotalCgstAmt+TotalSgstAmt) as OtherAmt from (select dated,vchno,vchcode,amount as GrandTotal,seriescode,Cancelled,v40 as vchaproval,ApprovalStatus as vchaproval1,"
        SqlStr = SqlStr & "(select name from master1 where code in (tran1.seriescode)) as seriescode1,"
        SqlStr = SqlStr & "(select Name from master1 where code in (tran1.v1)) as AccountName ,"
        ' salesaccount and salesamt look at trantype 0 lines whose account has parent group 123.
        ' top 1 picks one matching account, while the sum covers every matching line. So with two
        ' such accounts, the name shows one of them and the amount covers both.
        SqlStr = SqlStr & "(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =123) and t1.vchcode=tran1.vchcode and t1.trantype=0  ) as salesaccount,"
        SqlStr = SqlStr & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =123) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as salesamt,"
        ' taxaccount and taxamount follow the same pattern for accounts under parent group 118,
        ' and fill the Tax Acc. and Tax Amt. columns.
        SqlStr = SqlStr & "(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode and t1.trantype=0  ) as taxaccount,"
        SqlStr = SqlStr & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as taxamount,"
        ' SalePurType is the name of the master that v3 points to. This is the same field the
        ' sales type filter tests further down.
        SqlStr = SqlStr & "(select name from master1 where code in (tran1.v3)) as SalePurType ,"
        ' Both branches use the alias GstNo, so the row code reads one field name whatever the tax
        ' type.
        If StockValuationReport.ReportState.Comp_GSTType <> "VAT" Then
            SqlStr = SqlStr & "(select t10 from master1 where code in (tran1.v1)) as GstNo,"
        Else
            SqlStr = SqlStr & "(select t7 from master1 where code in (tran1.v1)) as GstNo,"
        End If
        ' MobileNo is always selected. The BillSettlement fields, by contrast, exist only when
        ' filter 15 is on.
        SqlStr = SqlStr & "(select t18 from master1 where code in (tran1.v1)) as MobileNo,"
        ' These scalar subqueries each expect at most one BillSettlement row per voucher. The row
        ' code reads PartyBillShip, gsttinBillShip and mobilenoBillShip only under the same filter
        ' 15 test, because without it those fields are absent from the recordset.
        If ReportFilters(15) = "Y" Then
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
            SqlStr = SqlStr & " (select aadharno from BillSettlement where vchcode=tran1.vchcode) as aadharnoBillShip,  "
        End If
        ' Each gstsummary sum covers all rows of the voucher. The four sums fill the tax cells and
        ' also feed the outer OtherAmt.
        SqlStr = SqlStr & "(select sum(taxamt) from gstsummary where vchcode=tran1.vchcode) as TotalTaxableAmt  ,"
        SqlStr = SqlStr & "(select sum(igstamt) from gstsummary where vchcode=tran1.vchcode) as TotalIgstAmt ,"
        SqlStr = SqlStr & "(select sum(cgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalCgstAmt ,"
        SqlStr = SqlStr & "(select  sum(sgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalSgstAmt ,"
        SqlStr = SqlStr & "(select sum(t.v3) from tran2 as t  where t.trantype=2 and t.vchcode=tran1.vchcode) as OtherAmt5 "
        ' vchtype 3 is the voucher type this register reads, and it matches the vchtype 3 test in
        ' the item query.
        SqlStr = SqlStr & "   from tran1 where vchtype=3   "
        ' Unless filter 18 is Y, rows with a nonzero ApprovalStatus and a zero v40 are dropped.
        ' When filter 18 is Y, those same rows are the ones coloured maroon in item mode.
        If ReportFilters(18) = "N" Then
            SqlStr = SqlStr & " and ( ApprovalStatus = 0 or v40 <> 0) "
        End If

        ' Cancelled vouchers stay in the result unless filter 17 is N. They then appear as
        ' chocolate rows with no amounts.
        If ReportFilters(17) = "N" Then
            SqlStr = SqlStr & " and Cancelled = 0 "
        End If


        ' The all-series entry adds no clause. Any other name is turned into a seriescode by
        ' MasterSeriesName2Code with 3, and the code is inserted as a number.
        If ReportFilters(5) = "--All Series--" Then
            SqlStr = SqlStr & ""
        Else
            SqlStr = SqlStr & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  "
        End If

        ' Each account mode narrows v1 in its own way. In every mode, a ONE sales type also limits
        ' v3 to a single master code.
        If ReportFilters(0) = "ONE" Then
            ' ONE turns the account name into its code with MasterName2Code using 2 and 0. The
            ' code is placed inside an IN list.
            SqlStr = SqlStr & " and v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "ALL" Then
            If ReportFilters(3) = "ONE" Then
                SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "GROUP" Then
            ' -1 is appended as the last entry of the IN list, so if GetGroupMemberCodes returns
            ' an empty string the clause becomes v1 in (-1).
            SqlStr = SqlStr & " and v1 in (" & GetGroupMemberCodes(ReportFilters(2), False) & "-1)"
            If ReportFilters(3) = "ONE" Then
                SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' SELECTED uses the code list already stored in ReportState.TempSelectedAccount. It is
            ' inserted as written, so it must hold comma-separated codes.
            SqlStr = SqlStr & " and v1 in (" & StockValuationReport.ReportState.TempSelectedAccount & ")"
            If ReportFilters(3) = "ONE" Then
                SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ")"
            End If
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' CATEGORY keeps the accounts linked to the category code through mastercategory. The
            ' code is looked up with MasterName2Code using 101.
            SqlStr = SqlStr & " and v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
            If ReportFilters(3) = "ONE" Then
                SqlStr = SqlStr & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ")"
            End If
        End If

        ' Both ends of the date range are inclusive. The two dates come from the same filters that
        ' the header label shows.
        SqlStr = SqlStr & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & "  "

        ' The outer select is closed here. Ordering by date, number and code gives a stable order
        ' when several vouchers share a date and number.
        SqlStr = SqlStr & " ) as m order by dated,vchno,vchcode"

        RsMasterMain = New ADODB.Recordset
        RsMasterMain = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)


        ' The counter starts at 1 so the bar reaches 100 on the last voucher. With 4 vouchers it
        ' shows 25, 50, 75 and 100.
        ProgressCounter = 1

        If RsMasterMain.RecordCount > 0 Then
            Do While Not (RsMasterMain.EOF)

                ' reportAbort is the only way to stop mid-run. When it is set, the recordset is
                ' closed and the method returns, keeping the rows built so far. The method itself
                ' sets the flag True at the end, so it has to be cleared before the next call, or
                ' this check stops at the first voucher.
                If StockValuationReport.ReportState.reportAbort = True Then
                    RsMasterMain.Close()
                    Exit Sub
                Else
                    PrgressBar.Value = (ProgressCounter / RsMasterMain.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                End If


                ' Every cell is cleared before each voucher. This way a voucher without item
                ' lines, or a cancelled one, starts from an empty buffer.
                TmpStrArr(0) = ""
                TmpStrArr(1) = ""
                TmpStrArr(2) = ""
                TmpStrArr(3) = ""
                TmpStrArr(4) = ""
                TmpStrArr(5) = ""
                TmpStrArr(6) = ""
                TmpStrArr(7) = ""
                TmpStrArr(8) = ""
                TmpStrArr(9) = ""
                TmpStrArr(10) = ""
                TmpStrArr(11) = ""
                TmpStrArr(12) = ""
                TmpStrArr(13) = ""
                TmpStrArr(14) = ""
                TmpStrArr(15) = ""
                TmpStrArr(16) = ""
                TmpStrArr(17) = ""
                TmpStrArr(18) = ""
                TmpStrArr(19) = ""
                TmpStrArr(20) = ""
                TmpStrArr(21) = ""
                TmpStrArr(22) = ""

                ' Item mode writes one list row per item line instead of one per voucher. The
                ' voucher's own columns are either repeated on every line (filter 16 Y) or written
                ' only on its first line.
                If ReportFilters(12) = "Y" Then

                    Dim SqlItemInfo As String = " "
                    ' Each item line gives its material centre name from mastercode2 and its item
                    ' name from mastercode1, with qty from v145 and price from v2.
                    SqlItemInfo = SqlItemInfo & "select vchcode,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre "
                    SqlItemInfo = SqlItemInfo & ",(select name from master1 where code=tran2.mastercode1) as ItemName "
                    SqlItemInfo = SqlItemInfo & ",v145   as qty,v2 as price "
                    ' This runs one query per voucher, and only item lines (trantype 1) with a
                    ' positive mastercode2 become item rows. ItemName and MaterialCentre are read below
                    ' without a DBNull check, so both codes must resolve to master1 names.
                    SqlItemInfo = SqlItemInfo & " from tran2 where vchtype=3 and mastercode2 > 0 and trantype=1 and vchcode=" & RsMasterMain.Fields("vchcode").Value & " "
                    Dim RsItemInfo As ADODB.Recordset
                    RsItemInfo = New ADODB.Recordset
                    ' This recordset is closed after its loop, before the next voucher is read.
                    RsItemInfo = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlItemInfo, 1)

                    ' A voucher with no such lines, or a cancelled voucher, adds no item row.
                    If RsItemInfo.RecordCount > 0 And RsMasterMain.Fields("Cancelled").Value = 0 Then
                        ' Each pass builds one complete row in TmpStrArr. Both branches move
                        ' RsItemInfo forward, so the loop ends after the last item line.
                        Do While Not (RsItemInfo.EOF)

                            ' The buffer is cleared again per item line, because the grouped
                            ' branch leaves cells it doesn't reach untouched.
                            TmpStrArr(0) = ""
                            TmpStrArr(1) = ""
                            TmpStrArr(2) = ""
                            TmpStrArr(3) = ""
                            TmpStrArr(4) = ""
                            TmpStrArr(5) = ""
                            TmpStrArr(6) = ""
                            TmpStrArr(7) = ""
                            TmpStrArr(8) = ""
                            TmpStrArr(9) = ""
                            TmpStrArr(10) = ""
                            TmpStrArr(11) = ""
                            TmpStrArr(12) = ""
                            TmpStrArr(13) = ""
                            TmpStrArr(14) = ""
                            TmpStrArr(15) = ""
                            TmpStrArr(16) = ""
                            TmpStrArr(17) = ""
                            TmpStrArr(18) = ""
                            TmpStrArr(19) = ""
                            TmpStrArr(20) = ""
                            TmpStrArr(21) = ""
                            TmpStrArr(22) = ""

                            ' In per-line mode every item row carries the full voucher data. So
                            ' GrandTotal, tax and account amounts go into the footers once per
                            ' item line: a voucher with three item lines and a GrandTotal of 500
                            ' adds 1500 to the Bill Amount total.
                            If ReportFilters(16) = "Y" Then

                                ' TmpCurCol is the running column index. Each optional cell
                                ' advances it only when its column was added above, which keeps
                                ' every cell under its own heading.
                                TmpCurCol = 0

                                ' setting  OtherAmt
                                tmpOtherAmt = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("OtherAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                    TmpStrArr(0 + TmpCurCol) = FormatCompanyDate(RsMasterMain.Fields("dated").Value)
                                Else
                                    TmpStrArr(0 + TmpCurCol) = Format(RsMasterMain.Fields("dated").Value, "dd-MM-yyyy")
                                End If


                                TmpCurCol = TmpCurCol + 1
                                ' The voucher number is trimmed before display.
                                TmpStrArr(0 + TmpCurCol) = Trim(RsMasterMain.Fields("vchno").Value)

                                TmpCurCol = TmpCurCol + 1

                                ' With filter 15 the party name comes from BillSettlement,
                                ' otherwise from the account name. A NULL leaves the cell blank,
                                ' but the column still advances.
                                If ReportFilters(15) = "Y" Then
                                    If Not IsDBNull(RsMasterMain.Fields("PartyBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("PartyBillShip").Value
                                    TmpCurCol = TmpCurCol + 1
                                Else
                                    If Not IsDBNull(RsMasterMain.Fields("AccountName").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("AccountName").Value
                                    TmpCurCol = TmpCurCol + 1
                                End If


                                ' The GST and mobile cells follow the same source choice as the
                                ' party name. Each one advances TmpCurCol only when its column
                                ' exists.
                                If ReportFilters(9) = "Y" Then
                                    If ReportFilters(15) = "Y" Then
                                        If Not IsDBNull(RsMasterMain.Fields("gsttinBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("gsttinBillShip").Value
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        If Not IsDBNull(RsMasterMain.Fields("GstNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("GstNo").Value
                                        TmpCurCol = TmpCurCol + 1
                                    End If
                                End If
                                If ReportFilters(10) = "Y" Then
                                    If ReportFilters(15) = "Y" Then
                                        If Not IsDBNull(RsMasterMain.Fields("mobilenoBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("mobilenoBillShip").Value
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        If Not IsDBNull(RsMasterMain.Fields("MobileNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("MobileNo").Value
                                        TmpCurCol = TmpCurCol + 1
                                    End If
                                End If

                                ' SalePurType is copied without a DBNull check, so every voucher
                                ' needs v3 to resolve to a master name.
                                TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("SalePurType").Value
                                TmpCurCol = TmpCurCol + 1

                                ' Bill Amount shows GrandTotal to 2 decimals, whatever the
                                ' currency setting.
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("GrandTotal").Value, 2)


                                ' Footer cells start blank. A blank one is set to 0 so the next
                                ' line can add to it, with VB converting the string total to a
                                ' number. For example, a blank total plus 1180 gives 1180 to 2
                                ' decimals, and a later 500 makes it 1680.
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("GrandTotal").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                ' The item and material centre names are read without a DBNull
                                ' check, as the comment on the item query requires.
                                TmpStrArr(0 + TmpCurCol) = RsItemInfo.Fields("ItemName").Value

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = RsItemInfo.Fields("MaterialCentre").Value

                                TmpCurCol = TmpCurCol + 1
                                ' Quantities are shown and totalled as positive numbers. A qty of
                                ' -5 displays as 5 and adds 5 to the Qty footer.
                                If RsItemInfo.Fields("qty").Value < 0 Then
                                    TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("qty").Value * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                    Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("qty").Value * (-1)), 2)
                                    TmpCurCol = TmpCurCol + 1
                                Else
                                    TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                    Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("qty").Value), 2)
                                    TmpCurCol = TmpCurCol + 1
                                End If

                                ' The Rate footer adds up the rates of all item rows. The cell
                                ' uses ItemPriceDecimal while the footer uses 2 decimals.
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("price").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("price").Value), 2)
                                TmpCurCol = TmpCurCol + 1


                                ' Tax cells are filled in heading order. Non-India gives taxable,
                                ' tax (from TotalSgstAmt) and other. India gives taxable, IGST,
                                ' CGST, SGST or UTGST (also from TotalSgstAmt) and other.
                                If ReportFilters(11) = "Y" Then
                                    Dim TmpCgstSgstAmt As Double = 0
                                    If StockValuationReport.ReportState.Comp_Country <> "India" Then
                                        ' In per-line mode the tax cells are formatted with
                                        ' ItemPriceDecimal. The grouped and voucher modes use the
                                        ' currency decimals instead.
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        ' Other Amt is GrandTotal less the taxable-plus-GST sum.
                                        ' For example, a GrandTotal of 1200 and an OtherAmt of
                                        ' 1180 leave 20, and when the two match it is 0.
                                        TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                        If TmpCgstSgstAmt < 0 Then TmpCgstSgstAmt = TmpCgstSgstAmt
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)

                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        ' The India branch writes five cells, matching the five
                                        ' India headings, and each one gets its own footer total.
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)

                                        TmpCurCol = TmpCurCol + 1
                                        ' This is the same difference as in the non-India branch,
                                        ' placed after the four GST cells.
                                        TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                        If TmpCgstSgstAmt < 0 Then TmpCgstSgstAmt = TmpCgstSgstAmt
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.InventorySettings.ItemPriceDecimal)

                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)

                                        TmpCurCol = TmpCurCol + 1


                                    End If
                                End If

                                ' The account split fills all four cells, and blanks any one whose
                                ' subquery came back NULL. Amounts are negated for display and
                                ' totals, so a salesamt of -1000 shows as 1000.
                                If ReportFilters(13) = "Y" Then
                                    If Not IsDBNull(RsMasterMain.Fields("salesaccount").Value) Then
                                        ' The query returns only account codes, so MasterCode2Name
                                        ' supplies the names shown here.
                                        TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("salesaccount").Value)
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If

                                    If Not IsDBNull(RsMasterMain.Fields("salesamt").Value) Then
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("salesamt").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("salesamt").Value * (-1)), 2)
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If

                                    ' The tax account name is resolved the same way as the sales
                                    ' account name.
                                    If Not IsDBNull(RsMasterMain.Fields("taxaccount").Value) Then
                                        TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("taxaccount").Value)
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If

                                    If Not IsDBNull(RsMasterMain.Fields("taxamount").Value) Then
                                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("taxamount").Value * (-1), AppGlobals.InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("taxamount").Value * (-1)), 2)
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If

                                End If

                                ' Each row's Tag holds vchcode and seriescode, each followed by a
                                ' semicolon, for code that reads the selected row. Other-info rows
                                ' get no Tag.
                                Dim mlsvt1 As New ListViewItem(TmpStrArr)
                                mlsvt1.Tag = RsMasterMain.Fields("Vchcode").Value & ";" & RsMasterMain.Fields("seriescode").Value & ";"
                                ' In per-line mode, a row is maroon when unapproved vouchers are
                                ' included, v40 is 0 and ApprovalStatus is nonzero.
                                If ReportFilters(18) = "Y" And RsMasterMain.Fields("vchaproval").Value = 0 And RsMasterMain.Fields("vchaproval1").Value <> 0 Then
                                    mlsvt1.ForeColor = Color.Maroon
                                End If
                                MastList.Items.Add(mlsvt1)
                                RsItemInfo.MoveNext()

                            Else

                                ' In grouped mode only the first item line of a voucher carries
                                ' the date, number, party, type, Bill Amount, tax and account
                                ' cells. Later lines of the same voucher blank those cells, so
                                ' each amount is counted once.
                                TmpCurCol = 0

                                ' This compares the last written vchcode with the current line's.
                                ' The test is repeated below for the tax and account cells, so
                                ' TempVchCode must not change until the row is finished.
                                If TempVchCode <> RsItemInfo.Fields("vchcode").Value Then
                                    ' setting  OtherAmt
                                    tmpOtherAmt = 0
                                    ' Here the raw OtherAmt is used. A NULL sum leaves 0, so Other
                                    ' Amt then equals GrandTotal.
                                    If Not IsDBNull(RsMasterMain.Fields("OtherAmt").Value) Then tmpOtherAmt = RsMasterMain.Fields("OtherAmt").Value

                                    If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                        TmpStrArr(0 + TmpCurCol) = FormatCompanyDate(RsMasterMain.Fields("dated").Value)
                                    Else
                                        TmpStrArr(0 + TmpCurCol) = Format(RsMasterMain.Fields("dated").Value, "dd-MM-yyyy")
                                    End If


                                    TmpCurCol = TmpCurCol + 1
                                    TmpStrArr(0 + TmpCurCol) = Trim(RsMasterMain.Fields("vchno").Value)

                                    TmpCurCol = TmpCurCol + 1
                                    If ReportFilters(15) = "Y" Then
                                        If Not IsDBNull(RsMasterMain.Fields("PartyBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("PartyBillShip").Value
                                        TmpCurCol = TmpCurCol + 1
                                    Else
                                        If Not IsDBNull(RsMasterMain.Fields("AccountName").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("AccountName").Value
                                        TmpCurCol = TmpCurCol + 1
                                    End If
                                    If ReportFilters(9) = "Y" Then
                                        If ReportFilters(15) = "Y" Then
                                            If Not IsDBNull(RsMasterMain.Fields("gsttinBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("gsttinBillShip").Value
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            If Not IsDBNull(RsMasterMain.Fields("GstNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("GstNo").Value
                                            TmpCurCol = TmpCurCol + 1
                                        End If
                                    End If
                                    If ReportFilters(10) = "Y" Then
                                        If ReportFilters(15) = "Y" Then
                                            If Not IsDBNull(RsMasterMain.Fields("mobilenoBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("mobilenoBillShip").Value
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            If Not IsDBNull(RsMasterMain.Fields("MobileNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("MobileNo").Value
                                            TmpCurCol = TmpCurCol + 1
                                        End If
                                    End If

                                    ' Type and Bill Amount follow the optional cells in the same
                                    ' order as in per-line mode.
                                    TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("SalePurType").Value
                                    TmpCurCol = TmpCurCol + 1

                                    TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("GrandTotal").Value, 2)


                                    ' Bill Amount is totalled only on a voucher's first line,
                                    ' unlike per-line mode.
                                    If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                    Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("GrandTotal").Value), 2)

                                    TmpCurCol = TmpCurCol + 1
                                Else
                                    ' The blanks must match the voucher columns exactly: date,
                                    ' number, party, optional GST and mobile, type and Bill
                                    ' Amount. With both options on, seven blanks put Item Name at
                                    ' column 7.
                                    TmpStrArr(0 + TmpCurCol) = ""
                                    TmpCurCol = TmpCurCol + 1
                                    TmpStrArr(0 + TmpCurCol) = ""
                                    TmpCurCol = TmpCurCol + 1
                                    TmpStrArr(0 + TmpCurCol) = ""
                                    TmpCurCol = TmpCurCol + 1
                                    If ReportFilters(9) = "Y" Then
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If
                                    If ReportFilters(10) = "Y" Then
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If
                                    TmpStrArr(0 + TmpCurCol) = ""
                                    TmpCurCol = TmpCurCol + 1
                                    TmpStrArr(0 + TmpCurCol) = ""
                                    TmpCurCol = TmpCurCol + 1
                                End If

                                ' The item cells are filled on every item line, whether or not it
                                ' is the first line of its voucher.
                                TmpStrArr(0 + TmpCurCol) = RsItemInfo.Fields("ItemName").Value

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = RsItemInfo.Fields("MaterialCentre").Value

                                TmpCurCol = TmpCurCol + 1
                                ' Quantities are made positive here too, and added to the Qty
                                ' footer on every line.
                                If RsItemInfo.Fields("qty").Value < 0 Then
                                    TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("qty").Value * (-1), 2)
                                    If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                    Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("qty").Value * (-1)), 2)

                                    TmpCurCol = TmpCurCol + 1
                                Else
                                    TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("qty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                    Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("qty").Value), 2)

                                    TmpCurCol = TmpCurCol + 1
                                End If

                                ' The Rate cell and its footer are written for each item line, the
                                ' same way as in per-line mode.
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsItemInfo.Fields("price").Value, AppGlobals.InventorySettings.ItemPriceDecimal)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsItemInfo.Fields("price").Value), 2)

                                TmpCurCol = TmpCurCol + 1


                                If TempVchCode <> RsItemInfo.Fields("vchcode").Value Then

                                    If ReportFilters(11) = "Y" Then
                                        Dim TmpCgstSgstAmt As Double = 0
                                        If StockValuationReport.ReportState.Comp_Country <> "India" Then
                                            ' In grouped mode the tax cells use the currency
                                            ' decimals, not the ItemPriceDecimal used in per-line
                                            ' mode.
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                            ' A negative difference is replaced by its value
                                            ' rounded to the currency decimals before display and
                                            ' totalling.
                                            If TmpCgstSgstAmt < 0 Then TmpCgstSgstAmt = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)
                                            TmpCurCol = TmpCurCol + 1
                                            TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                            If TmpCgstSgstAmt < 0 Then TmpCgstSgstAmt = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)
                                            TmpCurCol = TmpCurCol + 1
                                        End If
                                    End If
                                    ' The account split is written only on a voucher's first line,
                                    ' so its footers get each voucher once.
                                    If ReportFilters(13) = "Y" Then
                                        If Not IsDBNull(RsMasterMain.Fields("salesaccount").Value) Then
                                            TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("salesaccount").Value)
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        End If

                                        If Not IsDBNull(RsMasterMain.Fields("salesamt").Value) Then
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("salesamt").Value * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("salesamt").Value * (-1)), 2)
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        End If

                                        If Not IsDBNull(RsMasterMain.Fields("taxaccount").Value) Then
                                            TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("taxaccount").Value)
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        End If

                                        If Not IsDBNull(RsMasterMain.Fields("taxamount").Value) Then
                                            TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("taxamount").Value * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                            Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("taxamount").Value * (-1)), 2)
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        End If

                                    End If
                                Else

                                    ' Each block writes as many blanks as columns were added for
                                    ' it: three for non-India and five for India here, and four
                                    ' for the account split below.
                                    If ReportFilters(11) = "Y" Then
                                        If StockValuationReport.ReportState.Comp_Country <> "India" Then
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        Else
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                            TmpStrArr(0 + TmpCurCol) = ""
                                            TmpCurCol = TmpCurCol + 1
                                        End If
                                    End If


                                    If ReportFilters(13) = "Y" Then
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                        TmpStrArr(0 + TmpCurCol) = ""
                                        TmpCurCol = TmpCurCol + 1
                                    End If

                                End If

                                ' TempVchCode is updated only after both vchcode tests, which lets
                                ' the first line of each voucher fill its header and tax cells.
                                ' The next voucher's different code starts a new group.
                                TempVchCode = RsItemInfo.Fields("vchcode").Value
                                Dim mlsvt1 As New ListViewItem(TmpStrArr)
                                mlsvt1.Tag = RsMasterMain.Fields("Vchcode").Value & ";" & RsMasterMain.Fields("seriescode").Value & ";"
                                If ReportFilters(18) = "Y" And RsMasterMain.Fields("vchaproval").Value = 0 And RsMasterMain.Fields("vchaproval1").Value <> 0 Then
                                    mlsvt1.ForeColor = Color.Maroon
                                End If
                                ' Rows are added as they are built, so the list keeps each
                                ' voucher's item lines in query order.
                                MastList.Items.Add(mlsvt1)

                                RsItemInfo.MoveNext()

                            End If
                        Loop
                    End If
                    ' The item recordset is closed whether or not any item rows were written.
                    RsItemInfo.Close()
                Else

                    ' Voucher mode (filter 12 off) writes one row per voucher.
                    TmpCurCol = 0

                    ' A cancelled voucher shows only its date, its number and the word Cancelled
                    ' in the party column, and adds nothing to any footer.
                    If RsMasterMain.Fields("Cancelled").Value <> 0 Then
                        If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            TmpStrArr(0) = FormatCompanyDate(RsMasterMain.Fields("dated").Value)
                        Else
                            TmpStrArr(0) = Format(RsMasterMain.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        TmpStrArr(1) = Trim(RsMasterMain.Fields("vchno").Value)
                        TmpStrArr(2) = "Cancelled"
                    Else

                        ' setting  OtherAmt
                        tmpOtherAmt = 0
                        If Not IsDBNull(RsMasterMain.Fields("OtherAmt").Value) Then
                            ' Here OtherAmt is rounded to the currency decimals, and a NULL leaves
                            ' 0.
                            tmpOtherAmt = NumberToWords.FormatAmount(RsMasterMain.Fields("OtherAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            TmpStrArr(0 + TmpCurCol) = FormatCompanyDate(RsMasterMain.Fields("dated").Value)
                        Else
                            TmpStrArr(0 + TmpCurCol) = Format(RsMasterMain.Fields("dated").Value, "dd-MM-yyyy")
                        End If


                        TmpCurCol = TmpCurCol + 1
                        TmpStrArr(0 + TmpCurCol) = Trim(RsMasterMain.Fields("vchno").Value)

                        TmpCurCol = TmpCurCol + 1

                        If ReportFilters(15) = "Y" Then
                            ' The party name always lands in column 2, and TmpCurCol is then set
                            ' to 3 whether or not a name was found.
                            If Not IsDBNull(RsMasterMain.Fields("PartyBillShip").Value) Then TmpStrArr(2) = RsMasterMain.Fields("PartyBillShip").Value
                        Else
                            If Not IsDBNull(RsMasterMain.Fields("AccountName").Value) Then TmpStrArr(2) = RsMasterMain.Fields("AccountName").Value
                        End If

                        TmpCurCol = 3

                        ' The GST and mobile cells advance the index only when their columns
                        ' exist, the same way as in item mode.
                        If ReportFilters(9) = "Y" Then
                            If ReportFilters(15) = "Y" Then
                                If Not IsDBNull(RsMasterMain.Fields("gsttinBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("gsttinBillShip").Value
                                TmpCurCol = TmpCurCol + 1
                            Else
                                If Not IsDBNull(RsMasterMain.Fields("GstNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("GstNo").Value
                                TmpCurCol = TmpCurCol + 1
                            End If
                        End If
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(15) = "Y" Then
                                If Not IsDBNull(RsMasterMain.Fields("mobilenoBillShip").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("mobilenoBillShip").Value
                                TmpCurCol = TmpCurCol + 1
                            Else
                                If Not IsDBNull(RsMasterMain.Fields("MobileNo").Value) Then TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("MobileNo").Value
                                TmpCurCol = TmpCurCol + 1
                            End If
                        End If

                        ' Type and Bill Amount follow the optional cells, in the same order as in
                        ' item mode.
                        TmpStrArr(0 + TmpCurCol) = RsMasterMain.Fields("SalePurType").Value
                        TmpCurCol = TmpCurCol + 1

                        TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("GrandTotal").Value, 2)

                        ' Bill Amount is added to its footer once per voucher in this mode.
                        If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                        Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("GrandTotal").Value), 2)

                        TmpCurCol = TmpCurCol + 1

                        ' The tax block follows the item-mode layout, so the same headings serve
                        ' both modes.
                        If ReportFilters(11) = "Y" Then
                            Dim TmpCgstSgstAmt As Double = 0
                            If StockValuationReport.ReportState.Comp_Country <> "India" Then
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                ' Other Amt is GrandTotal minus the GST summary total, with no
                                ' special handling for a negative result in this mode.
                                TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)

                                TmpCurCol = TmpCurCol + 1
                            Else
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalTaxableAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalIgstAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalCgstAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + RecalculateBalance.Num(RsMasterMain.Fields("TotalSgstAmt").Value), 2)

                                TmpCurCol = TmpCurCol + 1
                                TmpCgstSgstAmt = RsMasterMain.Fields("GrandTotal").Value - tmpOtherAmt
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(TmpCgstSgstAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + TmpCgstSgstAmt, 2)

                                TmpCurCol = TmpCurCol + 1


                            End If
                        End If

                        ' The account split works as in item mode: amounts are negated, and a NULL
                        ' subquery gives a blank cell.
                        If ReportFilters(13) = "Y" Then
                            If Not IsDBNull(RsMasterMain.Fields("salesaccount").Value) Then
                                TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("salesaccount").Value)
                                TmpCurCol = TmpCurCol + 1
                            Else
                                TmpStrArr(0 + TmpCurCol) = ""
                                TmpCurCol = TmpCurCol + 1
                            End If

                            If Not IsDBNull(RsMasterMain.Fields("salesamt").Value) Then
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("salesamt").Value * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("salesamt").Value * (-1)), 2)
                                TmpCurCol = TmpCurCol + 1
                            Else
                                TmpStrArr(0 + TmpCurCol) = ""
                                TmpCurCol = TmpCurCol + 1
                            End If

                            If Not IsDBNull(RsMasterMain.Fields("taxaccount").Value) Then
                                TmpStrArr(0 + TmpCurCol) = AppGlobals.MasterData.MasterCode2Name(RsMasterMain.Fields("taxaccount").Value)
                                TmpCurCol = TmpCurCol + 1
                            Else
                                TmpStrArr(0 + TmpCurCol) = ""
                                TmpCurCol = TmpCurCol + 1
                            End If

                            If Not IsDBNull(RsMasterMain.Fields("taxamount").Value) Then
                                TmpStrArr(0 + TmpCurCol) = NumberToWords.FormatAmount(RsMasterMain.Fields("taxamount").Value * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(0 + TmpCurCol))) = 0 Then Throw_Total_Footer(0 + TmpCurCol) = 0
                                Throw_Total_Footer(0 + TmpCurCol) = NumberToWords.FormatAmount(Throw_Total_Footer(0 + TmpCurCol) + CDbl(RsMasterMain.Fields("taxamount").Value * (-1)), 2)
                                TmpCurCol = TmpCurCol + 1
                            Else
                                TmpStrArr(0 + TmpCurCol) = ""
                                TmpCurCol = TmpCurCol + 1
                            End If

                        End If

                    End If

                    ' Row colour is black for active vouchers and chocolate for cancelled ones.
                    ' Voucher mode doesn't use maroon.
                    Dim mlsvt1 As New ListViewItem(TmpStrArr)
                    mlsvt1.Tag = RsMasterMain.Fields("Vchcode").Value & ";" & RsMasterMain.Fields("seriescode").Value & ";"
                    If RsMasterMain.Fields("Cancelled").Value = 0 Then
                        mlsvt1.ForeColor = Color.Black
                    Else
                        mlsvt1.ForeColor = Color.Chocolate
                    End If

                    MastList.Items.Add(mlsvt1)

                End If

                ' In item mode, a cancelled voucher gets only this Cancelled row, since its item
                ' lines are skipped above.
                If ReportFilters(12) = "Y" Then
                    ' For a cancelled voucher the item loop was skipped, so TmpStrArr still holds
                    ' the blanks set at the start of this voucher and only the first three cells
                    ' are filled.
                    If RsMasterMain.Fields("Cancelled").Value <> 0 Then
                        If StockValuationReport.ReportState.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            TmpStrArr(0) = FormatCompanyDate(RsMasterMain.Fields("dated").Value)
                        Else
                            TmpStrArr(0) = Format(RsMasterMain.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        TmpStrArr(1) = Trim(RsMasterMain.Fields("vchno").Value)
                        TmpStrArr(2) = "Cancelled"
                        Dim mlsvt1 As New ListViewItem(TmpStrArr)
                        mlsvt1.Tag = RsMasterMain.Fields("Vchcode").Value & ";" & RsMasterMain.Fields("seriescode").Value & ";"
                        mlsvt1.ForeColor = Color.Chocolate
                        MastList.Items.Add(mlsvt1)
                    End If
                End If

                ' Filter 14 adds one green row after the voucher that lists its optional field
                ' names. This happens in both item and voucher modes.
                If ReportFilters(14) = "Y" Then

                    RsOtherInfo = New ADODB.Recordset
                    ' noofop is the series master's v14, which sets how many op fields are read
                    ' from the voucher's vchotherinfo row.
                    RsOtherInfo = AppGlobals.QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & RsMasterMain.Fields("seriescode").Value & ") as noofop from vchotherinfo as m where m.vchcode=" & RsMasterMain.Fields("vchcode").Value & "", 1)


                    ' OtherFldName builds the text shown in the green row, and it keeps its value
                    ' across the records of this recordset.
                    Dim tmpICol As Integer = 0
                    Dim noofotherinfo As Integer = 0
                    Dim OtherFldName As String = ""


                    If RsOtherInfo.RecordCount > 0 Then
                        Do While Not RsOtherInfo.EOF

                            ' The buffer is cleared for each other-info record, so the green row
                            ' holds only the party cell set after the loop.
                            TmpStrArr(0) = ""
                            TmpStrArr(1) = ""
                            TmpStrArr(2) = ""
                            TmpStrArr(3) = ""
                            TmpStrArr(4) = ""
                            TmpStrArr(5) = ""
                            TmpStrArr(6) = ""
                            TmpStrArr(7) = ""
                            TmpStrArr(8) = ""
                            TmpStrArr(9) = ""
                            TmpStrArr(10) = ""
                            TmpStrArr(11) = ""
                            TmpStrArr(12) = ""
                            TmpStrArr(13) = ""
                            TmpStrArr(14) = ""
                            TmpStrArr(15) = ""
                            TmpStrArr(16) = ""
                            TmpStrArr(17) = ""
                            TmpStrArr(18) = ""
                            TmpStrArr(19) = ""
                            TmpStrArr(20) = ""
                            TmpStrArr(21) = ""
                            TmpStrArr(22) = ""

                            ' noofop is read per record, though every record carries the same
                            ' series value.
                            noofotherinfo = RsOtherInfo.Fields("noofop").Value
                            ' For a noofop of 3 the loop joins the op1, op2 and op3 names with " ,
                            ' ", giving A , B , C. The text restarts at tmpICol 1, so with several
                            ' vchotherinfo rows the list shows the last row's names. A count of 0
                            ' leaves the text unchanged.
                            For tmpICol = 1 To noofotherinfo


                                If tmpICol = 1 Then
                                    ' MasterOptFldCode2Name turns each stored op code into its
                                    ' display name.
                                    OtherFldName = AppGlobals.MasterData.MasterOptFldCode2Name(RsOtherInfo.Fields("op" & tmpICol & "").Value)
                                Else
                                    OtherFldName = OtherFldName & " , " & AppGlobals.MasterData.MasterOptFldCode2Name(RsOtherInfo.Fields("op" & tmpICol & "").Value)

                                End If


                            Next

                            RsOtherInfo.MoveNext()
                        Loop

                        ' The joined names go in the party column. The row has no Tag and adds
                        ' nothing to the footers.
                        TmpStrArr(2) = OtherFldName
                        Dim mlsvt1 As New ListViewItem(TmpStrArr)
                        mlsvt1.ForeColor = Color.Green
                        MastList.Items.Add(mlsvt1)
                    End If
                    ' RsOtherInfo is closed whether or not it returned rows.
                    RsOtherInfo.Close()

                End If


                ' This moves to the next voucher. Every branch above ends by this step, unless an
                ' abort has already returned.
                RsMasterMain.MoveNext()
            Loop
        End If
        ' The main recordset is closed after the last voucher, or right away when the query
        ' returned none.
        RsMasterMain.Close()


        ' Both flags are raised at the end, as in the early exit, so after a full run the state
        ' reads the same as after a skipped one.
        StockValuationReport.ReportState.tmpentercnt = True
        StockValuationReport.ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
