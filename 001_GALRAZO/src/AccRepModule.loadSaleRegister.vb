' Fills a ListView with the sales register. Column headers are chosen from the ReportFilters
' switches and company settings, one SQL string is built to match those columns, and each returned
' record becomes a row through a positional string array. The header columns, the SELECT list, the
' GROUP BY list, the optional union branch and the row-filling code must all add or skip the same
' columns in the same order, because cells are addressed only by the running ColNo index.
' Per-voucher state (the previous Vchcode and the account and tax figures) carries across loop
' iterations, so voucher-level cells and the footer totals in Throw_Total_Footer are taken once
' per voucher. ReportReload and ReportState.reportAbort/tmpentercnt link the method to its caller
' for reruns and cancellation, and SqlColumnName and NumericCodeList limit the two caller-supplied
' pieces that are spliced into SQL text.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the account scope (ONE, ALL, GROUP, SELECTED,
    ''' CATEGORY); 1 is the group name and 2 the account or category name; 3 and 4 are the
    ''' sales-type scope and name; 5 is a series name or --All Series--; 6 and 7 are the date range;
    ''' 8 is the account-name column; 9 to 25 are Y/N switches for optional columns and filters.
    ''' Throw_Total_Footer is indexed by the same column positions as the ListView and receives
    ''' running totals as formatted text.
    ''' </summary>
    Public Sub loadSaleRegister(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Handles a repeat request. When the refresh box is ticked and an earlier run has already
        ' set ReportReload, nothing is rebuilt. The method sets the same end-of-run flags as a
        ' finished run, hides the progress bar and lets DoEvents repaint the UI before returning.
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' ReportReload is ByRef, so this sets the caller's flag. A later call with RefreshReport
        ' ticked takes the early exit above until the caller clears the flag.
        ReportReload = True

        'VchType 9=Sales

        LableHading.Text = "Sales Register"
        ' Items and columns are both cleared because the column set depends on the switches and
        ' settings and is rebuilt from scratch on every run. Leftover columns would shift every
        ' position that the row loop writes to.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call CreateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim saleAmt As Double
        saleAmt = CDbl("99999999999.99")
        Dim saleTax As Double
        Dim Sno As Integer = 0
        ' ColNo is the running column position. It indexes both fieldvalue and Throw_Total_Footer,
        ' and on every row it must advance by one for each column added in this header section, in
        ' the same order.
        Dim ColNo As Double
        ' Date, Vch No and Party Name are always present at positions 0, 1 and 2. The row loop
        ' fills them, or writes blanks on continuation rows, before any optional column.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 230, HorizontalAlignment.Left)
        ' City and State are both governed by switch 20 and are added as a pair, so the row code
        ' always writes or skips two positions together.
        If ReportFilters(20) = "Y" Then MastList.Columns.Add("City", 100, HorizontalAlignment.Left)
        If ReportFilters(20) = "Y" Then MastList.Columns.Add("State", 100, HorizontalAlignment.Left)
        ' Only the caption differs between VAT and the other GST types. The query selects the
        ' matching master field (mm1.t7 or mm1.t10) under the same condition and aliases it GstNo
        ' either way, so the row code reads a single name.
        If Not ReportState.Comp_GSTType = "VAT" Then
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
        Else
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        If ReportFilters(21) = "Y" Then MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
        ' Bill Amount sits here for every country except Pakistan. For Pakistan it appears here
        ' only when the tax breakdown (switch 11) is N; otherwise it moves to the end of the tax
        ' block below. The row loop repeats this exact condition when it writes GrandTotal into
        ' this position, and it repeats it again when continuation rows skip the position.
        If ReportState.Comp_Country = "Pakistan" Then
            If ReportFilters(11) = "N" Then MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(22) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        ' Item detail (switch 12) adds Item Name, Qty, an optional List Price, optional discount
        ' and markup columns, and Rate. It also stops the query from restricting rows to srno = 1,
        ' so each item line arrives as its own record.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(18) = "Y" Then MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
            If ReportFilters(19) = "Y" Then
                ' The discount and markup columns each need both switch 19 and the matching
                ' inventory setting. The row code tests the same pair of conditions, so the
                ' positions stay aligned.
                If InventorySettings.EnableItemWiseDiscount = True Then MastList.Columns.Add("Comp. Discount", 100, HorizontalAlignment.Right)
                If InventorySettings.EnableItemWiseMarkup = True Then MastList.Columns.Add("Comp. Markup", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        End If
        ' The tax block differs by country. Pakistan gets Taxable Amt, Tax Amt, Other Amt and Bill
        ' Amount, which is 4 columns. India gets Taxable Amount, IGST, CGST, SGST or UTGST,
        ' optional Cess and Acess, and Other Amt, which is 5 plus the options. Any other country
        ' gets Taxable Amt, VAT Amt, Import Tax, optional Cess and Acess, and Other Amt, which is
        ' 4 plus the options. Continuation rows in the loop skip the block using these same
        ' counts.
        If ReportFilters(11) = "Y" Then
            If ReportState.Comp_Country = "Pakistan" Then
                ' For Pakistan the row loop fills these four columns in order with
                ' TotalTaxableAmt, TotalSgstAmt, the derived bill amount and GrandTotal.
                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            ElseIf Not ReportState.Comp_Country = "India" Then '######## Other Country Other Than Pakistan And India
                ' In this branch the row loop puts TotalSgstAmt under VAT Amt, TotalIgstAmt under
                ' Import Tax, and the derived bill amount under Other Amt.
                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("VAT Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Import Tax", 120, HorizontalAlignment.Right)
                If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            Else  '###### Only India
                ' India fills these columns in order from TotalTaxableAmt, TotalIgstAmt,
                ' TotalCgstAmt and TotalSgstAmt, then the optional cess totals, and finally the
                ' derived bill amount under Other Amt.
                MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
                ' Only the caption changes with Comp_UTState; either caption is filled from
                ' TotalSgstAmt.
                If ReportState.Comp_UTState Then
                    MastList.Columns.Add("UTGST Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                End If
                If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            End If
        End If
        ' These four columns are not filled from the main query. Their values come from two extra
        ' per-voucher queries that run in the loop on the first row of each voucher.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sales Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
        End If

        ' User name and entry time come from CheckList subqueries in the main SELECT.
        If ReportFilters(24) = "Y" Then
            MastList.Columns.Add("User Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date Time", 120, HorizontalAlignment.Left)
        End If

        ' tmpSelStr collects the extra columns that the SELECT uses outside the aggregates, and it
        ' is appended to the GROUP BY list. It starts as a space and every piece begins with a
        ' comma, so it can follow the fixed GROUP BY columns directly.
        Dim tmpSelStr As String = " "

        ' op1 to op20 mark which optional voucher fields are shown, and each opNStr holds that
        ' field's column caption. They all stay off unless switch 14 is Y.
        Dim op1, op2, op3, op4, op5, op6, op7, op8, op9, op10, op11, op12, op13, op14, op15, op16, op17, op18, op19, op20 As Boolean
        Dim op1Str, op2Str, op3Str, op4Str, op5Str, op6Str, op7Str, op8Str, op9Str, op10Str, op11Str, op12Str, op13Str, op14Str, op15Str, op16Str, op17Str, op18Str, op19Str, op20Str As String

        If ReportFilters(14) = "Y" Then

            ' With all series selected there is no single series configuration to read, so all
            ' twenty optional fields are shown under the generic captions Op1 to Op20.
            If ReportFilters(5) = "--All Series--" Then
                op1 = True
                op2 = True
                op3 = True
                op4 = True
                op5 = True
                op6 = True
                op7 = True
                op8 = True
                op9 = True
                op10 = True
                op11 = True
                op12 = True
                op13 = True
                op14 = True
                op15 = True
                op16 = True
                op17 = True
                op18 = True
                op19 = True
                op20 = True

                op1Str = "Op1"
                op2Str = "Op2"
                op3Str = "Op3"
                op4Str = "Op4"
                op5Str = "Op5"
                op6Str = "Op6"
                op7Str = "Op7"
                op8Str = "Op8"
                op9Str = "Op9"
                op10Str = "Op10"
                op11Str = "Op11"
                op12Str = "Op12"
                op13Str = "Op13"
                op14Str = "Op14"
                op15Str = "Op15"
                op16Str = "Op16"
                op17Str = "Op17"
                op18Str = "Op18"
                op19Str = "Op19"
                op20Str = "Op20"

            Else
                ' For a single series, its configuration (found through the series code for
                ' voucher type 9) says how many optional fields it uses. OptFld = n turns on op1
                ' to opn; for example, 3 shows three columns. Any value outside 1 to 20 turns none
                ' on. _voucherSeriesConfig is a class field, so it keeps this series'
                ' configuration after the method ends.
                _voucherSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 9), "OptionalWindow", 0)

                If _voucherSeriesConfig.OptFld = 1 Then
                    op1 = True
                ElseIf _voucherSeriesConfig.OptFld = 2 Then
                    op1 = True : op2 = True
                ElseIf _voucherSeriesConfig.OptFld = 3 Then
                    op1 = True : op2 = True : op3 = True
                ElseIf _voucherSeriesConfig.OptFld = 4 Then
                    op1 = True : op2 = True : op3 = True : op4 = True
                ElseIf _voucherSeriesConfig.OptFld = 5 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True
                ElseIf _voucherSeriesConfig.OptFld = 6 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True
                ElseIf _voucherSeriesConfig.OptFld = 7 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True
                ElseIf _voucherSeriesConfig.OptFld = 8 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True
                ElseIf _voucherSeriesConfig.OptFld = 9 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                ElseIf _voucherSeriesConfig.OptFld = 10 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True
                ElseIf _voucherSeriesConfig.OptFld = 11 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True
                ElseIf _voucherSeriesConfig.OptFld = 12 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True
                ElseIf _voucherSeriesConfig.OptFld = 13 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True
                ElseIf _voucherSeriesConfig.OptFld = 14 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True
                ElseIf _voucherSeriesConfig.OptFld = 15 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True
                ElseIf _voucherSeriesConfig.OptFld = 16 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True : op16 = True
                ElseIf _voucherSeriesConfig.OptFld = 17 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True : op16 = True : op17 = True
                ElseIf _voucherSeriesConfig.OptFld = 18 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True : op16 = True : op17 = True : op18 = True
                ElseIf _voucherSeriesConfig.OptFld = 19 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True : op16 = True : op17 = True : op18 = True
                    op19 = True
                ElseIf _voucherSeriesConfig.OptFld = 20 Then
                    op1 = True : op2 = True : op3 = True : op4 = True : op5 = True : op6 = True : op7 = True : op8 = True : op9 = True
                    op10 = True : op11 = True : op12 = True : op13 = True : op14 = True : op15 = True : op16 = True : op17 = True : op18 = True
                    op19 = True : op20 = True
                End If

                ' Captions come from udtMasterOptionalFld, whose index is one less than the op
                ' number. Only enabled fields are read, so the array is accessed only up to index
                ' OptFld - 1.
                If op1 = True Then op1Str = _voucherSeriesConfig.udtMasterOptionalFld(0).Caption
                If op2 = True Then op2Str = _voucherSeriesConfig.udtMasterOptionalFld(1).Caption
                If op3 = True Then op3Str = _voucherSeriesConfig.udtMasterOptionalFld(2).Caption
                If op4 = True Then op4Str = _voucherSeriesConfig.udtMasterOptionalFld(3).Caption
                If op5 = True Then op5Str = _voucherSeriesConfig.udtMasterOptionalFld(4).Caption
                If op6 = True Then op6Str = _voucherSeriesConfig.udtMasterOptionalFld(5).Caption
                If op7 = True Then op7Str = _voucherSeriesConfig.udtMasterOptionalFld(6).Caption
                If op8 = True Then op8Str = _voucherSeriesConfig.udtMasterOptionalFld(7).Caption
                If op9 = True Then op9Str = _voucherSeriesConfig.udtMasterOptionalFld(8).Caption
                If op10 = True Then op10Str = _voucherSeriesConfig.udtMasterOptionalFld(9).Caption
                If op11 = True Then op11Str = _voucherSeriesConfig.udtMasterOptionalFld(10).Caption
                If op12 = True Then op12Str = _voucherSeriesConfig.udtMasterOptionalFld(11).Caption
                If op13 = True Then op13Str = _voucherSeriesConfig.udtMasterOptionalFld(12).Caption
                If op14 = True Then op14Str = _voucherSeriesConfig.udtMasterOptionalFld(13).Caption
                If op15 = True Then op15Str = _voucherSeriesConfig.udtMasterOptionalFld(14).Caption
                If op16 = True Then op16Str = _voucherSeriesConfig.udtMasterOptionalFld(15).Caption
                If op17 = True Then op17Str = _voucherSeriesConfig.udtMasterOptionalFld(16).Caption
                If op18 = True Then op18Str = _voucherSeriesConfig.udtMasterOptionalFld(17).Caption
                If op19 = True Then op19Str = _voucherSeriesConfig.udtMasterOptionalFld(18).Caption
                If op20 = True Then op20Str = _voucherSeriesConfig.udtMasterOptionalFld(19).Caption

            End If

            ' Each enabled optional field adds one column and adds vch1.OpN to the GROUP BY text,
            ' in op1 to op20 order. The SELECT and the row loop walk the same order and read the
            ' values back as opf1 to opf20.
            If op1 = True Then
                MastList.Columns.Add(op1Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op1 "
            End If
            If op2 = True Then
                MastList.Columns.Add(op2Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op2 "
            End If
            If op3 = True Then
                MastList.Columns.Add(op3Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op3 "
            End If
            If op4 = True Then
                MastList.Columns.Add(op4Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op4 "
            End If
            If op5 = True Then
                MastList.Columns.Add(op5Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op5 "
            End If
            If op6 = True Then
                MastList.Columns.Add(op6Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op6 "
            End If
            If op7 = True Then
                MastList.Columns.Add(op7Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op7 "
            End If
            If op8 = True Then
                MastList.Columns.Add(op8Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op8 "
            End If
            If op9 = True Then
                MastList.Columns.Add(op9Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op9 "
            End If
            If op10 = True Then
                MastList.Columns.Add(op10Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op10 "
            End If
            If op11 = True Then
                MastList.Columns.Add(op11Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op11 "
            End If
            If op12 = True Then
                MastList.Columns.Add(op12Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op12 "
            End If
            If op13 = True Then
                MastList.Columns.Add(op13Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op13 "
            End If
            If op14 = True Then
                MastList.Columns.Add(op14Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op14 "
            End If
            If op15 = True Then
                MastList.Columns.Add(op15Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op15 "
            End If
            If op16 = True Then
                MastList.Columns.Add(op16Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op16 "
            End If
            If op17 = True Then
                MastList.Columns.Add(op17Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op17 "
            End If
            If op18 = True Then
                MastList.Columns.Add(op18Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op18 "
            End If
            If op19 = True Then
                MastList.Columns.Add(op19Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op19 "
            End If
            If op20 = True Then
                MastList.Columns.Add(op20Str, 100, HorizontalAlignment.Left)
                tmpSelStr = tmpSelStr & ",vch1.Op20 "
            End If
        End If

        ' Grid settings and the stored widths are applied only after the full column set exists,
        ' using the key SalesRegister.
        Call SetListGrid(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call GetColumnWidth("SalesRegister", MastList)

        ' fieldvalue holds one row's cell texts by column position, with slots 0 to 55. The whole
        ' array is later passed as a row, so it has to be reset for each record.
        Dim fieldvalue(55) As String

        ' salestr lists the t2.trantype values the main query accepts: 1 alone, or 1 and 1001 when
        ' switch 25 is Y.
        Dim salestr As String = "1"

        If ReportFilters(25) = "Y" Then
            salestr = "1,1001"
        End If

        Call CreateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The header captions describe the filters in force. The same ReportFilters(0) values
        ' drive the account conditions in both halves of the query.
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

        If ReportFilters(3) = "ONE" Then
            Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
        Else
            Lbl_Header3.Text = "Sales Type : " & "All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters(5)

        ' When the company date type equals DateFormatTag, the range is shown through
        ' ConvertADToBS; otherwise it is shown as dd-MM-yyyy. Row dates in the loop follow the
        ' same rule.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & ConvertADToBS(ReportFilters(6)) & " To : " & ConvertADToBS(ReportFilters(7))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If

        ' The account-name column comes from the caller and is spliced into SQL text, so it first
        ' goes through SqlColumnName. A value that is not a plain identifier throws
        ' ArgumentException here, before the query is built or run.
        Dim accountNameColumn As String = SqlColumnName(ReportFilters(8))
        ' The selected-account list is reduced to integer codes before it is placed in an IN list.
        ' The list is built for every scope but is used only when the scope is SELECTED.
        Dim selectedAccountCodes As String = NumericCodeList(ReportState.TempSelectedAccount)

        ' The overall shape is select * from ( select * from ( main Tran2 query ) as vv2 [union
        ' all rows from tran1] ) as v order by. CCVch is 0 for main rows and 1 for union rows, and
        ' the loop uses it for the row colour. vchaproval and vchaproval1 carry t1.v40 and
        ' t1.ApprovalStatus for the approval highlighting.
        Dim strQuery As String = " select * from (select * from ( select t2.dated,t2.vchno,t2.vchcode,t2.srno, 0 as CCVch,t2.vchtype, t1.v40   as vchaproval, t1.ApprovalStatus   as vchaproval1"

        ' GrandTotal is the voucher's tran1 amount, taken through a correlated subquery, so every
        ' item row of a voucher repeats the same value. The loop adds it to the footer only on the
        ' voucher's first row.
        strQuery += ",(select amount from tran1 where vchcode=t2.vchcode) as GrandTotal"
        strQuery += ",t2.seriescode,(select    name from master1  where  code=t2.seriescode) as seriescode1"

        ' AccountName reads the validated column from the master1 record whose code is t2.V80. The
        ' union branch uses the same column name against tran1.V1.
        strQuery = strQuery & ",t2.V80,(select    " & accountNameColumn & " from master1   where  code = t2.V80) as AccountName "
        If ReportFilters(12) = "Y" Then
            strQuery += ",t2.mastercode1,(select name from master1 where code=t2.mastercode1) as ItemName"
            ' qty is v145 negated; price, netamount and netamount1 are v2, v43 and v45. The raw
            ' columns go into tmpSelStr so that the negated expression and the ItemName subquery
            ' remain valid under GROUP BY.
            strQuery += ",t2.v145 * -1  as qty ,t2.v2 as price,t2.v43 as netamount,t2.v45 as netamount1"


            tmpSelStr = tmpSelStr & ",t2.mastercode1,t2.v145,t2.v2,t2.v43,t2.v45"
        End If

        If ReportFilters(22) = "Y" Then
            strQuery += ",t2.mastercode2,(select Name from master1 where code =t2.mastercode2) as MaterialCentre"
            tmpSelStr = tmpSelStr & ",t2.mastercode2"
        End If

        If ReportFilters(20) = "Y" Then
            ' City and state names are looked up from the codes in mm1.v18 and mm1.v19, where mm1
            ' is the master1 row joined on t2.v80.
            strQuery += ",(select  name from master1  where code = mm1.v18) as CityName  "
            strQuery += ",(select  name from master1   where code  = mm1.v19) as StateName "
            tmpSelStr = tmpSelStr & ",mm1.v18,mm1.v19"
        End If
        If ReportFilters(21) = "Y" Then
            strQuery += ",t2.V81,(select name from master1   where  code = t2.V81) as SalePurType "
            tmpSelStr = tmpSelStr & ",t2.V81"
        End If

        If Not ReportState.Comp_GSTType = "VAT" Then
            If ReportFilters(9) = "Y" Then strQuery += ",mm1.t10   as GstNo"
            tmpSelStr = tmpSelStr & ",mm1.t10"
        Else
            If ReportFilters(9) = "Y" Then strQuery += ",mm1.t7    as GstNo"
            tmpSelStr = tmpSelStr & ",mm1.t7"
        End If
        If ReportFilters(10) = "Y" Then
            strQuery += ", mm1.t18 as MobileNo"
            tmpSelStr = tmpSelStr & ",mm1.t18"
        End If

        ' Each tax total is a sum over the gstsummary rows joined on the voucher code, negated.
        ' For example, two rows with taxamt -600 and -400 sum to -1000, which is shown as 1000.
        ' The loop also adds these six aliases into OtherAmtBil.
        If ReportFilters(11) = "Y" Then
            strQuery += ",  sum(gst1.taxamt)*-1   as TotalTaxableAmt "

            strQuery += ",  sum(gst1.igstamt)*-1   as TotalIgstAmt "

            strQuery += ",  sum(gst1.cgstamt)*-1   as TotalCgstAmt  "

            strQuery += ",  sum(gst1.sgstamt)*-1   as TotalSgstAmt "

            strQuery += ",  sum(gst1.surchargeamt)*-1  as TotalCessAmt "

            strQuery += ",  sum(gst1.acessamt)*-1   as TotalAcessAmt "
        End If
        ' With switch 15 the BillSettlement fields are selected. In the loop, the party name,
        ' state, GST number and mobile columns then take these values instead of the master ones.
        ' The same fields are listed in the GROUP BY.
        If ReportFilters(15) = "Y" Then
            strQuery += "   ,b1.PartyName  AS PartyBillShip"
            strQuery += "       ,b1.Add1  AS add1BillShip"
            strQuery += "       ,b1.Add2  AS add2BillShip"
            strQuery += "      ,b1.Add3  AS add3BillShip"
            strQuery += "      ,b1.Add4  AS add4BillShip"
            strQuery += "      ,( select  Name FROM            Master1 WHERE        Code = b1.StateName ) AS statenameBillShip"
            strQuery += "       ,b1.StateCode             AS statecodeBillShip"
            strQuery += "       ,b1.MobileNo  AS mobilenoBillShip"
            strQuery += "      ,b1.EmailID  AS emailidBillShip"
            strQuery += "      ,b1.ITPAN  AS itpanBillShip"
            strQuery += "     , b1.GSTTIN AS gsttinBillShip"
            strQuery += "      ,b1.AadharNo  AS aadharnoBillShip"
        End If


        ' v22 to v26 and v27 to v31 hold the individual discount and markup values. disfields and
        ' markfields are master1.v1 of the records coded in v82 and v83, and the loop reads them
        ' as how many of those values to show.
        If ReportFilters(19) = "Y" Then
            strQuery += ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,t2.v27,t2.v28,t2.v29,t2.v30,t2.v31 "
            strQuery += ",t2.v82,(select v1 from master1 where code = t2.v82) as disfields"
            strQuery += ",t2.v83,(select v1 from master1 where code = t2.v83) as markfields"
            tmpSelStr = tmpSelStr & ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,t2.v27,t2.v28,t2.v29,t2.v30,t2.v31,t2.v82,t2.v83"
        End If

        ' OtherAmt5 sums v3 over the voucher's tran2 rows with trantype 2. It is a correlated
        ' subquery on the grouped t2.vchcode, so it needs no GROUP BY entry of its own.
        strQuery += ",(select sum(t3.v3) from tran2 as t3 where t3.vchcode=t2.vchcode  and t3.trantype=2) as OtherAmt5"

        ' uname and EntryDate1 take the first CheckList row that matches the voucher code and
        ' voucher type. top 1 is used without ORDER BY, so when several rows match, the database
        ' decides which one is returned.
        If ReportFilters(24) = "Y" Then
            strQuery += ",(select top 1 UserName from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as uname"
            strQuery += ",(select top 1 EntryDate from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as EntryDate1"
        End If
        ' Optional field values are aliased opf1 to opf20. The union branch emits the same aliases
        ' as empty strings, so both halves keep equal column lists.
        If ReportFilters(14) = "Y" Then
            If op1 = True Then strQuery += ",vch1.op1  as  opf1"
            If op2 = True Then strQuery += ",vch1.op2  as   opf2"
            If op3 = True Then strQuery += ",vch1.op3  as   opf3"
            If op4 = True Then strQuery += ",vch1.op4  as  opf4"
            If op5 = True Then strQuery += ",vch1.op5  as  opf5"
            If op6 = True Then strQuery += ",vch1.op6  as   opf6"
            If op7 = True Then strQuery += ",vch1.op7  as  opf7"
            If op8 = True Then strQuery += ",vch1.op8  as  opf8"
            If op9 = True Then strQuery += ",vch1.op9  as   opf9"
            If op10 = True Then strQuery += ",vch1.op10  as  opf10"
            If op11 = True Then strQuery += ",vch1.op11 as   opf11"
            If op12 = True Then strQuery += ",vch1.op12 as   opf12"
            If op13 = True Then strQuery += ",vch1.op13 as   opf13"
            If op14 = True Then strQuery += ",vch1.op14  as  opf14"
            If op15 = True Then strQuery += ",vch1.op15  as   opf15"
            If op16 = True Then strQuery += ",vch1.op16  as  opf16"
            If op17 = True Then strQuery += ",vch1.op17  as  opf17"
            If op18 = True Then strQuery += ",vch1.op18  as  opf18"
            If op19 = True Then strQuery += ",vch1.op19  as  opf19"
            If op20 = True Then strQuery += ",vch1.op20  as  opf20"
        End If

        ' Every join is a LEFT JOIN from t2, so voucher rows are kept even when t1, b1, vch1, gst1
        ' or mm1 has no match. Those fields then come back NULL, which is why most reads in the
        ' loop are guarded with IsDBNull. The nested parentheses group the five joins one at a
        ' time.
        strQuery += "  FROM            (((((Tran2 as t2"
        strQuery += "   left join Tran1 as t1 on t1.vchcode = t2.vchcode)"
        strQuery += "   left join BillSettlement as b1 on b1.vchcode = t2.vchcode)  "
        strQuery += "   left join VchOtherInfo as vch1 on vch1.vchcode = t2.vchcode) "
        strQuery += "   left join gstsummary as gst1 on gst1.vchcode = t2.vchcode) "
        strQuery += "   left join master1 as mm1 on mm1.code = t2.v80) "
        ' Only t2 rows whose trantype is in salestr are read, which is 1, or 1 and 1001 under
        ' switch 25.
        strQuery += " where t2.trantype in (" & salestr & ") "
        ' Both ends of the date range are inclusive. The dates are written into the SQL by
        ' FormatDate.
        strQuery += " and t2.dated >= " & FormatDate(CDate(ReportFilters(6)), 0, False) & "  and t2.dated <= " & FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

        ' When switch 25 is N, only rows with ApprovalStatus = 0 or V40 <> 0 pass. The rows this
        ' drops (ApprovalStatus <> 0 and V40 = 0) are exactly the ones the loop colours maroon
        ' when switch 25 is Y.
        If ReportFilters(25) = "N" Then
            strQuery += "  and ((t1.ApprovalStatus = 0) OR (t1.V40 <> 0)) "
        End If

        ' Switch 23 decides whether vchtype 3 vouchers are included alongside vchtype 9. A chosen
        ' series is converted to a code per voucher type, so with both types the series name is
        ' looked up twice and either code is accepted.
        If ReportFilters(23) = "N" Then

            strQuery += "  and t2.vchtype=9  "
            If ReportFilters(5) = "--All Series--" Then
                strQuery += ""
            Else
                strQuery += " and t2.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "  "
            End If
        Else
            strQuery += "  and t2.vchtype in (9,3)  "
            If ReportFilters(5) = "--All Series--" Then
                strQuery += ""
            Else
                strQuery += " and t2.seriescode in ( " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "," & MasterData.MasterSeriesName2Code(ReportFilters(5), 3) & "  )  "
            End If

        End If

        ' This applies the account scope to t2.V80. ONE uses the code of the named account. GROUP
        ' matches any master whose parentgrp is in the group list. SELECTED uses the integer codes
        ' from NumericCodeList. CATEGORY matches the masters linked to the category in
        ' mastercategory. ALL adds no condition.
        If ReportFilters(0) = "ONE" Then
            strQuery += " and t2.V80 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
        ElseIf ReportFilters(0) = "ALL" Then
        ElseIf ReportFilters(0) = "GROUP" Then
            ' -1 is appended directly after the text returned by GetAllIngroups, so that text must
            ' be empty or end with a comma for the IN list to hold the intended codes. An empty
            ' result gives IN (-1).
            strQuery += " and t2.V80 in ( select code from master1 where parentgrp in (" & GetAllIngroups(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "SELECTED" Then
            strQuery += " and t2.V80 in (" & selectedAccountCodes & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strQuery += " and t2.V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If

        ' The sales-type filter compares t1.v3 with the code found for the name in
        ' ReportFilters(4).
        If ReportFilters(3) = "ONE" Then
            strQuery += " and t1.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ") "
        End If

        ' Without item detail, only the srno = 1 line of each voucher is returned, which gives one
        ' row per voucher.
        If ReportFilters(12) = "N" Then strQuery += " and t2.srno = 1"
        ' GROUP BY lists the fixed voucher columns, then the bill/ship fields when they are
        ' selected, then tmpSelStr. Every non-aggregated column in the SELECT must be covered
        ' here, so any newly selected column needs a matching entry.
        strQuery += "  group by t2.dated,t2.vchno,t2.vchcode,t2.srno,t2.VchType,t1.v40,t1.ApprovalStatus,t2.SeriesCode,t2.v80"

        If ReportFilters(15) = "Y" Then strQuery += "  ,b1.partyname,  b1.Add1 , b1.Add2 , b1.Add3 , b1.Add4, b1.StateName,b1.MobileNo,b1.EmailID,  b1.ITPAN , b1.GSTTIN , b1.AadharNo ,b1.StateCode "

        strQuery += tmpSelStr
        strQuery += "  ) as vv2 "

        ' Switch 17 adds the tran1 rows of vchtype 9 that have Cancelled <> 0. UNION ALL matches
        ' columns by position, so this SELECT must produce the same columns in the same order as
        ' the main one. That is why each switch contributes zero or blank placeholders here.
        If ReportFilters(17) = "Y" Then
            strQuery += " union all "
            ' srno 0 sorts these rows ahead of any srno 1 row with the same date, number and code.
            ' CCVch = 1 marks them for the chocolate colour.
            strQuery += " select dated,vchno,vchcode,0 as srno , 1 as CCVch,vchtype , v40 as vchaproval,ApprovalStatus as vchaproval1"
            ' GrandTotal 0 and the zero tax totals mean these rows add nothing to the amount
            ' footers.
            strQuery += ",0 as GrandTotal"
            strQuery += ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran1.seriescode) as seriescode1"
            strQuery = strQuery & ",V1,(select top 1 m1." & accountNameColumn & " from master1 as m1 where m1.code = tran1.V1) as AccountName "

            If ReportFilters(12) = "Y" Then
                strQuery += ",0 as mastercode1,'' as ItemName"
                strQuery += ",0  as qty ,0 as price,0 as netamount,0 as netamount1"
            End If

            If ReportFilters(22) = "Y" Then strQuery += ",0 as mastercode2,'' as MaterialCentre"

            If ReportFilters(20) = "Y" Then strQuery += ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran1.V1)) as CityName  "
            If ReportFilters(20) = "Y" Then strQuery += ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran1.V1)) as StateName "
            If ReportFilters(21) = "Y" Then strQuery += ",V3,(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "
            If Not ReportState.Comp_GSTType = "VAT" Then
                If ReportFilters(9) = "Y" Then strQuery += ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            Else
                If ReportFilters(9) = "Y" Then strQuery += ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            End If
            If ReportFilters(10) = "Y" Then strQuery += ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"
            If ReportFilters(11) = "Y" Then
                strQuery += ",0 as TotalTaxableAmt "
                strQuery += ",0 as TotalIgstAmt "
                strQuery += ",0 as TotalCgstAmt  "
                strQuery += ",0 as TotalSgstAmt "
                strQuery += ",0 as TotalCessAmt "
                strQuery += ",0 as TotalAcessAmt "
            End If
            If ReportFilters(15) = "Y" Then
                strQuery += " ,'' as PartyBillShip ,'' as add1BillShip ,'' as add2BillShip ,'' as add3BillShip ,'' as add4BillShip ,'' as statenameBillShip ,"
                strQuery += " '' as statecodeBillShip ,'' as mobilenoBillShip ,'' as emailidBillShip ,'' as itpanBillShip ,'' as gsttinBillShip ,'' as aadharnoBillShip  "

            End If

            If ReportFilters(19) = "Y" Then
                strQuery += ",0 as v22,0 as v23,0 as v24,0 as v25,0 as v26,0 as v27,0 as v28,0 as v29,0 as v30,0 as v31 "
                strQuery += ",0 as v82,'' as disfields"
                strQuery += ",0 as v83,'' as markfields"
            End If
            strQuery += ",0 as OtherAmt5"

            If ReportFilters(24) = "Y" Then
                strQuery += ",(select top 1 UserName from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as uname"
                strQuery += ",(select top 1 EntryDate from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as EntryDate1"
            End If

            If ReportFilters(14) = "Y" Then
                If op1 = True Then strQuery += ",'' as opf1"
                If op2 = True Then strQuery += ",'' as opf2"
                If op3 = True Then strQuery += ",'' as opf3"
                If op4 = True Then strQuery += ",'' as opf4"
                If op5 = True Then strQuery += ",'' as opf5"
                If op6 = True Then strQuery += ",'' as opf6"
                If op7 = True Then strQuery += ",'' as opf7"
                If op8 = True Then strQuery += ",'' as opf8"
                If op9 = True Then strQuery += ",'' as opf9"
                If op10 = True Then strQuery += ",'' as opf10"
                If op11 = True Then strQuery += ",'' as opf11"
                If op12 = True Then strQuery += ",'' as opf12"
                If op13 = True Then strQuery += ",'' as opf13"
                If op14 = True Then strQuery += ",'' as opf14"
                If op15 = True Then strQuery += ",'' as opf15"
                If op16 = True Then strQuery += ",'' as opf16"
                If op17 = True Then strQuery += ",'' as opf17"
                If op18 = True Then strQuery += ",'' as opf18"
                If op19 = True Then strQuery += ",'' as opf19"
                If op20 = True Then strQuery += ",'' as opf20"
            End If

            ' Unlike the main query, this branch takes vchtype 9 only, whatever switch 23 says.
            strQuery += " from tran1 where  vchtype=9 and Cancelled<>0 "


            ' This is the same approval condition as the main query, written against tran1's own
            ' columns.
            If ReportFilters(25) = "N" Then

                strQuery += "  and (ApprovalStatus = 0 or v40 <> 0) "

            End If

            strQuery += " and dated >= " & FormatDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(7)), 0, False) & "  "

            ' The series filter here uses only the vchtype 9 code for the series name.
            If ReportFilters(5) = "--All Series--" Then
                strQuery += ""
            Else
                strQuery += " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 9) & "  "
            End If

            ' This applies the same account scope as the main query, against tran1.V1 instead of
            ' t2.V80.
            If ReportFilters(0) = "ONE" Then
                strQuery += " and V1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
            ElseIf ReportFilters(0) = "ALL" Then
            ElseIf ReportFilters(0) = "GROUP" Then
                strQuery += " and V1 in ( select code from master1 where parentgrp in (" & GetAllIngroups(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                strQuery += " and V1 in (" & selectedAccountCodes & ")"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                strQuery += " and V1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
            End If


            If ReportFilters(3) = "ONE" Then
                strQuery += " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 13, 0) & ") "
            End If

        End If

        ' The final order keeps each voucher's rows together with srno ascending. The loop depends
        ' on this, because it treats a record as the start of a voucher whenever its Vchcode
        ' differs from the previous record's.
        strQuery += " ) as v order by dated,vchno,vchcode,vchtype,srno "

        Dim rssales As New ADODB.Recordset
        ' The whole result is read into rssales. ProgressCounter is declared outside this method
        ' and restarts at 1 for the progress bar.
        rssales = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        ProgressCounter = 1

        Dim SalesMatRSal As String = ""
        Dim rssales1 As New ADODB.Recordset
        Dim salesmasterName As String = ""
        Dim salesmasterAmt As Double = 0
        Dim TaxmasterName As String = ""
        Dim TaxmasterAmt As Double = 0
        Dim OtherAmt5 As Double = 0
        Dim OtherAmtBil As Double = 0

        ' The sentinels start at -99999999999999, so a first record with any other Vchcode is
        ' treated as the start of a new voucher.
        Dim startvchcode As Long = -99999999999999
        Dim tvchser As Long = -99999999999999
        Dim newparty As Boolean = False
        ' Records are read only when RecordCount is above 0; the recordset is closed at the end in
        ' either case.
        If rssales.RecordCount > 0 Then
            Do While Not rssales.EOF
                ' Each record first checks reportAbort. On abort, the recordset is closed and the
                ' method returns, leaving the rows already added in the list.
                If ReportState.reportAbort = True Then rssales.Close() : Exit Sub
                ' Progress is a percentage. For example, the 50th of 200 records gives 50 / 200 *
                ' 100 = 25.
                PrgressBar.Value = (ProgressCounter / rssales.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ' Slots 0 to 54 are cleared for every record because many assignments below are
                ' skipped for NULL fields. Without the reset, such a cell would show the previous
                ' row's text.
                fieldvalue(0) = ""
                fieldvalue(1) = ""
                fieldvalue(2) = ""
                fieldvalue(3) = ""
                fieldvalue(4) = ""
                fieldvalue(5) = ""
                fieldvalue(6) = ""
                fieldvalue(7) = ""
                fieldvalue(8) = ""
                fieldvalue(9) = ""
                fieldvalue(10) = ""
                fieldvalue(11) = ""
                fieldvalue(12) = ""
                fieldvalue(13) = ""
                fieldvalue(14) = ""
                fieldvalue(15) = ""
                fieldvalue(16) = ""
                fieldvalue(17) = ""
                fieldvalue(18) = ""
                fieldvalue(19) = ""
                fieldvalue(20) = ""
                fieldvalue(21) = ""
                fieldvalue(22) = ""
                fieldvalue(23) = ""
                fieldvalue(24) = ""
                fieldvalue(25) = ""
                fieldvalue(26) = ""
                fieldvalue(27) = ""
                fieldvalue(28) = ""
                fieldvalue(29) = ""
                fieldvalue(30) = ""
                fieldvalue(31) = ""
                fieldvalue(32) = ""
                fieldvalue(33) = ""
                fieldvalue(34) = ""
                fieldvalue(35) = ""
                fieldvalue(36) = ""
                fieldvalue(37) = ""
                fieldvalue(38) = ""
                fieldvalue(39) = ""
                fieldvalue(40) = ""
                fieldvalue(41) = ""
                fieldvalue(42) = ""
                fieldvalue(43) = ""
                fieldvalue(44) = ""
                fieldvalue(45) = ""
                fieldvalue(46) = ""
                fieldvalue(47) = ""
                fieldvalue(48) = ""
                fieldvalue(49) = ""
                fieldvalue(50) = ""
                fieldvalue(51) = ""
                fieldvalue(52) = ""
                fieldvalue(53) = ""
                fieldvalue(54) = ""
                newparty = False
                ' newparty decides whether the voucher-level cells are written. Switch 16 writes
                ' them on every row. Otherwise they are written only on the first row of each
                ' voucher, and the voucher's other item rows show blanks there.
                If ReportFilters(16) = "Y" Then
                    newparty = True
                Else
                    If startvchcode <> rssales.Fields("Vchcode").Value Then newparty = True
                    If startvchcode = rssales.Fields("Vchcode").Value Then newparty = False
                End If

                ' Per-voucher figures are recomputed only on the first record of a new voucher,
                ' and the voucher's remaining rows reuse them.
                If startvchcode <> rssales.Fields("Vchcode").Value Then
                    salesmasterName = ""
                    salesmasterAmt = 0
                    TaxmasterName = ""
                    TaxmasterAmt = 0
                    OtherAmt5 = 0
                    OtherAmtBil = 0

                    ' OtherAmtBil is the sum of the six negated tax totals, taken only when that
                    ' first record has Srno 1; otherwise it stays 0. For example, taxable 1000
                    ' with CGST 90, SGST 90 and no IGST or cess gives 1180.
                    If ReportFilters(11) = "Y" And rssales.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(rssales.Fields("TotalTaxableAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalTaxableAmt").Value)
                        If Not IsDBNull(rssales.Fields("TotalIgstAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalIgstAmt").Value)
                        If Not IsDBNull(rssales.Fields("TotalCgstAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalCgstAmt").Value)
                        If Not IsDBNull(rssales.Fields("TotalSgstAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalSgstAmt").Value)
                        If Not IsDBNull(rssales.Fields("TotalCessAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalCessAmt").Value)
                        If Not IsDBNull(rssales.Fields("TotalAcessAmt").Value) Then OtherAmtBil = OtherAmtBil + CDbl(rssales.Fields("TotalAcessAmt").Value)
                    End If


                    ' With switch 13, two extra queries read the voucher's trantype 0 tran2 lines
                    ' whose account has parentgrp 123, and then those with parentgrp 118. Each
                    ' query is grouped by account.
                    If ReportFilters(13) = "Y" And rssales.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(rssales.Fields("OtherAmt5").Value) Then OtherAmt5 = FormatAmount2(rssales.Fields("OtherAmt5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        SalesMatRSal = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & rssales.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =123)  group by mastercode1"
                        rssales1 = QueryExecutor.RunSqlQueryReturn(SalesMatRSal, 1)
                        If rssales1.RecordCount > 0 Then
                            Do While Not rssales1.EOF
                                ' The amount is summed across all accounts returned, while the
                                ' name is overwritten for each one. With accounts A at 500 and B
                                ' at 300, the amount is 800 and the name is whichever account came
                                ' back last.
                                If Not IsDBNull(rssales1.Fields("salesaccount").Value) Then salesmasterName = rssales1.Fields("salesaccount").Value
                                If Not IsDBNull(rssales1.Fields("salesamt").Value) Then salesmasterAmt = salesmasterAmt + rssales1.Fields("salesamt").Value
                                rssales1.MoveNext()
                            Loop
                        End If
                        rssales1.Close()


                        SalesMatRSal = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & rssales.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        rssales1 = QueryExecutor.RunSqlQueryReturn(SalesMatRSal, 1)
                        If rssales1.RecordCount > 0 Then
                            Do While Not rssales1.EOF
                                If Not IsDBNull(rssales1.Fields("taxaccount").Value) Then TaxmasterName = rssales1.Fields("taxaccount").Value
                                If Not IsDBNull(rssales1.Fields("taxamount").Value) Then TaxmasterAmt = TaxmasterAmt + rssales1.Fields("taxamount").Value
                                rssales1.MoveNext()
                            Loop
                        End If
                        rssales1.Close()
                    End If
                End If

                ' Positions restart at 0 for every record.
                ColNo = 0

                If newparty Then
                    ' Row dates follow the same company date rule as the header range.
                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        fieldvalue(ColNo) = ConvertADToBS((rssales.Fields("dated").Value))
                    Else
                        fieldvalue(ColNo) = Format((rssales.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ColNo += 1

                    ' Trim removes padding from the stored voucher number.
                    fieldvalue(ColNo) = Trim(rssales.Fields("vchno").Value)
                    ColNo += 1
                    ' With switch 15, the party name comes from the bill/ship record instead of
                    ' the account master. A NULL leaves the cell blank, since it was cleared
                    ' above.
                    If ReportFilters(15) = "Y" Then
                        If Not IsDBNull(rssales.Fields("PartyBillShip").Value) Then fieldvalue(ColNo) = rssales.Fields("PartyBillShip").Value
                        ColNo += 1
                    Else
                        If Not IsDBNull(rssales.Fields("AccountName").Value) Then fieldvalue(ColNo) = rssales.Fields("AccountName").Value
                        ColNo += 1
                    End If
                    If ReportFilters(20) = "Y" Then
                        If Not IsDBNull(rssales.Fields("CityName").Value) Then fieldvalue(ColNo) = rssales.Fields("CityName").Value
                        ColNo += 1
                        ' The city always comes from the master lookup, while the state switches
                        ' to the bill/ship record under switch 15.
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(rssales.Fields("statenameBillShip").Value) Then fieldvalue(ColNo) = rssales.Fields("statenameBillShip").Value
                            ColNo += 1
                        Else
                            If Not IsDBNull(rssales.Fields("StateName").Value) Then fieldvalue(ColNo) = rssales.Fields("StateName").Value
                            ColNo += 1
                        End If
                    End If
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(rssales.Fields("gsttinBillShip").Value) Then fieldvalue(ColNo) = rssales.Fields("gsttinBillShip").Value
                            ColNo += 1
                        Else
                            If Not IsDBNull(rssales.Fields("GstNo").Value) Then fieldvalue(ColNo) = rssales.Fields("GstNo").Value
                            ColNo += 1
                        End If
                    End If
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(rssales.Fields("mobilenoBillShip").Value) Then fieldvalue(ColNo) = rssales.Fields("mobilenoBillShip").Value
                            ColNo += 1
                        Else
                            If Not IsDBNull(rssales.Fields("MobileNo").Value) Then fieldvalue(ColNo) = rssales.Fields("MobileNo").Value
                            ColNo += 1
                        End If
                    End If
                    If ReportFilters(21) = "Y" Then
                        If Not IsDBNull(rssales.Fields("SalePurType").Value) Then fieldvalue(ColNo) = rssales.Fields("SalePurType").Value
                        ColNo += 1
                    End If
                    ' This repeats the header condition for the Bill Amount column. Vouchers of
                    ' vchtype 3 show GrandTotal negated; all others show it as stored.
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            If (rssales.Fields("vchtype").Value = 3) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value * -1, 2)
                                ' The footer is updated only when the voucher code has changed.
                                ' With switch 16, newparty is true on every row, and this check
                                ' stops one voucher's total from being added once per item row. A
                                ' blank footer cell is first set to 0, then the sum is stored back
                                ' as text formatted by FormatAmount2 to 2 decimals, which CDbl
                                ' reads on the next add.
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value * -1), 2)
                                End If
                            Else
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value, 2)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value), 2)
                                End If
                            End If
                            ColNo += 1
                        End If
                    Else
                        If (rssales.Fields("vchtype").Value = 3) Then
                            fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value * -1, 2)
                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value * -1), 2)
                            End If
                        Else
                            fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value, 2)
                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value), 2)
                            End If
                        End If
                        ColNo += 1
                    End If
                Else
                    ' Continuation rows leave the voucher-level cells blank but must step over the
                    ' same positions, including the Bill Amount position under the same country
                    ' rule, so the item cells that follow line up.
                    fieldvalue(ColNo) = ""
                    ColNo += 1
                    fieldvalue(ColNo) = ""
                    ColNo += 1
                    fieldvalue(ColNo) = ""
                    ColNo += 1
                    If ReportFilters(20) = "Y" Then
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                    End If
                    If ReportFilters(10) = "Y" Then
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                    End If
                    If ReportFilters(21) = "Y" Then
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                    End If
                    ' This mirrors the Bill Amount condition of the header: Pakistan skips the
                    ' position only when switch 11 is N, and other countries always skip it.
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            fieldvalue(ColNo) = ""
                            ColNo += 1
                        End If
                    Else
                        fieldvalue(ColNo) = ""
                        ColNo += 1
                    End If
                End If
                ' The material centre is written on every row, not only the first, because each
                ' item line can have its own value.
                If ReportFilters(22) = "Y" Then
                    If Not IsDBNull(rssales.Fields("MaterialCentre").Value) Then fieldvalue(ColNo) = rssales.Fields("MaterialCentre").Value
                    ColNo += 1
                End If
                If ReportFilters(12) = "Y" Then
                    fieldvalue(ColNo) = rssales.Fields("ItemName").Value
                    ColNo += 1
                    ' Qty is added to its footer on every row, not just the first of a voucher,
                    ' because each row is a separate item line.
                    fieldvalue(ColNo) = FormatQty(rssales.Fields("qty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("qty").Value), 2)
                    ColNo += 1
                    If ReportFilters(18) = "Y" Then
                        fieldvalue(ColNo) = FormatAmount2(rssales.Fields("price").Value, 2)
                        ColNo += 1
                    End If
                    ' Each enabled discount or markup column advances ColNo exactly once, whether
                    ' the count field is NULL, blank or set, so the columns after it keep their
                    ' positions.
                    If ReportFilters(19) = "Y" Then
                        If InventorySettings.EnableItemWiseDiscount = True Then
                            If Not IsDBNull(rssales.Fields("disfields").Value) Then
                                fieldvalue(ColNo) = ""
                                If Len(Trim(rssales.Fields("disfields").Value)) > 0 Then
                                    ' disfields gives how many of v22 to v26 to show, joined by +.
                                    ' For example, 3 with the values 5, 2 and 1 gives the cell 5 +
                                    ' 2 + 1. Any other value leaves the cell blank.
                                    If rssales.Fields("disfields").Value = 1 Then fieldvalue(ColNo) = rssales.Fields("v22").Value
                                    If rssales.Fields("disfields").Value = 2 Then fieldvalue(ColNo) = rssales.Fields("v22").Value & " + " & rssales.Fields("v23").Value
                                    If rssales.Fields("disfields").Value = 3 Then fieldvalue(ColNo) = rssales.Fields("v22").Value & " + " & rssales.Fields("v23").Value & " + " & rssales.Fields("v24").Value
                                    If rssales.Fields("disfields").Value = 4 Then fieldvalue(ColNo) = rssales.Fields("v22").Value & " + " & rssales.Fields("v23").Value & " + " & rssales.Fields("v24").Value & " + " & rssales.Fields("v25").Value
                                    If rssales.Fields("disfields").Value = 5 Then fieldvalue(ColNo) = rssales.Fields("v22").Value & " + " & rssales.Fields("v23").Value & " + " & rssales.Fields("v24").Value & " + " & rssales.Fields("v25").Value & " + " & rssales.Fields("v26").Value
                                    ColNo += 1
                                Else
                                    fieldvalue(ColNo) = ""
                                    ColNo += 1
                                End If
                            Else
                                ColNo += 1
                            End If
                        End If
                        If InventorySettings.EnableItemWiseMarkup = True Then
                            If Not IsDBNull(rssales.Fields("markfields").Value) Then
                                fieldvalue(ColNo) = ""
                                If Len(Trim(rssales.Fields("markfields").Value)) > 0 Then
                                    ' markfields works the same way over v27 to v31.
                                    If rssales.Fields("markfields").Value = 1 Then fieldvalue(ColNo) = rssales.Fields("v27").Value
                                    If rssales.Fields("markfields").Value = 2 Then fieldvalue(ColNo) = rssales.Fields("v27").Value & " + " & rssales.Fields("v28").Value
                                    If rssales.Fields("markfields").Value = 3 Then fieldvalue(ColNo) = rssales.Fields("v27").Value & " + " & rssales.Fields("v28").Value & " + " & rssales.Fields("v29").Value
                                    If rssales.Fields("markfields").Value = 4 Then fieldvalue(ColNo) = rssales.Fields("v27").Value & " + " & rssales.Fields("v28").Value & " + " & rssales.Fields("v29").Value & " + " & rssales.Fields("v30").Value
                                    If rssales.Fields("markfields").Value = 5 Then fieldvalue(ColNo) = rssales.Fields("v27").Value & " + " & rssales.Fields("v28").Value & " + " & rssales.Fields("v29").Value & " + " & rssales.Fields("v30").Value & " + " & rssales.Fields("v31").Value
                                    ColNo += 1
                                Else
                                    fieldvalue(ColNo) = ""
                                    ColNo += 1
                                End If
                            Else
                                ColNo += 1
                            End If
                        End If
                    End If
                    ' The Rate column is filled from netamount (t2.v43), formatted to the
                    ' company's currency decimal places.
                    fieldvalue(ColNo) = FormatAmount2(rssales.Fields("netamount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    ColNo += 1
                End If
                ' The tax and account blocks are voucher-level cells, so they are written only
                ' when newparty is true; the Else branch steps over them.
                If newparty Then

                    ' The Pakistan branch writes taxable, tax, derived amount and GrandTotal into
                    ' the four columns added for it. Each amount reaches the footer only on the
                    ' voucher's first row.
                    If ReportFilters(11) = "Y" Then

                        If ReportState.Comp_Country = "Pakistan" Then

                            If Not IsDBNull(rssales.Fields("TotalTaxableAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1


                            If Not IsDBNull(rssales.Fields("TotalSgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            ' The derived bill amount for vchtype 9 is GrandTotal minus
                            ' OtherAmtBil; for other types it is GrandTotal plus OtherAmtBil,
                            ' negated. For example, GrandTotal 1200 with OtherAmtBil 1180 gives 20
                            ' for vchtype 9. It fills the Other Amt column.
                            Dim BillAmount As Double = 0
                            If rssales.Fields("vchtype").Value = 9 Then
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + (OtherAmtBil * -1)
                            Else
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + OtherAmtBil
                                BillAmount = BillAmount * -1
                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount
                            End If
                            fieldvalue(ColNo) = FormatAmount2(BillAmount, 2)

                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + BillAmount, 2)
                            End If
                            ColNo += 1

                            ' Pakistan then writes GrandTotal into the final Bill Amount column of
                            ' the tax block, negated for vchtype 3.
                            If rssales.Fields("vchtype").Value = 3 Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value * -1, 2)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value * -1), 2)
                                End If
                            Else
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("GrandTotal").Value, 2)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("GrandTotal").Value), 2)
                                End If
                            End If
                            ColNo += 1

                        ElseIf Not ReportState.Comp_Country = "India" Then

                            ' This is the branch for countries other than Pakistan and India. Its
                            ' order is taxable, SGST total, IGST total, the optional cess totals,
                            ' then the derived amount, matching the header captions.
                            If Not IsDBNull(rssales.Fields("TotalTaxableAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If Not IsDBNull(rssales.Fields("TotalSgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If Not IsDBNull(rssales.Fields("TotalIgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalIgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalIgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            ' The cess columns use the same setting test as the header. When a
                            ' cess total is NULL, the position is still stepped over.
                            If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then
                                If Not IsDBNull(rssales.Fields("TotalCessAmt").Value) Then
                                    fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalCessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If startvchcode <> rssales.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                        Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalCessAmt").Value), 2)
                                    End If
                                End If
                                ColNo += 1
                            End If

                            If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then
                                If Not IsDBNull(rssales.Fields("TotalAcessAmt").Value) Then
                                    fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalAcessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If startvchcode <> rssales.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                        Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalAcessAmt").Value), 2)
                                    End If
                                End If
                                ColNo += 1
                            End If

                            ' This computes the same derived amount as in the Pakistan branch,
                            ' placed in the last column of this block.
                            Dim BillAmount As Double = 0
                            If rssales.Fields("vchtype").Value = 9 Then
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + (OtherAmtBil * -1)
                            Else
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + OtherAmtBil
                                BillAmount = BillAmount * -1
                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount
                            End If
                            fieldvalue(ColNo) = FormatAmount2(BillAmount, 2)

                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + BillAmount, 2)
                            End If
                            ColNo += 1
                        Else

                            ' In the India branch, CGST sits between IGST and SGST, which gives
                            ' this block one more column than the other branches.
                            If Not IsDBNull(rssales.Fields("TotalTaxableAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If Not IsDBNull(rssales.Fields("TotalIgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalIgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalIgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If Not IsDBNull(rssales.Fields("TotalCgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalCgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalCgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If Not IsDBNull(rssales.Fields("TotalSgstAmt").Value) Then
                                fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If startvchcode <> rssales.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            ColNo += 1

                            If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then
                                If Not IsDBNull(rssales.Fields("TotalCessAmt").Value) Then
                                    fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalCessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If startvchcode <> rssales.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                        Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalCessAmt").Value), 2)
                                    End If
                                End If
                                ColNo += 1
                            End If

                            If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then
                                If Not IsDBNull(rssales.Fields("TotalAcessAmt").Value) Then
                                    fieldvalue(ColNo) = FormatAmount2(rssales.Fields("TotalAcessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If startvchcode <> rssales.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                        Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + CDbl(rssales.Fields("TotalAcessAmt").Value), 2)
                                    End If
                                End If
                                ColNo += 1
                            End If

                            ' This computes the same derived amount again, placed in India's Other
                            ' Amt column.
                            Dim BillAmount As Double = 0
                            If rssales.Fields("vchtype").Value = 9 Then
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + (OtherAmtBil * -1)
                            Else
                                BillAmount = CDbl(rssales.Fields("GrandTotal").Value) + OtherAmtBil
                                BillAmount = BillAmount * -1
                            End If

                            If BillAmount < 0 Then
                                BillAmount = BillAmount
                            End If
                            fieldvalue(ColNo) = FormatAmount2(BillAmount, 2)

                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + BillAmount, 2)
                            End If
                            ColNo += 1
                        End If
                    End If
                    ' The sales and tax account cells use the per-voucher values fetched when the
                    ' voucher began. Their amounts reach the footer only once per voucher.
                    If ReportFilters(13) = "Y" Then
                        If Not IsDBNull(salesmasterName) Then
                            fieldvalue(ColNo) = salesmasterName
                            ColNo += 1
                        Else
                            fieldvalue(ColNo) = ""
                            ColNo += 1
                        End If

                        If Not IsDBNull(salesmasterAmt) Then
                            fieldvalue(ColNo) = FormatAmount2(salesmasterAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + salesmasterAmt, 2)
                            End If
                            ColNo += 1
                        Else
                            fieldvalue(ColNo) = ""
                            ColNo += 1
                        End If


                        If Not IsDBNull(TaxmasterName) Then
                            fieldvalue(ColNo) = TaxmasterName
                            ColNo += 1
                        Else
                            fieldvalue(ColNo) = ""
                            ColNo += 1
                        End If

                        If Not IsDBNull(TaxmasterAmt) Then
                            fieldvalue(ColNo) = FormatAmount2(TaxmasterAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If startvchcode <> rssales.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                Throw_Total_Footer(ColNo) = FormatAmount2(CDbl(Throw_Total_Footer(ColNo)) + TaxmasterAmt, 2)
                            End If
                            ColNo += 1
                        Else
                            fieldvalue(ColNo) = ""
                            ColNo += 1
                        End If

                    End If
                Else
                    ' Continuation rows skip the tax block by the same counts the header produced:
                    ' 4 for Pakistan, 4 for other countries and 5 for India, plus one for each
                    ' enabled cess column. The account block is 4 wide.
                    If ReportFilters(11) = "Y" Then
                        If ReportState.Comp_Country = "Pakistan" Then
                            ColNo += 4
                        Else
                            ColNo += 4
                            If ReportState.Comp_Country = "India" Then ColNo += 1
                            If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then ColNo += 1
                            If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then ColNo += 1
                        End If
                    End If
                    If ReportFilters(13) = "Y" Then ColNo += 4
                End If

                ' User name and entry time are written on voucher-level rows; continuation rows
                ' step over both positions.
                If newparty Then
                    If ReportFilters(24) = "Y" Then
                        If Not IsDBNull(rssales.Fields("uname").Value) Then fieldvalue(ColNo) = rssales.Fields("uname").Value
                        ColNo += 1
                        If Not IsDBNull(rssales.Fields("EntryDate1").Value) Then fieldvalue(ColNo) = rssales.Fields("EntryDate1").Value
                        ColNo += 1
                    End If
                ElseIf ReportFilters(24) = "Y" Then
                    ColNo += 2
                End If

                ' Optional fields are written on every row. Their codes are turned into display
                ' names by MasterOptFldCode2Name, and the opN flags set while building the header
                ' keep the order matched.
                If ReportFilters(14) = "Y" Then
                    If op1 = True Then
                        If Not IsDBNull(rssales.Fields("opf1").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf1").Value)
                        ColNo += 1
                    End If
                    If op2 = True Then
                        If Not IsDBNull(rssales.Fields("opf2").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf2").Value)
                        ColNo += 1
                    End If
                    If op3 = True Then
                        If Not IsDBNull(rssales.Fields("opf3").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf3").Value)
                        ColNo += 1
                    End If
                    If op4 = True Then
                        If Not IsDBNull(rssales.Fields("opf4").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf4").Value)
                        ColNo += 1
                    End If
                    If op5 = True Then
                        If Not IsDBNull(rssales.Fields("opf5").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf5").Value)
                        ColNo += 1
                    End If
                    If op6 = True Then
                        If Not IsDBNull(rssales.Fields("opf6").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf6").Value)
                        ColNo += 1
                    End If
                    If op7 = True Then
                        If Not IsDBNull(rssales.Fields("opf7").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf7").Value)
                        ColNo += 1
                    End If
                    If op8 = True Then
                        If Not IsDBNull(rssales.Fields("opf8").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf8").Value)
                        ColNo += 1
                    End If
                    If op9 = True Then
                        If Not IsDBNull(rssales.Fields("opf9").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf9").Value)
                        ColNo += 1
                    End If
                    If op10 = True Then
                        If Not IsDBNull(rssales.Fields("opf10").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf10").Value)
                        ColNo += 1
                    End If
                    If op11 = True Then
                        If Not IsDBNull(rssales.Fields("opf11").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf11").Value)
                        ColNo += 1
                    End If
                    If op12 = True Then
                        If Not IsDBNull(rssales.Fields("opf12").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf12").Value)
                        ColNo += 1
                    End If
                    If op13 = True Then
                        If Not IsDBNull(rssales.Fields("opf13").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf13").Value)
                        ColNo += 1
                    End If
                    If op14 = True Then
                        If Not IsDBNull(rssales.Fields("opf14").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf14").Value)
                        ColNo += 1
                    End If
                    If op15 = True Then
                        If Not IsDBNull(rssales.Fields("opf15").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf15").Value)
                        ColNo += 1
                    End If
                    If op16 = True Then
                        If Not IsDBNull(rssales.Fields("opf16").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf16").Value)
                        ColNo += 1
                    End If
                    If op17 = True Then
                        If Not IsDBNull(rssales.Fields("opf17").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf17").Value)
                        ColNo += 1
                    End If
                    If op18 = True Then
                        If Not IsDBNull(rssales.Fields("opf18").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf18").Value)
                        ColNo += 1
                    End If
                    If op19 = True Then
                        If Not IsDBNull(rssales.Fields("opf19").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf19").Value)
                        ColNo += 1
                    End If
                    If op20 = True Then
                        If Not IsDBNull(rssales.Fields("opf20").Value) Then fieldvalue(ColNo) = MasterData.MasterOptFldCode2Name(rssales.Fields("opf20").Value)
                        ColNo += 1
                    End If
                End If

                Call AddItemToMastListview(MastList, fieldvalue, rssales.Fields("Vchcode").Value, 1, 1, 1, 0)

                ' startvchcode is updated only after every comparison for this record is done, so
                ' the next record is compared with this one.
                startvchcode = rssales.Fields("Vchcode").Value
                tvchser = rssales.Fields("seriescode").Value
                ' The ListViewItem takes the whole fieldvalue array as its cell texts.
                Dim lvitem1 As New ListViewItem(fieldvalue)

                ' Union rows are shown in chocolate.
                If rssales.Fields("CCVch").Value = 1 Then lvitem1.ForeColor = Color.Chocolate
                ' Tag packs Vchcode, vchtype and seriescode, each followed by a semicolon, so a
                ' reader can split it on ';'.
                lvitem1.Tag = rssales.Fields("Vchcode").Value & ";" & rssales.Fields("vchtype").Value & ";" & rssales.Fields("seriescode").Value & ";"

                ' Under switch 25, rows with vchaproval 0 and vchaproval1 non-zero are shown in
                ' maroon. These are the rows the approval condition removes when switch 25 is N.
                If ReportFilters(25) = "Y" And rssales.Fields("vchaproval").Value = 0 And rssales.Fields("vchaproval1").Value <> 0 Then lvitem1.ForeColor = Color.Maroon
                MastList.Items.Add(lvitem1)
                rssales.MoveNext()

            Loop
        End If
        ' The end of the run sets the same flags as the early exit. reportAbort is left True and
        ' is not reset anywhere in this method, so it must be cleared before the next run, or that
        ' run's loop stops at its first record.
        rssales.Close()

        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Accepts only an identifier after trimming: a letter or underscore, followed by letters,
    ''' digits or underscores. Name and Print_Name pass, while a value containing a space, dot or
    ''' bracket throws ArgumentException, so this value can only enter the SELECT as a plain column
    ''' name.
    ''' </summary>
    Private Function SqlColumnName(ByVal name As String) As String
        Dim column As String = Trim(CStr(name))
        If Not System.Text.RegularExpressions.Regex.IsMatch(column, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid column name.")
        End If
        Return column
    End Function

    ''' <summary>
    ''' Splits the text on commas and keeps each token that parses as a whole number (surrounding
    ''' spaces and a leading sign are allowed). The kept values are rewritten in invariant form and
    ''' joined with commas. For example, ' 12, abc,7,,-3' becomes 12,7,-3. If no token parses, the
    ''' result is empty.
    ''' </summary>
    Private Function NumericCodeList(ByVal codes As String) As String
        Dim parts As New System.Collections.Generic.List(Of String)
        For Each part As String In Split(CStr(codes), ",")
            Dim code As Long
            If Long.TryParse(Trim(part), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, code) Then
                parts.Add(code.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", parts)
    End Function

End Class
