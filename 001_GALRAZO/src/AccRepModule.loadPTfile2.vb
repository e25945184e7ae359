' Fills a list view with a report of trantype 1, voucher type 9 lines, writing one row for each
' parameter detail row of a line, or one row for the line itself when it has no detail rows. The
' method first applies the reload guard. It then rebuilds the columns from the inventory settings,
' writes header labels from the filter list, and builds one SQL query whose filters come from that
' same list. Each voucher line returned starts a second query against itemparameterdetails. Row
' cells are written in exactly the column order set up earlier, so columns and cells must change
' together. It ends by setting the same report flags and hiding the progress bar as the early exit
' does.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: slot 0 is the party mode (ALL, GROUP, ONE, SELECTED or
    ''' CATEGORY), slot 1 the group name, slot 2 the account or category name, slot 3 the range
    ''' mode, slots 4 and 6 the voucher-number bounds and slots 5 and 7 the date bounds.
    ''' ReportReload is written back to the caller.
    ''' </summary>
    Public Sub loadPTfile2(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim RowNameList() As String
        Dim Litem As ListViewItem
        Dim rsEntry As ADODB.Recordset
        Dim rsTemp As ADODB.Recordset
        Dim strsql As String
        Dim icnt, i As Double
        Dim GuidValue As System.Guid

        ' With the refresh box ticked, only a call made while ReportReload is False builds the
        ' report; later ticked calls set the completion flags, hide the progress bar and return
        ' without touching the list. With the box unticked the report always runs, and
        ' ReportReload is set to True in both running cases.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "PT File"

        ' Items and columns are both cleared because the columns are rebuilt below on every run;
        ' Refresh repaints the empty list before the slow queries start.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        StockValuationReport.fillHeadFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The eight leading columns are always present, and their order is the order of the first
        ' eight cells written for each row, starting at index 0.
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Party GSTIN", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Grand Total", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Item Sr No.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("SKU Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("SKU Code", 100, HorizontalAlignment.Left)

        ' Parameter columns appear only when ParameterDetails is on and NumberofParameter is 1 to
        ' 5; any other count adds none. Both row builders below test the same conditions, so each
        ' row has the same width as the header.
        If AppGlobals.InventorySettings.ParameterDetails = True Then
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
            End If
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
            End If
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
            End If
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
            End If
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)
            End If
        End If


        ' Barcode and lot columns sit between the parameter columns and MRP, and each flag is
        ' tested again in both row builders to keep the cells aligned.
        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then
            MastList.Columns.Add("UBC", 100, HorizontalAlignment.Left)
        End If


        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainLotNumber = True Then
            MastList.Columns.Add("Lot No.", 100, HorizontalAlignment.Left)
        End If

        ' Fourteen trailing columns always follow. Net Price is filled from the detail field v4
        ' and Amount from the line field v151, not from fields named like the headers.
        MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Discount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Net Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Amt", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("GST %", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("CGST %", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("SGST %", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("IGST %", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header3.Text = "From : " & StockValuationReport.modify_date_as_word(CDate(ReportFilters.Item(5))) & " To : " & StockValuationReport.modify_date_as_word(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If

        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(2)
        End If


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call StockValuationReport.genReportData("PTfile", MastList)

        ' RowNameList has 36 slots (0 to 35), enough for the widest layout: 8 leading + 5
        ' parameters + barcode + lot + 14 trailing = 29 cells. The ListViewItem takes slot 0 as
        ' its text and the rest as subitems.
        ReDim RowNameList(35)
        Litem = New ListViewItem

        ' The query returns one row per tran2 voucher line. Scalar subqueries fetch the party name
        ' and its t10 value through the voucher header's v1, the voucher total from tran1.amount,
        ' and the item name and alias as SKU name and code. Taxable amount, GST rates and GST
        ' amounts come from gstsummary, matched on item code, voucher code and line number.
        strsql = "Select vchno, dated, vchcode,srno,mastercode1, "
        strsql = strsql & " (select name from master1 where code in (select v1 from tran1 as m where m.vchcode=tran2.vchcode)) as partyName,"
        strsql = strsql & " (select name from master1 as m where m.code=tran2.mastercode1) as itemName,"
        strsql = strsql & " (select t10 from master1 where code in (select v1 from tran1 as m where m.vchcode=tran2.vchcode)) as gstNo,"
        strsql = strsql & " (select amount from tran1 as m where m.vchcode=tran2.vchcode) as grandTotal,"
        strsql = strsql & " (select alias from master1 as m where m.code=tran2.mastercode1) as skuCode, v145 as qty,v151,"
        strsql = strsql & " (select actualAmt from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as TaxableAmt,"
        strsql = strsql & " (select taxrate from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as gstPer,"
        strsql = strsql & " (select cgstper from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as cgstPer,"
        strsql = strsql & " (select cgstamt from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as cgstAmt,"
        strsql = strsql & " (select sgstper from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as sgstPer,"
        strsql = strsql & " (select sgstamt from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as sgstAmt,"
        strsql = strsql & " (select igstper from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as igstPer,"
        strsql = strsql & " (select igstamt from gstsummary as m where m.itemcode=tran2.mastercode1 and m.vchcode=tran2.vchcode and m.srno=tran2.srno) as igstAmt"

        ' Only trantype 1 rows of voucher type 9 are read, and the party filters below also
        ' restrict tran1 to vchtype 9.
        strsql = strsql & " from tran2 where trantype=1 and vchtype in(9) "

        ' Date-Wise bounds include both ends. Voucher-Wise compares left-trimmed voucher numbers
        ' as text, so a range from 5 to 9 leaves out 10 because '10' sorts before '5'; single
        ' quotes in the bounds are doubled. Any other value in slot 3 adds no range.
        If ReportFilters.Item(3) = "Date-Wise" Then
            strsql = strsql & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(5)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & ""
        ElseIf ReportFilters.Item(3) = "Voucher-Wise" Then
            strsql = strsql & " and ltrim(vchno)>='" & Replace(CStr(ReportFilters.Item(4)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters.Item(6)), "'", "''") & "' "
        End If

        ' Each party filter keeps only voucher codes whose tran1 header points through v1 at a
        ' matching mastertype 2 account; ALL adds no condition.
        If ReportFilters.Item(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' The text from GetSubGroupCodes is followed directly by -1, so the IN list is at
            ' least (-1). Any non-empty text returned must therefore end in a separator for the
            ' SQL to parse.
            strsql = strsql & " and vchcode in (select vchcode from tran1 where vchtype=9 and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GetSubGroupCodes(ReportFilters.Item(1), False) & "-1)) )  "
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' ONE matches the account by either name or alias, with quotes doubled in both
            ' comparisons.
            strsql = strsql & " and vchcode in (select vchcode from tran1 where vchtype=9 and v1 in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "')) ) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' SELECTED places TempSelectedAccount into the IN list as it stands, so it must
            ' already be a comma-separated list of account codes.
            strsql = strsql & " and vchcode in (select vchcode from tran1 where vchtype=9 and v1 in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") )  "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' CATEGORY turns the category name in slot 2 into codes with MasterName2Code and keeps
            ' accounts linked to those codes in mastercategory.
            strsql = strsql & " and vchcode in (select vchcode from tran1 where vchtype=9 and v1 in (select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")) )  "
        End If

        ' Sorting by date, voucher number, voucher code and line number keeps each voucher's lines
        ' together and in line order in the list.
        strsql = strsql & " order by dated, vchno, vchcode,srno "

        icnt = 0
        GuidValue = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rsEntry = New ADODB.Recordset


        GuidValue = New System.Guid("00000535-0000-0010-8000-00AA006D2EA4")
        rsTemp = New ADODB.Recordset
        ' The outer loop runs only when RecordCount reports rows. It then walks rsEntry to EOF,
        ' moving on once a line's rows are written.
        rsEntry = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)
        If rsEntry.RecordCount > 0 Then
            While (rsEntry.EOF = False)

                ' A line's detail rows are found by its voucher code and by itemsrno equal to the
                ' line's srno; both values are inserted into the SQL without quotes.
                strsql = "Select para1,para2,para3,para4,para5,bcn,lotNo, itemsrno,mrp,saleprice1,saleprice2,saleprice3,mainqty,listprice,discount,v4,v5 from itemparameterdetails"
                strsql = strsql & " where vchcode=" & rsEntry.Fields("vchcode").Value & "  and itemsrno=" & rsEntry.Fields("srno").Value & " "
                ' The date range from slots 5 and 7 applies here except in Voucher-Wise mode. Detail
                ' rows dated outside it are skipped, and if none are left the line falls back to
                ' the single row without details.
                If ReportFilters.Item(3) <> "Voucher-Wise" Then
                    strsql = strsql & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(5)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & ""
                End If

                rsTemp = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)
                ' Each detail row becomes its own list row. A line with three detail rows
                ' therefore shows three rows that repeat the voucher, party, item, line-level tax
                ' and Amount values, while MRP, Qty, prices, parameters, barcode and lot come from
                ' each detail row.
                If rsTemp.RecordCount > 0 Then
                    While (rsTemp.EOF = False)

                        RowNameList(0) = ""
                        RowNameList(1) = ""
                        RowNameList(2) = ""
                        RowNameList(3) = ""
                        RowNameList(4) = ""
                        RowNameList(5) = ""
                        RowNameList(6) = ""
                        RowNameList(7) = ""
                        RowNameList(8) = ""
                        RowNameList(9) = ""
                        RowNameList(10) = ""

                        ' i is the running cell index: each cell is written and then i advances,
                        ' so cells land in the column order built above.
                        i = 0

                        RowNameList(i) = Trim(rsEntry.Fields("vchno").Value)
                        i += 1

                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            RowNameList(i) = StockValuationReport.modify_date_as_word(CDate(rsEntry.Fields("dated").Value))
                        Else
                            RowNameList(i) = Format(rsEntry.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        i += 1

                        RowNameList(i) = rsEntry.Fields("partyName").Value
                        i += 1

                        RowNameList(i) = rsEntry.Fields("gstNo").Value
                        i += 1

                        ' Grand Total is the whole voucher's amount from tran1, repeated on every
                        ' row of that voucher.
                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("grandTotal").Value, 2)
                        i += 1

                        ' Item Sr No. comes from the detail row here and from tran2.srno in the
                        ' fallback row; the detail query's filter makes the two equal.
                        RowNameList(i) = rsTemp.Fields("itemsrno").Value
                        i += 1

                        RowNameList(i) = rsEntry.Fields("itemName").Value
                        i += 1

                        RowNameList(i) = rsEntry.Fields("skuCode").Value
                        i += 1

                        If AppGlobals.InventorySettings.ParameterDetails = True Then
                            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                ' Parameter values are stored as codes and shown as names through
                                ' MasterParameterCode2Name, one cell for each configured
                                ' parameter.
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                                i += 1
                            End If
                            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                                i += 1
                            End If
                            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                                i += 1
                            End If
                            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                                i += 1
                            End If
                            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                                i += 1
                                RowNameList(i) = AppGlobals.MasterData.MasterParameterCode2Name(rsTemp.Fields("para5").Value)
                                i += 1
                            End If
                        End If

                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then
                            ' The detail row's bcn field fills the UBC column.
                            RowNameList(i) = rsTemp.Fields("bcn").Value
                            i += 1
                        End If

                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainLotNumber = True Then
                            RowNameList(i) = rsTemp.Fields("lotNo").Value
                            i += 1
                        End If

                        RowNameList(i) = NumberToWords.FormatAmount(rsTemp.Fields("mrp").Value, 2)
                        i += 1

                        ' The quantity is negated before formatting: a mainqty of -5 is passed to
                        ' FormatAmount as 5. MRP, list price, discount and v4 are formatted
                        ' without a sign change.
                        RowNameList(i) = NumberToWords.FormatAmount(rsTemp.Fields("mainqty").Value * (-1), 2)
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsTemp.Fields("listprice").Value, 2)
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsTemp.Fields("discount").Value, 2)
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsTemp.Fields("v4").Value, 2)
                        i += 1

                        ' Taxable amount and the GST figures come from the line's gstsummary row,
                        ' not from the detail row. The amounts are negated like the quantity.
                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("TaxableAmt").Value * (-1), 2)
                        i += 1

                        ' Rates are copied as the query returns them, without FormatAmount.
                        RowNameList(i) = rsEntry.Fields("gstPer").Value
                        i += 1

                        RowNameList(i) = rsEntry.Fields("cgstPer").Value
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("cgstAmt").Value * (-1), 2)
                        i += 1

                        RowNameList(i) = rsEntry.Fields("sgstPer").Value
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("sgstAmt").Value * (-1), 2)
                        i += 1

                        RowNameList(i) = rsEntry.Fields("igstPer").Value
                        i += 1

                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("igstAmt").Value * (-1), 2)
                        i += 1

                        ' Amount is the line's v151, formatted without negation, unlike Qty and
                        ' the tax amounts.
                        RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("v151").Value, 2)
                        i += 1

                        ' Each row gets its own ListViewItem, built from the current contents of
                        ' RowNameList.
                        Litem = New ListViewItem(RowNameList)
                        MastList.Items.Add(Litem)


                        rsTemp.MoveNext()
                    End While
                Else
                    ' A line without detail rows still gets one row in exactly the detail row's
                    ' cell order, so the columns stay aligned; the parameter, barcode and lot
                    ' cells are left blank.
                    RowNameList(0) = ""
                    RowNameList(1) = ""
                    RowNameList(2) = ""
                    RowNameList(3) = ""
                    RowNameList(4) = ""
                    RowNameList(5) = ""
                    RowNameList(6) = ""
                    RowNameList(7) = ""
                    RowNameList(8) = ""
                    RowNameList(9) = ""
                    RowNameList(10) = ""

                    i = 0

                    RowNameList(i) = Trim(rsEntry.Fields("vchno").Value)
                    i += 1

                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        RowNameList(i) = StockValuationReport.modify_date_as_word(CDate(rsEntry.Fields("dated").Value))
                    Else
                        RowNameList(i) = Format(rsEntry.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i += 1

                    RowNameList(i) = rsEntry.Fields("partyName").Value
                    i += 1

                    RowNameList(i) = rsEntry.Fields("gstNo").Value
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("grandTotal").Value, 2)
                    i += 1

                    ' With no detail row, Item Sr No. is the line's own srno.
                    RowNameList(i) = rsEntry.Fields("srno").Value
                    i += 1

                    RowNameList(i) = rsEntry.Fields("itemName").Value
                    i += 1

                    RowNameList(i) = rsEntry.Fields("skuCode").Value
                    i += 1

                    If AppGlobals.InventorySettings.ParameterDetails = True Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                            RowNameList(i) = ""
                            i += 1
                        End If
                        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                        End If
                        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                        End If
                        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                        End If
                        If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                            RowNameList(i) = ""
                            i += 1
                        End If
                    End If

                    If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then
                        RowNameList(i) = ""
                        i += 1
                    End If

                    If AppGlobals.InventorySettings.udtInvParameterDet.MaintainLotNumber = True Then
                        RowNameList(i) = ""
                        i += 1
                    End If

                    ' MRP, List Price, Discount and Net Price have no source without a detail row
                    ' and are shown as FormatAmount of 0.
                    RowNameList(i) = NumberToWords.FormatAmount(0, 2)
                    i += 1

                    ' Qty comes from the line's v145 and is negated, so a stored -2 is passed to
                    ' FormatAmount as 2.
                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("qty").Value * (-1), 2)
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(0, 2)
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(0, 2)
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(0, 2)
                    i += 1

                    ' The tax cells below use the same line-level gstsummary values and sign
                    ' handling as the detail rows.
                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("TaxableAmt").Value * (-1), 2)
                    i += 1

                    RowNameList(i) = rsEntry.Fields("gstPer").Value
                    i += 1

                    RowNameList(i) = rsEntry.Fields("cgstPer").Value
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("cgstAmt").Value * (-1), 2)
                    i += 1

                    RowNameList(i) = rsEntry.Fields("sgstPer").Value
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("sgstAmt").Value * (-1), 2)
                    i += 1

                    RowNameList(i) = rsEntry.Fields("igstPer").Value
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("igstAmt").Value * (-1), 2)
                    i += 1

                    RowNameList(i) = NumberToWords.FormatAmount(rsEntry.Fields("v151").Value, 2)
                    i += 1

                    Litem = New ListViewItem(RowNameList)
                    MastList.Items.Add(Litem)

                End If

                ' The next voucher line is read only after every row for the current line has been
                ' added.
                rsEntry.MoveNext()
            End While
        End If

        ' View settings are applied again after loading. The two report flags and the hidden
        ' progress bar match the early exit, so callers see the same finished state on both paths,
        ' and DoEvents lets the pending repaint run.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
