' Fills a ListView with a sales register built from one SQL query over voucher lines, optionally
' joined with cancelled voucher headers. Switches in ReportFilters and company settings decide
' which columns are added, which expressions the query selects and which cells each row writes, so
' those three places must keep the same order. Each row is assembled in a string buffer by a
' moving cell cursor. Voucher-level amounts are added to the Throw_Total_Footer array at the same
' cursor position, and green rows list each voucher's optional fields. Shared flags on ReportState
' stop a run early and mark it finished.
Partial Public Class AccRepModule

    ''' <summary>
    ''' Everything the report shows arrives through the parameters. ReportFilters is read by
    ''' position and holds "Y"/"N" switches, mode words such as "ONE" or "ALL", a series name, the
    ''' date range and a master1 column name. Throw_Total_Footer receives running totals as text,
    ''' indexed by the same cell number as the list column they sit under. ReportReload is written
    ''' back, so a later call can tell that a load has already happened.
    ''' </summary>
    Sub loadSaleRegister69(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, _
                    ByRef MastList As ListView, _
                    ByRef ReportFilters As ArrayList,
                    ByRef Throw_Total_Footer As String(),
                    ByRef Lbl_Header2 As Label,
                    ByRef Lbl_Header3 As Label,
                    ByRef Lbl_Header4 As Label,
                    ByRef Lbl_Header5 As Label,
                    ByRef Lbl_Footer1 As Label,
                    ByRef Lbl_Footer2 As Label,
                    ByRef Lbl_Footer3 As Label,
                    ByRef Lbl_Footer4 As Label,
                    ByRef SelectedMaster As String(), _
                    ByRef RefreshReport As CheckBox, _
                    ByRef ReportReload As Boolean)

        ' If the refresh box is ticked and a load is already recorded in ReportReload, the call
        ' only sets the two finish flags, hides the progress bar and returns, leaving the list as
        ' it was. Otherwise ReportReload is set to True before anything else. As a result, the
        ' next call made while the box is still ticked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the bar hidden before control goes back to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
            LableHading.Text = "Sales Register"
            ' Both items and columns are cleared because the column set is rebuilt from scratch on
            ' each load. Old columns left in place would shift every cell this method writes,
            ' since cells are matched to columns only by position.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' ReportHeaderFooterNULL is given the header and footer labels and the totals array
            ' before the columns are rebuilt. It is called once more with the same arguments just
            ' before the header texts are set.
            ReportHeaderFooterNULL(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, _
                       Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        End If

        Dim totalamount As Double = "99999999999.99"
        Dim columnCount As Integer = 0
        ' The first three columns are always present, so cells 0 to 2 of every data row hold the
        ' date, voucher number and party. Every column added below must appear in the same order
        ' in which the row loop advances its cell cursor. Cells carry no column name, so a column
        ' added out of order shifts every later value under the wrong caption.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 230, HorizontalAlignment.Left)
        ' City and State are added together under one switch, and the row loop likewise writes or
        ' skips two cells for it.
        If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("City", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("State", 100, HorizontalAlignment.Left)
        ' Only the caption changes with the tax type. The query picks the matching master1 field
        ' for the same GstNo value: t10 normally, t7 under VAT.
        If Not ReportState.Comp_GSTType = "VAT" Then
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
        Else
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(10) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(21) = "Y" Then MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
        ' For Pakistan, the bill amount sits here only when the tax breakdown is off. With the
        ' breakdown on, it is added at the end of the tax block instead, so it appears exactly
        ' once either way. Other countries always show it here and never in the tax block.
        If ReportState.Comp_Country = "Pakistan" Then
            If ReportFilters.Item(11) = "N" Then MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(22) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(18) = "Y" Then MastList.Columns.Add("List Price", 100, HorizontalAlignment.Right)
            ' The discount and markup columns each need both the report switch and the matching
            ' inventory setting. The row loop tests the same pair, so a column is never added
            ' without its cell, or the reverse.
            If ReportFilters.Item(19) = "Y" Then
                If InventorySettings.EnableItemWiseDiscount Then MastList.Columns.Add("Comp. Discount", 100, HorizontalAlignment.Right)
                If InventorySettings.EnableItemWiseMarkup Then MastList.Columns.Add("Comp. Markup", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        End If
        ' The width of the tax block depends on the country and the cess settings. Example for
        ' India with cess on and additional cess off: Taxable Amount, IGST, CGST, SGST (or UTGST),
        ' Cess and Other Amt, six columns in all. Pakistan always gets four columns, ending with
        ' Bill Amount. The count of cells skipped on a voucher's later lines is computed from
        ' these same conditions and must change whenever they do.
        If ReportFilters.Item(11) = "Y" Then
            If ReportState.Comp_Country = "Pakistan" Then
                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)

                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            Else
                ' Outside India and Pakistan, the VAT column is fed from the query's summed sgst
                ' amounts and the Import Tax column from the summed igst amounts.
                If ReportState.Comp_Country <> "India" Then
                    MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Import Tax", 120, HorizontalAlignment.Right)
                    ' Each cess column appears when either the company flag or the GST setting is
                    ' on. The row loop tests the same Or, so the cells line up.
                    If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then MastList.Columns.Add("Cess Amt", 100, HorizontalAlignment.Right)
                    If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then MastList.Columns.Add("Acess Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
                    ' Union territory companies see UTGST as the caption, but the cell below it is
                    ' still filled from the summed sgst amount.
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

        End If

        ' The sales and tax ledger names and amounts in these four columns come from two extra
        ' queries, run once per voucher in the row loop.
        If ReportFilters.Item(13) = "Y" Then
            MastList.Columns.Add("Sales Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
        End If
        ' User name and entry date come from the first matching CheckList record of each voucher.
        If ReportFilters.Item(24) = "Y" Then
            MastList.Columns.Add("User Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date Time", 120, HorizontalAlignment.Left)
        End If

        ' When flag n is True, it adds a column with caption n, a query column named opf n, and a
        ' cell in every row. All three follow the same order, 1 to 20. Flags left False add
        ' nothing anywhere.
        Dim BlnOpOne As Boolean
        Dim BlnOpTwo As Boolean
        Dim BlnOpThr As Boolean
        Dim BlnOpFor As Boolean
        Dim BlnOpFiv As Boolean
        Dim BlnOpSix As Boolean
        Dim BlnOpSev As Boolean
        Dim BlnOpEig As Boolean
        Dim BlnOpNine As Boolean
        Dim BlnOpTen As Boolean
        Dim BlnOpEleven As Boolean
        Dim BlnOpTwelve As Boolean
        Dim BlnOpThirteen As Boolean
        Dim BlnOpFourteen As Boolean
        Dim BlnOpFifteen As Boolean
        Dim BlnOpSixteen As Boolean
        Dim BlnOpSeventeen As Boolean
        Dim BlnOpEighteen As Boolean
        Dim BlnOpNineteen As Boolean
        Dim BlnOpTwenty As Boolean
        Dim strOneColumnsName As String
        Dim strTwoColumnsName As String
        Dim strThreeColumnsName As String
        Dim strFourColumnsName As String
        Dim strFiveColumnsName As String
        Dim strSixColumnsName As String
        Dim strSevenColumnsName As String
        Dim strEightColumnsName As String
        Dim strNineColumnsName As String
        Dim strTenColumnsName As String
        Dim strElevenColumnsName As String
        Dim strTwelveColumnsName As String
        Dim strThirteenColumnsName As String
        Dim strFourteenColumnsName As String
        Dim strFifteenColumnsName As String
        Dim strSixteenColumnsName As String
        Dim strSeventeenColumnsName As String
        Dim strEighteenColumnsName As String
        Dim strNineteenColumnsName As String
        Dim strTwentyColumnsName As String
        ' With optional fields switched on, "--All Series--" enables all twenty with the generic
        ' captions Op1 to Op20. A named series enables only as many fields as its configuration's
        ' OptFld count, always starting from the first. Example: OptFld 3 turns on flags 1 to 3
        ' and takes their captions from entries 0 to 2 of udtMasterOptionalFld. A count outside 1
        ' to 20 matches no branch and enables none.
        If ReportFilters.Item(14) = "Y" Then
            If ReportFilters.Item(5) = "--All Series--" Then
                BlnOpOne = True
                BlnOpTwo = True
                BlnOpThr = True
                BlnOpFor = True
                BlnOpFiv = True
                BlnOpSix = True
                BlnOpSev = True
                BlnOpEig = True
                BlnOpNine = True
                BlnOpTen = True
                BlnOpEleven = True
                BlnOpTwelve = True
                BlnOpThirteen = True
                BlnOpFourteen = True
                BlnOpFifteen = True
                BlnOpSixteen = True
                BlnOpSeventeen = True
                BlnOpEighteen = True
                BlnOpNineteen = True
                BlnOpTwenty = True
                strOneColumnsName = "Op1"
                strTwoColumnsName = "Op2"
                strThreeColumnsName = "Op3"
                strFourColumnsName = "Op4"
                strFiveColumnsName = "Op5"
                strSixColumnsName = "Op6"
                strSevenColumnsName = "Op7"
                strEightColumnsName = "Op8"
                strNineColumnsName = "Op9"
                strTenColumnsName = "Op10"
                strElevenColumnsName = "Op11"
                strTwelveColumnsName = "Op12"
                strThirteenColumnsName = "Op13"
                strFourteenColumnsName = "Op14"
                strFifteenColumnsName = "Op15"
                strSixteenColumnsName = "Op16"
                strSeventeenColumnsName = "Op17"
                strEighteenColumnsName = "Op18"
                strNineteenColumnsName = "Op19"
                strTwentyColumnsName = "Op20"
            Else
                ' The series name is turned into a code with MasterSeriesName2Code. The loaded
                ' configuration is stored in the class member _voucherSeriesConfig, which this
                ' call overwrites.
                _voucherSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9), "OptionalWindow", 0)
                If _voucherSeriesConfig.OptFld = 1 Then
                    BlnOpOne = True
                ElseIf _voucherSeriesConfig.OptFld = 2 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                ElseIf _voucherSeriesConfig.OptFld = 3 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                ElseIf _voucherSeriesConfig.OptFld = 4 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                ElseIf _voucherSeriesConfig.OptFld = 5 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                ElseIf _voucherSeriesConfig.OptFld = 6 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                ElseIf _voucherSeriesConfig.OptFld = 7 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                ElseIf _voucherSeriesConfig.OptFld = 8 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                ElseIf _voucherSeriesConfig.OptFld = 9 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                ElseIf _voucherSeriesConfig.OptFld = 10 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                ElseIf _voucherSeriesConfig.OptFld = 11 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                ElseIf _voucherSeriesConfig.OptFld = 12 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                ElseIf _voucherSeriesConfig.OptFld = 13 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                ElseIf _voucherSeriesConfig.OptFld = 14 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                ElseIf _voucherSeriesConfig.OptFld = 15 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                ElseIf _voucherSeriesConfig.OptFld = 16 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                    BlnOpSixteen = True
                ElseIf _voucherSeriesConfig.OptFld = 17 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                    BlnOpSixteen = True
                    BlnOpSeventeen = True
                ElseIf _voucherSeriesConfig.OptFld = 18 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                    BlnOpSixteen = True
                    BlnOpSeventeen = True
                    BlnOpEighteen = True
                ElseIf _voucherSeriesConfig.OptFld = 19 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                    BlnOpSixteen = True
                    BlnOpSeventeen = True
                    BlnOpEighteen = True
                    BlnOpNineteen = True
                ElseIf _voucherSeriesConfig.OptFld = 20 Then
                    BlnOpOne = True
                    BlnOpTwo = True
                    BlnOpThr = True
                    BlnOpFor = True
                    BlnOpFiv = True
                    BlnOpSix = True
                    BlnOpSev = True
                    BlnOpEig = True
                    BlnOpNine = True
                    BlnOpTen = True
                    BlnOpEleven = True
                    BlnOpTwelve = True
                    BlnOpThirteen = True
                    BlnOpFourteen = True
                    BlnOpFifteen = True
                    BlnOpSixteen = True
                    BlnOpSeventeen = True
                    BlnOpEighteen = True
                    BlnOpNineteen = True
                    BlnOpTwenty = True
                End If
                ' Captions are read from zero-based entries, so flag n takes entry n - 1. Only
                ' enabled flags read an entry, so a series with a count of 3 never touches entries
                ' 3 and above.
                If BlnOpOne Then strOneColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(0).Caption
                If BlnOpTwo Then strTwoColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(1).Caption
                If BlnOpThr Then strThreeColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(2).Caption
                If BlnOpFor Then strFourColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(3).Caption
                If BlnOpFiv Then strFiveColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(4).Caption
                If BlnOpSix Then strSixColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(5).Caption
                If BlnOpSev Then strSevenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(6).Caption
                If BlnOpEig Then strEightColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(7).Caption
                If BlnOpNine Then strNineColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(8).Caption
                If BlnOpTen Then strTenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(9).Caption
                If BlnOpEleven Then strElevenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(10).Caption
                If BlnOpTwelve Then strTwelveColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(11).Caption
                If BlnOpThirteen Then strThirteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(12).Caption
                If BlnOpFourteen Then strFourteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(13).Caption
                If BlnOpFifteen Then strFifteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(14).Caption
                If BlnOpSixteen Then strSixteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(15).Caption
                If BlnOpSeventeen Then strSeventeenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(16).Caption
                If BlnOpEighteen Then strEighteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(17).Caption
                If BlnOpNineteen Then strNineteenColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(18).Caption
                If BlnOpTwenty Then strTwentyColumnsName = _voucherSeriesConfig.udtMasterOptionalFld(19).Caption
            End If

            ' Each enabled optional field gets a 100-wide, left-aligned column after all the fixed
            ' columns. The optional fields are therefore always the last group, both in the header
            ' and in each row's cells.
            If BlnOpOne Then MastList.Columns.Add(strOneColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpTwo Then MastList.Columns.Add(strTwoColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpThr Then MastList.Columns.Add(strThreeColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpFor Then MastList.Columns.Add(strFourColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpFiv Then MastList.Columns.Add(strFiveColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpSix Then MastList.Columns.Add(strSixColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpSev Then MastList.Columns.Add(strSevenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpEig Then MastList.Columns.Add(strEightColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpNine Then MastList.Columns.Add(strNineColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpTen Then MastList.Columns.Add(strTenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpEleven Then MastList.Columns.Add(strElevenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpTwelve Then MastList.Columns.Add(strTwelveColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpThirteen Then MastList.Columns.Add(strThirteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpFourteen Then MastList.Columns.Add(strFourteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpFifteen Then MastList.Columns.Add(strFifteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpSixteen Then MastList.Columns.Add(strSixteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpSeventeen Then MastList.Columns.Add(strSeventeenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpEighteen Then MastList.Columns.Add(strEighteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpNineteen Then MastList.Columns.Add(strNineteenColumnsName, 100, HorizontalAlignment.Left)
            If BlnOpTwenty Then MastList.Columns.Add(strTwentyColumnsName, 100, HorizontalAlignment.Left)
        End If
        ' Columns only show in Details view. Grid lines and whole-row selection are set here,
        ' after the rebuild, on the freshly cleared list.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' LoadUserColSetting receives the finished column set under the key SalesRegister. It runs
        ' only after every column exists and before any row is added.
        LoadUserColSetting("SalesRegister", MastList)

        ' Holds 49 cells, indexes 0 to 48: the widest layout has 29 cells before the 20 optional
        ' fields. Every row is built in this buffer and copied into a new ListViewItem, so each row
        ' clears it first to avoid showing values left from the previous row.
        Dim ListViews(48) As String
        ' cnt is the cell cursor. Each row starts it at 0, and every written or skipped cell moves
        ' it on by one. It is a Double that only ever holds whole numbers, and it is converted to
        ' an integer wherever it is used as an index.
        Dim cnt As Double
        Dim DataSetAcc As ADODB.Recordset

        Dim stramt As String

        Dim strSaleProfit As String
        Dim totalrow, othamt As Double
        Dim TotalMoreThanTwoLedger As Boolean
        Dim totalamt As Double
        Dim SalesAccount As String
        Dim TaxAccount As String
        Dim taxamt As Double

        Dim OPToD As String
        Dim SeriesCode As Long
        Dim Vchcode As Long
        ' reccnt and valReccnt drive the loop that joins a voucher's optional field names into
        ' OPToD for the green summary rows. OPToD is reset before each voucher's lookup.
        Dim reccnt, valReccnt As Integer

        ' The tran2 transaction types read are type 1 only by default, and types 1 and 1001 when
        ' the switch at position 25 is on. The same switch also removes the approval filter from
        ' both query branches and turns on the maroon colouring of unapproved vouchers.
        Dim RetRsString As String = "1"
        If ReportFilters.Item(25) = "Y" Then RetRsString = "1,1001"

        ReportHeaderFooterNULL(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, _
                         Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The account-mode word sets this header text and also picks the account filter in both
        ' query branches. A word other than the five listed leaves this header untouched and adds
        ' no account filter to the query.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Account Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account Name   : Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
        End If
        If ReportFilters.Item(3) = "ONE" Then
            ' The sales-type header names the single type only in ONE mode. Any other value shows
            ' All, and no sales-type filter is added to the query.
            Lbl_Header3.Text = "Sales Type : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = "Sales Type : All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
        ' The same test picks the format of each row's date cell, so the header range and the row
        ' dates use one style.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & CalDateMask(CDate(ReportFilters.Item(6))) & " To : " & CalDateMask(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If
        ' The inner select reads voucher lines from tran2 and pulls header values from tran1 per
        ' line through correlated subqueries. Every line of a voucher therefore carries the same
        ' GrandTotal and approval fields. CCVch is 0 here and 1 in the union branch, and the row
        ' loop uses it to colour rows. The whole inner query is wrapped as v so that both branches
        ' can be sorted together.
        strSaleProfit = "select * from ( select dated,vchno,vchcode,srno, 0 as CCVch,vchtype,(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1"
        strSaleProfit = strSaleProfit & ",(select amount from tran1 where vchcode=tran2.vchcode) as GrandTotal"
        strSaleProfit = strSaleProfit & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran2.seriescode) as seriescode1"
        ' The filter at position 8 is spliced in as a master1 column name, so it chooses which
        ' field of the account is shown as the party name.
        strSaleProfit = strSaleProfit & ",V80,(select top 1 m1." & ReportFilters.Item(8) & " from master1 as m1 where m1.code = tran2.V80) as AccountName "
        If ReportFilters.Item(12) = "Y" Then
            strSaleProfit = strSaleProfit & ",mastercode1,(select name from master1 where code=tran2.mastercode1) as ItemName"
            ' Quantity is sign-flipped in SQL before it reaches the cell and the footer total.
            ' Price is read from v2, and netamount from v43 feeds the Rate cell.
            strSaleProfit = strSaleProfit & ",v145 * -1  as qty ,v2 as price,v43 as netamount,v45 as netamount1"
        End If
        If ReportFilters.Item(22) = "Y" Then strSaleProfit = strSaleProfit & ",mastercode2,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre"
        ' City and state are resolved in two steps: the account's V18 or V19 code is looked up in
        ' master1 to get a name.
        If ReportFilters.Item(20) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran2.V80)) as CityName  "
        If ReportFilters.Item(20) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran2.V80)) as StateName "
        If ReportFilters.Item(21) = "Y" Then strSaleProfit = strSaleProfit & ",V81,(select top 1 m1.name from master1 as m1 where m1.code = tran2.V81) as SalePurType "
        If Not ReportState.Comp_GSTType = "VAT" Then
            ' The tax number is read from the party's master1 record, t10 normally and t7 under
            ' VAT. This matches the caption choice made for the column.
            If ReportFilters.Item(9) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran2.V80) as GstNo"
        Else
            If ReportFilters.Item(9) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran2.V80) as GstNo"
        End If
        If ReportFilters.Item(10) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran2.V80) as MobileNo"

        If ReportFilters.Item(11) = "Y" Then
            ' Each tax figure is summed over the voucher's gstsummary rows and negated. The result
            ' is a per-voucher total repeated on every line of that voucher, so the row loop adds
            ' these figures to the footers only on a voucher's first row.
            strSaleProfit = strSaleProfit & ",(select sum(m1.taxamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalTaxableAmt "
            strSaleProfit = strSaleProfit & ",(select sum(m1.igstamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalIgstAmt "
            strSaleProfit = strSaleProfit & ",(select sum(m1.cgstamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalCgstAmt  "
            strSaleProfit = strSaleProfit & ",(select sum(m1.sgstamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalSgstAmt "
            strSaleProfit = strSaleProfit & ",(select sum(m1.surchargeamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalCessAmt "
            strSaleProfit = strSaleProfit & ",(select sum(m1.acessamt)*-1 from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalAcessAmt "
        End If
        ' With bill/ship mode on, these values replace the party name, state, GST number and
        ' mobile number in the row. City still comes from the account.
        If ReportFilters.Item(15) = "Y" Then
            strSaleProfit = strSaleProfit & ",(select partyname from BillSettlement where vchcode=tran2.vchcode) as PartyBillShip "
            strSaleProfit = strSaleProfit & ",(select add1 from BillSettlement where vchcode=tran2.vchcode) as add1BillShip "
            strSaleProfit = strSaleProfit & ",(select add2 from BillSettlement where vchcode=tran2.vchcode) as add2BillShip "
            strSaleProfit = strSaleProfit & ",(select add3 from BillSettlement where vchcode=tran2.vchcode) as add3BillShip "
            strSaleProfit = strSaleProfit & ",(select add4 from BillSettlement where vchcode=tran2.vchcode) as add4BillShip "
            strSaleProfit = strSaleProfit & ",(select name from master1 where code in(select statename from BillSettlement where vchcode=tran2.vchcode)) as statenameBillShip "
            strSaleProfit = strSaleProfit & ",(select statecode from BillSettlement where vchcode=tran2.vchcode) as statecodeBillShip "
            strSaleProfit = strSaleProfit & ",(select mobileno from BillSettlement where vchcode=tran2.vchcode) as mobilenoBillShip "
            strSaleProfit = strSaleProfit & ",(select emailid from BillSettlement where vchcode=tran2.vchcode) as emailidBillShip "
            strSaleProfit = strSaleProfit & ",(select itpan from BillSettlement where vchcode=tran2.vchcode) as itpanBillShip "
            strSaleProfit = strSaleProfit & ",(select gsttin from BillSettlement where vchcode=tran2.vchcode) as gsttinBillShip "
            strSaleProfit = strSaleProfit & ",(select aadharno from BillSettlement where vchcode=tran2.vchcode) as aadharnoBillShip "
        End If
        ' v22 to v26 feed the Comp. Discount cell and v27 to v31 the Comp. Markup cell. disfields
        ' and markfields, read from master1 v1 for the codes in v82 and v83, say how many of those
        ' parts to join.
        If ReportFilters.Item(19) = "Y" Then
            strSaleProfit = strSaleProfit & ",v22,v23,v24,v25,v26,v27,v28,v29,v30,v31 "
            strSaleProfit = strSaleProfit & ",v82,(select v1 from master1 where code = tran2.v82) as disfields"
            strSaleProfit = strSaleProfit & ",v83,(select v1 from master1 where code = tran2.v83) as markfields"
        End If
        ' OtherAmt5 sums v3 over the voucher's trantype 2 lines. It is read into othamt when
        ' ledger columns are on.
        strSaleProfit = strSaleProfit & ",(select sum(t2.v3) from tran2 as t2 where t2.vchcode=tran2.vchcode  and trantype=2) as OtherAmt5"
        ' Only the first CheckList match is taken, filtered on method 1, Type 2 and the row's own
        ' vchtype.
        If ReportFilters.Item(24) = "Y" Then
            strSaleProfit = strSaleProfit & ",(select top 1 UserName from CheckList where Vchcode=tran2.vchcode and method=1 and Type=2 and TranMastType=tran2.vchtype) as uname"
            strSaleProfit = strSaleProfit & ",(select top 1 EntryDate from CheckList where Vchcode=tran2.vchcode and method=1 and Type=2 and TranMastType=tran2.vchtype) as EntryDate1"
        End If
        ' Each opf column is a separate subquery on vchotherinfo and is added only for an enabled
        ' flag. The row loop reads these columns by name, so the names opf1 to opf20 must not
        ' change.
        If BlnOpOne Then strSaleProfit = strSaleProfit & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        If BlnOpTwo Then strSaleProfit = strSaleProfit & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        If BlnOpThr Then strSaleProfit = strSaleProfit & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        If BlnOpFor Then strSaleProfit = strSaleProfit & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        If BlnOpFiv Then strSaleProfit = strSaleProfit & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        If BlnOpSix Then strSaleProfit = strSaleProfit & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        If BlnOpSev Then strSaleProfit = strSaleProfit & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        If BlnOpEig Then strSaleProfit = strSaleProfit & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        If BlnOpNine Then strSaleProfit = strSaleProfit & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        If BlnOpTen Then strSaleProfit = strSaleProfit & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        If BlnOpEleven Then strSaleProfit = strSaleProfit & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        If BlnOpTwelve Then strSaleProfit = strSaleProfit & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        If BlnOpThirteen Then strSaleProfit = strSaleProfit & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        If BlnOpFourteen Then strSaleProfit = strSaleProfit & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        If BlnOpFifteen Then strSaleProfit = strSaleProfit & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        If BlnOpSixteen Then strSaleProfit = strSaleProfit & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        If BlnOpSeventeen Then strSaleProfit = strSaleProfit & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        If BlnOpEighteen Then strSaleProfit = strSaleProfit & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        If BlnOpNineteen Then strSaleProfit = strSaleProfit & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        If BlnOpTwenty Then strSaleProfit = strSaleProfit & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"

        ' The date range is inclusive at both ends, with dates rendered by FormatDate.
        strSaleProfit = strSaleProfit & " from tran2 where trantype in (" & RetRsString & ")"
        strSaleProfit = strSaleProfit & " and dated >= " & FormatDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters.Item(7)), 0, False) & "  "
        ' When unapproved vouchers are excluded, a voucher is kept only if its tran1 header has
        ' ApprovalStatus 0 or a non-zero v40.
        If ReportFilters.Item(25) = "N" Then
            strSaleProfit = strSaleProfit & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "
        End If

        ' Without the switch at position 23, only vchtype 9 lines are read and a named series
        ' matches one code. With it, vchtype 3 lines are added too, and a named series matches the
        ' code looked up under the same name for each of the two types.
        If ReportFilters.Item(23) = "N" Then
            strSaleProfit = strSaleProfit & "  and vchtype=9  "
            If ReportFilters.Item(5) = "--All Series--" Then
                strSaleProfit = strSaleProfit & ""
            Else
                strSaleProfit = strSaleProfit & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "  "
            End If
        Else
            strSaleProfit = strSaleProfit & "  and vchtype in (9,3)  "
            If ReportFilters.Item(5) = "--All Series--" Then
                strSaleProfit = strSaleProfit & ""
            Else
                strSaleProfit = strSaleProfit & " and seriescode in ( " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "," & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3) & "  )  "
            End If

        End If

        ' The account filter tests tran2.V80, and ALL adds nothing. In SELECTED mode,
        ' ReportState.TempSelectedAccount is inserted unchanged into the IN clause, so it has to
        ' hold a comma-separated code list when this mode is used.
        If ReportFilters.Item(0) = "ONE" Then
            strSaleProfit = strSaleProfit & " and V80 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "ALL" Then
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' In GROUP mode, -1 is appended directly after the text that CheckGroup returns,
            ' inside the parentgrp list.
            strSaleProfit = strSaleProfit & " and V80 in ( select code from master1 where parentgrp in (" & CheckGroup(ReportFilters.Item(1), False) & "-1))"
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            strSaleProfit = strSaleProfit & " and V80 in (" & ReportState.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            strSaleProfit = strSaleProfit & " and V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
        End If
        ' A single sales type is matched against v3 on the voucher's tran1 header, through a
        ' subquery on the voucher code.
        If ReportFilters.Item(3) = "ONE" Then
            strSaleProfit = strSaleProfit & " and vchcode in (select vchcode from tran1 where  v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ")) "
        End If
        If ReportFilters.Item(12) = "N" Then
            strSaleProfit = strSaleProfit & " and srno =1 "
        End If
        ' The union branch adds cancelled vchtype 9 headers from tran1 (Cancelled <> 0). UNION ALL
        ' needs the same number and order of columns in both branches. So every column the first
        ' branch adds under a switch is matched here, under the same switch, by a literal 0, an
        ' empty string or a header field. Its rows have srno 0 and GrandTotal 0, so the
        ' per-voucher tax and ledger lookups skip them and their amount cells show zero.
        If ReportFilters.Item(17) = "Y" Then
            strSaleProfit = strSaleProfit & " union all "
            strSaleProfit = strSaleProfit & " select dated,vchno,vchcode,0 as srno , 1 as CCVch,vchtype , v40 as vchaproval,ApprovalStatus as vchaproval1"
            strSaleProfit = strSaleProfit & ",0 as GrandTotal"
            strSaleProfit = strSaleProfit & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran1.seriescode) as seriescode1"
            strSaleProfit = strSaleProfit & ",V1,(select top 1 m1." & ReportFilters.Item(8) & " from master1 as m1 where m1.code = tran1.V1) as AccountName "
            If ReportFilters.Item(12) = "Y" Then
                strSaleProfit = strSaleProfit & ",0 as mastercode1,'' as ItemName"
                strSaleProfit = strSaleProfit & ",0  as qty ,0 as price,0 as netamount,0 as netamount1"
            End If
            If ReportFilters.Item(22) = "Y" Then strSaleProfit = strSaleProfit & ",0 as mastercode2,'' as MaterialCentre"
            If ReportFilters.Item(20) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran1.V1)) as CityName  "
            If ReportFilters.Item(20) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran1.V1)) as StateName "
            If ReportFilters.Item(21) = "Y" Then strSaleProfit = strSaleProfit & ",V3,(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "
            If Not ReportState.Comp_GSTType = "VAT" Then
                If ReportFilters.Item(9) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            Else
                If ReportFilters.Item(9) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            End If
            If ReportFilters.Item(10) = "Y" Then strSaleProfit = strSaleProfit & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"
            If ReportFilters.Item(11) = "Y" Then
                strSaleProfit = strSaleProfit & ",0 as TotalTaxableAmt "
                strSaleProfit = strSaleProfit & ",0 as TotalIgstAmt "
                strSaleProfit = strSaleProfit & ",0 as TotalCgstAmt  "
                strSaleProfit = strSaleProfit & ",0 as TotalSgstAmt "
                strSaleProfit = strSaleProfit & ",0 as TotalCessAmt "
                strSaleProfit = strSaleProfit & ",0 as TotalAcessAmt "
            End If
            If ReportFilters.Item(15) = "Y" Then
                strSaleProfit = strSaleProfit & " ,'' as PartyBillShip ,'' as add1BillShip ,'' as add2BillShip ,'' as add3BillShip ,'' as add4BillShip ,'' as statenameBillShip ,"
                strSaleProfit = strSaleProfit & " '' as statecodeBillShip ,'' as mobilenoBillShip ,'' as emailidBillShip ,'' as itpanBillShip ,'' as gsttinBillShip ,'' as aadharnoBillShip  "
            End If
            If ReportFilters.Item(19) = "Y" Then
                strSaleProfit = strSaleProfit & ",0 as v22,0 as v23,0 as v24,0 as v25,0 as v26,0 as v27,0 as v28,0 as v29,0 as v30,0 as v31 "
                strSaleProfit = strSaleProfit & ",0 as v82,'' as disfields"
                strSaleProfit = strSaleProfit & ",0 as v83,'' as markfields"
            End If
            strSaleProfit = strSaleProfit & ",0 as OtherAmt5"
            ' Cheklist Extra Added
            If ReportFilters.Item(24) = "Y" Then
                strSaleProfit = strSaleProfit & ",(select top 1 UserName from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as uname"
                strSaleProfit = strSaleProfit & ",(select top 1 EntryDate from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as EntryDate1"
            End If
            If BlnOpOne Then strSaleProfit = strSaleProfit & ",'' as opf1"
            If BlnOpTwo Then strSaleProfit = strSaleProfit & ",'' as opf2"
            If BlnOpThr Then strSaleProfit = strSaleProfit & ",'' as opf3"
            If BlnOpFor Then strSaleProfit = strSaleProfit & ",'' as opf4"
            If BlnOpFiv Then strSaleProfit = strSaleProfit & ",'' as opf5"
            If BlnOpSix Then strSaleProfit = strSaleProfit & ",'' as opf6"
            If BlnOpSev Then strSaleProfit = strSaleProfit & ",'' as opf7"
            If BlnOpEig Then strSaleProfit = strSaleProfit & ",'' as opf8"
            If BlnOpNine Then strSaleProfit = strSaleProfit & ",'' as opf9"
            If BlnOpTen Then strSaleProfit = strSaleProfit & ",'' as opf10"
            If BlnOpEleven Then strSaleProfit = strSaleProfit & ",'' as opf11"
            If BlnOpTwelve Then strSaleProfit = strSaleProfit & ",'' as opf12"
            If BlnOpThirteen Then strSaleProfit = strSaleProfit & ",'' as opf13"
            If BlnOpFourteen Then strSaleProfit = strSaleProfit & ",'' as opf14"
            If BlnOpFifteen Then strSaleProfit = strSaleProfit & ",'' as opf15"
            If BlnOpSixteen Then strSaleProfit = strSaleProfit & ",'' as opf16"
            If BlnOpSeventeen Then strSaleProfit = strSaleProfit & ",'' as opf17"
            If BlnOpEighteen Then strSaleProfit = strSaleProfit & ",'' as opf18"
            If BlnOpNineteen Then strSaleProfit = strSaleProfit & ",'' as opf19"
            If BlnOpTwenty Then strSaleProfit = strSaleProfit & ",'' as opf20"
            ' Only vchtype 9 headers are added here, even when vchtype 3 lines are included above,
            ' and a named series matches only its vchtype 9 code. The approval, date, account and
            ' sales-type filters are applied to the header fields, with V1 as the account and v3
            ' as the sales type.
            strSaleProfit = strSaleProfit & " from tran1 where  vchtype=9 and Cancelled<>0 "
            If ReportFilters.Item(25) = "N" Then
                strSaleProfit = strSaleProfit & "  and (ApprovalStatus = 0 or v40 <> 0) "
            End If
            strSaleProfit = strSaleProfit & " and dated >= " & FormatDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters.Item(7)), 0, False) & "  "

            If ReportFilters.Item(5) = "--All Series--" Then
                strSaleProfit = strSaleProfit & ""
            Else
                strSaleProfit = strSaleProfit & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "  "
            End If
            If ReportFilters.Item(0) = "ONE" Then
                strSaleProfit = strSaleProfit & " and V1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
            ElseIf ReportFilters.Item(0) = "ALL" Then
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                strSaleProfit = strSaleProfit & " and V1 in ( select code from master1 where parentgrp in (" & CheckGroup(ReportFilters.Item(1), False) & "-1))"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                strSaleProfit = strSaleProfit & " and V1 in (" & ReportState.TempSelectedAccount & ")"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                strSaleProfit = strSaleProfit & " and V1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
            End If
            If ReportFilters.Item(3) = "ONE" Then strSaleProfit = strSaleProfit & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 13, 0) & ") "
        End If
        ' Sorting by date, voucher number, voucher code, type and line number keeps all lines of a
        ' voucher together, in line order. The row loop relies on this when it compares each row's
        ' voucher code with the previous one to detect a new voucher.
        strSaleProfit = strSaleProfit & " ) as v order by dated,vchno,vchcode,vchtype,srno "
        Dim DataSet As New ADODB.Recordset
        DataSet = QueryExecutor.RunSqlQueryReturn(strSaleProfit, 1)
        ' ProgressCounter is a member outside this method. Starting it at 1 makes the last row
        ' report 100 percent.
        ProgressCounter = 1

        stramt = ""
        DataSetAcc = New ADODB.Recordset
        SalesAccount = ""
        totalamt = 0
        TaxAccount = ""
        taxamt = 0
        othamt = 0
        totalrow = 0
        ' The sentinel code means no row has been seen yet. The first row therefore always counts
        ' as a new voucher, and no optional-field summary is emitted before it.
        Vchcode = -99999999999999
        SeriesCode = -99999999999999
        TotalMoreThanTwoLedger = False
        ' An empty result skips the loop, but the closing summary after it still runs, using the
        ' sentinel codes.
        If DataSet.RecordCount > 0 Then
            Do While Not DataSet.EOF
                ' reportAbort is checked once per row. Leaving here keeps the rows already added
                ' but skips the closing steps, so the progress bar stays visible.
                If ReportState.reportAbort = True Then Exit Sub
                ' Example: with 200 records, the 50th row sets (50 / 200) * 100 = 25. The Double
                ' result is converted to the bar's integer Value.
                PrgressBar.Value = (ProgressCounter / DataSet.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1


                ListViews(0) = ""
                ListViews(1) = ""
                ListViews(2) = ""
                ListViews(3) = ""
                ListViews(4) = ""
                ListViews(5) = ""
                ListViews(6) = ""
                ListViews(7) = ""
                ListViews(8) = ""
                ListViews(9) = ""
                ListViews(10) = ""
                ListViews(11) = ""
                ListViews(12) = ""
                ListViews(13) = ""
                ListViews(14) = ""
                ListViews(15) = ""
                ListViews(16) = ""
                ListViews(17) = ""
                ListViews(18) = ""
                ListViews(19) = ""
                ListViews(20) = ""
                ListViews(21) = ""
                ListViews(22) = ""
                ListViews(23) = ""
                ListViews(24) = ""
                ListViews(25) = ""
                ListViews(26) = ""
                ListViews(27) = ""
                ListViews(28) = ""
                ListViews(29) = ""
                ListViews(30) = ""
                For k As Integer = 31 To 48 : ListViews(k) = "" : Next

                ' A row is a full row, with header cells and voucher amounts, when the switch at
                ' position 16 is on or when the row starts a new voucher. Otherwise it is a
                ' continuation row. Example: a voucher with three item lines and the switch off
                ' gives one full row and two continuation rows whose header cells stay blank.
                TotalMoreThanTwoLedger = False
                If ReportFilters.Item(16) = "Y" Then
                    TotalMoreThanTwoLedger = True
                ElseIf Not Vchcode = DataSet.Fields("Vchcode").Value Then
                    TotalMoreThanTwoLedger = True
                ElseIf Vchcode = DataSet.Fields("Vchcode").Value Then
                    TotalMoreThanTwoLedger = False
                End If


                ' Voucher-level values are reset and recomputed only when the voucher code
                ' changes, so continuation rows reuse what the voucher's first row found. totalrow
                ' adds the taxable amount and every tax kind, and Other Amt is derived from it
                ' further down.
                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                    SalesAccount = ""
                    totalamt = 0
                    TaxAccount = ""
                    taxamt = 0
                    othamt = 0
                    totalrow = 0

                    If ReportFilters.Item(11) = "Y" And DataSet.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(DataSet.Fields("TotalTaxableAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalTaxableAmt").Value)
                        If Not IsDBNull(DataSet.Fields("TotalIgstAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalIgstAmt").Value)
                        If Not IsDBNull(DataSet.Fields("TotalCgstAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalCgstAmt").Value)
                        If Not IsDBNull(DataSet.Fields("TotalCgstAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalSgstAmt").Value)
                        If Not IsDBNull(DataSet.Fields("TotalCessAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalCessAmt").Value)
                        If Not IsDBNull(DataSet.Fields("TotalAcessAmt").Value) Then totalrow = totalrow + CDbl(DataSet.Fields("TotalAcessAmt").Value)
                    End If
                    If ReportFilters.Item(13) = "Y" And DataSet.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(DataSet.Fields("OtherAmt5").Value) Then
                            othamt = FormatAmount2(DataSet.Fields("OtherAmt5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' Grouping by mastercode1 gives one row per ledger among the voucher's
                        ' trantype 0 lines whose master sits under parentgrp 123. Each row holds
                        ' the sum of v3 for that ledger.
                        stramt = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & DataSet.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =123)  group by mastercode1"

                        ' Amounts are summed across all returned ledgers, while the name keeps
                        ' whichever ledger was read last. Example: sales ledgers of 700 and 300
                        ' give a Sales Amt of 1000 beside one of the two names.
                        DataSetAcc = QueryExecutor.RunSqlQueryReturn(stramt, 1)
                        If DataSetAcc.RecordCount > 0 Then
                            Do While Not DataSetAcc.EOF
                                If Not IsDBNull(DataSetAcc.Fields("salesaccount").Value) Then
                                    SalesAccount = DataSetAcc.Fields("salesaccount").Value
                                End If
                                If Not IsDBNull(DataSetAcc.Fields("salesamt").Value) Then
                                    totalamt = totalamt + DataSetAcc.Fields("salesamt").Value
                                End If

                                DataSetAcc.MoveNext()
                            Loop
                        End If
                        ' The tax ledger lookup repeats the same pattern for masters under
                        ' parentgrp 118, filling TaxAccount and taxamt.
                        stramt = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & DataSet.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        DataSetAcc = QueryExecutor.RunSqlQueryReturn(stramt, 1)
                        If DataSetAcc.RecordCount > 0 Then

                            Do While Not DataSetAcc.EOF
                                If Not IsDBNull(DataSetAcc.Fields("taxaccount").Value) Then
                                    TaxAccount = DataSetAcc.Fields("taxaccount").Value
                                End If
                                If Not IsDBNull(DataSetAcc.Fields("taxamount").Value) Then
                                    taxamt = taxamt + DataSetAcc.Fields("taxamount").Value
                                End If
                                DataSetAcc.MoveNext()
                            Loop
                        End If

                    End If
                End If
                ' When the voucher code changes, a green row for the voucher just finished is
                ' added before the current row. It is built from that voucher's vchotherinfo
                ' record and the optional-field count stored in v14 of its series master. The
                ' buffer is cleared for the green row and is then rewritten from cell 0 for the
                ' current row.
                If Not Vchcode = -99999999999999 And Not Vchcode = DataSet.Fields("Vchcode").Value Then
                    If ReportFilters.Item(14) = "Y" Then

                        Dim rst As New ADODB.Recordset
                        rst = QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & SeriesCode & ") as noofop from vchotherinfo as m where m.vchcode=" & Vchcode & "", 1)
                        reccnt = 0
                        valReccnt = 0
                        OPToD = ""
                        If rst.RecordCount > 0 Then


                            Do While Not rst.EOF
                                ListViews(0) = ""
                                ListViews(1) = ""
                                ListViews(2) = ""
                                ListViews(3) = ""
                                ListViews(4) = ""
                                ListViews(5) = ""
                                ListViews(6) = ""
                                ListViews(7) = ""
                                ListViews(8) = ""
                                ListViews(9) = ""
                                ListViews(10) = ""
                                ListViews(11) = ""
                                ListViews(12) = ""
                                ListViews(13) = ""
                                ListViews(14) = ""
                                ListViews(15) = ""
                                ListViews(16) = ""
                                ListViews(17) = ""
                                ListViews(18) = ""
                                ListViews(19) = ""
                                ListViews(20) = ""
                                ListViews(21) = ""
                                ListViews(22) = ""
                                ListViews(23) = ""
                                ListViews(24) = ""
                                ListViews(25) = ""
                                ListViews(26) = ""
                                ListViews(27) = ""
                                ListViews(28) = ""
                                ListViews(29) = ""
                                ListViews(30) = ""
                                For k As Integer = 31 To 48 : ListViews(k) = "" : Next
                                ' noofop is the field count taken from the series master, and it
                                ' decides how many op columns of the record are read.
                                valReccnt = rst.Fields("noofop").Value
                                ' Names are joined with " , " up to the series' count. Example: a
                                ' count of 2, with codes that name Red and Large, gives "Red ,
                                ' Large". A count of 0 leaves the text empty. If several records
                                ' come back, each one restarts the text, so the last record's
                                ' names are shown.
                                For reccnt = 1 To valReccnt
                                    If reccnt = 1 Then
                                        OPToD = MasterData.MasterOptFldCode2Name(rst.Fields("op" & reccnt & "").Value)
                                    Else
                                        OPToD = OPToD & " , " & MasterData.MasterOptFldCode2Name(rst.Fields("op" & reccnt & "").Value)
                                    End If
                                Next
                                rst.MoveNext()
                            Loop
                            ' The joined names go in cell 2, under the Party Name column. Green
                            ' colour sets the row apart from data rows.
                            ListViews(2) = OPToD
                            Dim lvi As ListViewItem
                            lvi = New ListViewItem(ListViews)
                            lvi.ForeColor = Drawing.Color.Green
                            MastList.Items.Add(lvi)
                        End If
                    End If
                End If


                ' Every row is written from cell 0. The cursor, not a fixed index, decides which
                ' column each later value lands in.
                cnt = 0
                If TotalMoreThanTwoLedger = True Then


                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        ListViews(cnt) = CalDateMask(CDate(DataSet.Fields("dated").Value))
                    Else
                        ListViews(cnt) = Format(DataSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    cnt = cnt + 1
                    ListViews(cnt) = Trim(DataSet.Fields("vchno").Value)
                    cnt = cnt + 1
                    ' The party cell takes the bill/ship party name in bill/ship mode, otherwise
                    ' the account name. A DBNull leaves the cell blank, but the cursor still moves
                    ' on.
                    If ReportFilters.Item(15) = "Y" Then
                        If Not IsDBNull(DataSet.Fields("PartyBillShip").Value) Then
                            ListViews(cnt) = DataSet.Fields("PartyBillShip").Value
                        End If
                        cnt = cnt + 1
                    Else
                        If Not IsDBNull(DataSet.Fields("AccountName").Value) Then ListViews(cnt) = DataSet.Fields("AccountName").Value
                        cnt = cnt + 1
                    End If
                    If ReportFilters.Item(20) = "Y" Then
                        If Not IsDBNull(DataSet.Fields("CityName").Value) Then
                            ListViews(cnt) = DataSet.Fields("CityName").Value
                        End If
                        cnt = cnt + 1
                        ' City always comes from the account. State comes from the bill/ship
                        ' record in bill/ship mode.
                        If ReportFilters.Item(15) = "Y" Then
                            If Not IsDBNull(DataSet.Fields("statenameBillShip").Value) Then
                                ListViews(cnt) = DataSet.Fields("statenameBillShip").Value
                            End If
                            cnt = cnt + 1
                        Else
                            If Not IsDBNull(DataSet.Fields("StateName").Value) Then
                                ListViews(cnt) = DataSet.Fields("StateName").Value
                            End If
                            cnt = cnt + 1
                        End If
                    End If
                    ' The tax number and mobile number cells follow the same pattern: bill/ship
                    ' values in bill/ship mode, account values otherwise.
                    If ReportFilters.Item(9) = "Y" Then
                        If ReportFilters.Item(15) = "Y" Then
                            If Not IsDBNull(DataSet.Fields("gsttinBillShip").Value) Then
                                ListViews(cnt) = DataSet.Fields("gsttinBillShip").Value
                            End If
                            cnt = cnt + 1
                        Else
                            If Not IsDBNull(DataSet.Fields("GstNo").Value) Then
                                ListViews(cnt) = DataSet.Fields("GstNo").Value
                            End If
                            cnt = cnt + 1
                        End If
                    End If
                    If ReportFilters.Item(10) = "Y" Then
                        If ReportFilters.Item(15) = "Y" Then
                            If Not IsDBNull(DataSet.Fields("mobilenoBillShip").Value) Then
                                ListViews(cnt) = DataSet.Fields("mobilenoBillShip").Value
                            End If
                            cnt = cnt + 1
                        Else
                            If Not IsDBNull(DataSet.Fields("MobileNo").Value) Then
                                ListViews(cnt) = DataSet.Fields("MobileNo").Value
                            End If
                            cnt = cnt + 1
                        End If

                    End If
                    ' The sales-type cell shows the name resolved from the line's V81, or from the
                    ' header's V3 for union rows.
                    If ReportFilters.Item(21) = "Y" Then
                        If Not IsDBNull(DataSet.Fields("SalePurType").Value) Then
                            ListViews(cnt) = DataSet.Fields("SalePurType").Value
                        End If
                        cnt = cnt + 1
                    End If
                    ' The bill amount is shown on every full row, but it is added to its footer
                    ' only on a voucher's first row. Full rows repeated under the position-16
                    ' switch therefore do not count it twice. vchtype 3 amounts are negated.
                    ' Example: vchtype 9 totals of 1180 and 590 and a vchtype 3 total of 236 give
                    ' a footer of 1180 + 590 - 236 = 1534.
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters.Item(11) = "N" Then
                            If DataSet.Fields("vchtype").Value = 3 Then
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value * -1, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    ' An empty or Nothing footer entry is seeded with 0 so that
                                    ' CDbl can parse it. Every running total below uses the same
                                    ' step, and each total is re-rounded to two places as it
                                    ' grows.
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value * -1), 2)
                                End If
                            Else
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value), 2)
                                End If
                            End If
                            cnt = cnt + 1
                        End If
                    Else
                        If DataSet.Fields("vchtype").Value = 3 Then
                            ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value * -1, 2)
                            If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value * -1), 2)
                            End If
                        Else
                            ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value, 2)
                            If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value), 2)
                            End If
                        End If
                        cnt = cnt + 1
                    End If
                Else
                    ListViews(cnt) = ""
                    cnt = cnt + 1
                    ListViews(cnt) = ""
                    cnt = cnt + 1
                    ListViews(cnt) = ""
                    cnt = cnt + 1
                    If ReportFilters.Item(20) = "Y" Then
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                    End If
                    If ReportFilters.Item(9) = "Y" Then
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                    End If
                    If ReportFilters.Item(10) = "Y" Then
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                    End If
                    If ReportFilters.Item(21) = "Y" Then
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                    End If
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters.Item(11) = "N" Then
                            ListViews(cnt) = ""
                            cnt = cnt + 1
                        End If
                    Else
                        ListViews(cnt) = ""
                        cnt = cnt + 1
                    End If
                End If

                ' The material centre, item and optional-field cells are per line, so they are
                ' written on every row, full or continuation.
                If ReportFilters.Item(22) = "Y" Then
                    If Not IsDBNull(DataSet.Fields("MaterialCentre").Value) Then
                        ListViews(cnt) = DataSet.Fields("MaterialCentre").Value
                    End If
                    cnt = cnt + 1
                End If
                If ReportFilters.Item(12) = "Y" Then
                    ' Union rows supply an empty item name and a zero quantity, price and amount.
                    ListViews(cnt) = DataSet.Fields("ItemName").Value
                    cnt = cnt + 1
                    ' Quantity adds to its footer on every row, because each line has its own
                    ' quantity. The footer is rounded to two places, while the cell uses the
                    ' inventory quantity decimals.
                    ListViews(cnt) = adjDblStrin(DataSet.Fields("qty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("qty").Value), 2)
                    cnt = cnt + 1
                    If ReportFilters.Item(18) = "Y" Then
                        ' The list price is always shown with two decimals, whatever the currency
                        ' setting.
                        ListViews(cnt) = FormatAmount2(DataSet.Fields("price").Value, 2)
                        cnt = cnt + 1
                    End If
                    ' Discount parts are joined with " + " up to the count in disfields. Example:
                    ' disfields 2 with v22 = 10 and v23 = 5 gives "10 + 5". A count outside 1 to 5
                    ' leaves the cell empty. The cursor advances whether or not the count is
                    ' DBNull, which keeps the column aligned.
                    If ReportFilters.Item(19) = "Y" Then
                        If InventorySettings.EnableItemWiseDiscount = True Then
                            If Not IsDBNull(DataSet.Fields("disfields").Value) Then
                                ListViews(cnt) = ""
                                If DataSet.Fields("disfields").Value = 1 Then ListViews(cnt) = DataSet.Fields("v22").Value
                                If DataSet.Fields("disfields").Value = 2 Then ListViews(cnt) = DataSet.Fields("v22").Value & " + " & DataSet.Fields("v23").Value
                                If DataSet.Fields("disfields").Value = 3 Then ListViews(cnt) = DataSet.Fields("v22").Value & " + " & DataSet.Fields("v23").Value & " + " & DataSet.Fields("v24").Value
                                If DataSet.Fields("disfields").Value = 4 Then ListViews(cnt) = DataSet.Fields("v22").Value & " + " & DataSet.Fields("v23").Value & " + " & DataSet.Fields("v24").Value & " + " & DataSet.Fields("v25").Value
                                If DataSet.Fields("disfields").Value = 5 Then ListViews(cnt) = DataSet.Fields("v22").Value & " + " & DataSet.Fields("v23").Value & " + " & DataSet.Fields("v24").Value & " + " & DataSet.Fields("v25").Value & " + " & DataSet.Fields("v26").Value
                                cnt = cnt + 1
                            Else
                                ListViews(cnt) = ""
                                cnt = cnt + 1
                            End If
                        End If
                        ' Markup works the same way, using markfields and v27 to v31.
                        If InventorySettings.EnableItemWiseMarkup Then
                            If Not IsDBNull(DataSet.Fields("markfields").Value) Then
                                ListViews(cnt) = ""
                                If DataSet.Fields("markfields").Value = 1 Then ListViews(cnt) = DataSet.Fields("v27").Value
                                If DataSet.Fields("markfields").Value = 2 Then ListViews(cnt) = DataSet.Fields("v27").Value & " + " & DataSet.Fields("v28").Value
                                If DataSet.Fields("markfields").Value = 3 Then ListViews(cnt) = DataSet.Fields("v27").Value & " + " & DataSet.Fields("v28").Value & " + " & DataSet.Fields("v29").Value
                                If DataSet.Fields("markfields").Value = 4 Then ListViews(cnt) = DataSet.Fields("v27").Value & " + " & DataSet.Fields("v28").Value & " + " & DataSet.Fields("v29").Value & " + " & DataSet.Fields("v30").Value
                                If DataSet.Fields("markfields").Value = 5 Then ListViews(cnt) = DataSet.Fields("v27").Value & " + " & DataSet.Fields("v28").Value & " + " & DataSet.Fields("v29").Value & " + " & DataSet.Fields("v30").Value & " + " & DataSet.Fields("v31").Value
                                cnt = cnt + 1
                            Else
                                ListViews(cnt) = ""
                                cnt = cnt + 1
                            End If
                        End If
                    End If

                    ' The Rate cell holds the line's netamount, rounded to the currency's decimal
                    ' places.
                    ListViews(cnt) = FormatAmount2(DataSet.Fields("netamount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    cnt = cnt + 1
                End If
                ' Tax cells are filled only on full rows. A DBNull figure leaves its cell blank
                ' but still moves the cursor, and each figure reaches its footer only on a
                ' voucher's first row.
                If TotalMoreThanTwoLedger = True Then
                    If ReportFilters.Item(11) = "Y" Then
                        ' For Pakistan the four cells are Taxable Amt, Tax Amt (fed from the
                        ' summed sgst), Other Amt and Bill Amount.
                        If ReportState.Comp_Country = "Pakistan" Then
                            If Not IsDBNull(DataSet.Fields("TotalTaxableAmt").Value) Then
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalTaxableAmt").Value), 2)
                                End If
                            End If
                            cnt = cnt + 1
                            If Not IsDBNull(DataSet.Fields("TotalSgstAmt").Value) Then
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalSgstAmt").Value), 2)
                                End If
                            End If
                            cnt = cnt + 1
                            ' Other Amt is what the bill total holds beyond the taxable amount and
                            ' taxes gathered in totalrow. For vchtype 9 it is GrandTotal -
                            ' totalrow; for other types it is (GrandTotal + totalrow) * -1.
                            ' Example: GrandTotal 1200 with taxable 1000 and taxes 180 gives 20.
                            ' For another type, GrandTotal -1200 with totalrow 1180 gives (-1200 +
                            ' 1180) * -1 = 20.
                            Dim taxamtPak As Double = 0
                            If DataSet.Fields("vchtype").Value = 9 Then
                                taxamtPak = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow * -1)
                            Else
                                taxamtPak = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow)
                                taxamtPak = taxamtPak * -1
                            End If
                            If taxamtPak < 0 Then taxamtPak = taxamtPak
                            ListViews(cnt) = FormatAmount2(taxamtPak, 2)
                            If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (taxamtPak), 2)
                            End If
                            cnt = cnt + 1

                            ' The bill amount closes the Pakistan tax block, negated for vchtype 3
                            ' and totalled once per voucher, as in the other bill amount cell.
                            If DataSet.Fields("vchtype").Value = 3 Then
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value * -1, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value * -1), 2)
                                End If
                            Else
                                ListViews(cnt) = FormatAmount2(DataSet.Fields("GrandTotal").Value, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("GrandTotal").Value), 2)
                                End If
                            End If
                            cnt = cnt + 1

                        Else
                            ' For other countries outside India the cells are Taxable Amt, VAT Amt
                            ' (summed sgst), Import Tax (summed igst), optional Cess and Acess,
                            ' then Other Amt.
                            If ReportState.Comp_Country <> "India" Then
                                If Not IsDBNull(DataSet.Fields("TotalTaxableAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalTaxableAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If Not IsDBNull(DataSet.Fields("TotalSgstAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalSgstAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If Not IsDBNull(DataSet.Fields("TotalIgstAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalIgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalIgstAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                ' The cess cells exist only under the same Or that added their
                                ' columns. When the setting is off, the cursor does not move for
                                ' them.
                                If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then
                                    If Not IsDBNull(DataSet.Fields("TotalCessAmt").Value) Then
                                        ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalCessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalCessAmt").Value), 2)
                                        End If
                                    End If
                                    cnt = cnt + 1
                                End If
                                If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then
                                    If Not IsDBNull(DataSet.Fields("TotalAcessAmt").Value) Then
                                        ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalAcessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalAcessAmt").Value), 2)
                                        End If
                                    End If
                                    cnt = cnt + 1
                                End If
                                ' Other Amt uses the same derivation from GrandTotal and totalrow
                                ' as the Pakistan branch.
                                Dim taxamtnWd As Double = 0
                                If DataSet.Fields("vchtype").Value = 9 Then
                                    taxamtnWd = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow * -1)
                                Else
                                    taxamtnWd = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow)
                                    taxamtnWd = taxamtnWd * -1
                                End If
                                If taxamtnWd < 0 Then taxamtnWd = taxamtnWd
                                ListViews(cnt) = FormatAmount2(taxamtnWd, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (taxamtnWd), 2)
                                End If
                                cnt = cnt + 1
                            Else
                                ' For India the order is Taxable Amount, IGST, CGST, SGST or UTGST
                                ' (both from the summed sgst), optional Cess and Acess, then Other
                                ' Amt.
                                If Not IsDBNull(DataSet.Fields("TotalTaxableAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalTaxableAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalTaxableAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If Not IsDBNull(DataSet.Fields("TotalIgstAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalIgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalIgstAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If Not IsDBNull(DataSet.Fields("TotalCgstAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalCgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalCgstAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If Not IsDBNull(DataSet.Fields("TotalSgstAmt").Value) Then
                                    ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalSgstAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalSgstAmt").Value), 2)
                                    End If
                                End If
                                cnt = cnt + 1
                                If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then
                                    If Not IsDBNull(DataSet.Fields("TotalCessAmt").Value) Then
                                        ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalCessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalCessAmt").Value), 2)
                                        End If
                                    End If
                                    cnt = cnt + 1
                                End If
                                If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then
                                    If Not IsDBNull(DataSet.Fields("TotalAcessAmt").Value) Then
                                        ListViews(cnt) = FormatAmount2(DataSet.Fields("TotalAcessAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + CDbl(DataSet.Fields("TotalAcessAmt").Value), 2)
                                        End If
                                    End If
                                    cnt = cnt + 1
                                End If
                                ' Same Other Amt derivation again; it fills the column that closes
                                ' the Indian tax block.
                                Dim txAmtIndia As Double = 0
                                If DataSet.Fields("vchtype").Value = 9 Then
                                    txAmtIndia = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow * -1)
                                Else
                                    txAmtIndia = CDbl(DataSet.Fields("GrandTotal").Value) + (totalrow)
                                    txAmtIndia = txAmtIndia * -1
                                End If
                                If txAmtIndia < 0 Then txAmtIndia = txAmtIndia
                                ListViews(cnt) = FormatAmount2(txAmtIndia, 2)
                                If Not Vchcode = DataSet.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                    Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (txAmtIndia), 2)
                                End If
                                cnt = cnt + 1
                            End If

                        End If

                    End If
                Else
                    ' A further line of the voucher leaves the tax cells blank but steps over as many
                    ' as the voucher's first row writes (four for Pakistan; otherwise the taxable
                    ' amount, each tax, cess and additional cess when on, and Other Amt), so the
                    ' optional fields after them stay under their own columns.
                    If ReportFilters.Item(11) = "Y" Then
                        cnt = cnt + 4
                        If ReportState.Comp_Country <> "Pakistan" Then
                            If ReportState.Comp_Country = "India" Then cnt = cnt + 1
                            If ReportState.Comp_EnableCess Or GstInfoSettings.EnableCess Then cnt = cnt + 1
                            If ReportState.Comp_EnableACess Or GstInfoSettings.EnableAddCess Then cnt = cnt + 1
                        End If
                    End If
                End If
                ' Ledger cells appear only on full rows. Their names and sums carry across a
                ' voucher's lines, because they are reset only when the voucher code changes. The
                ' Sales Amt. and Tax Amt. footers grow on each full row that writes them.
                If TotalMoreThanTwoLedger = True Then
                    If ReportFilters.Item(13) = "Y" Then
                        If Not IsDBNull(SalesAccount) Then
                            ListViews(cnt) = SalesAccount
                            cnt = cnt + 1
                        Else
                            ListViews(cnt) = ""
                            cnt = cnt + 1
                        End If
                        If Not IsDBNull(totalamt) Then
                            ListViews(cnt) = FormatAmount2(totalamt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + totalamt, 2)

                            cnt = cnt + 1
                        Else
                            ListViews(cnt) = ""
                            cnt = cnt + 1
                        End If
                        If Not IsDBNull(TaxAccount) Then
                            ListViews(cnt) = TaxAccount
                            cnt = cnt + 1
                        Else
                            ListViews(cnt) = ""
                            cnt = cnt + 1
                        End If
                        If Not IsDBNull(taxamt) Then
                            ListViews(cnt) = FormatAmount2(taxamt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                            Throw_Total_Footer(cnt) = FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + taxamt, 2)
                            cnt = cnt + 1
                        Else
                            ListViews(cnt) = ""
                            cnt = cnt + 1
                        End If
                    End If
                ElseIf ReportFilters.Item(13) = "Y" Then
                    cnt = cnt + 4
                End If

                ' User name and entry date appear only on full rows. Continuation rows skip both
                ' cells.
                If TotalMoreThanTwoLedger = True Then
                    If ReportFilters.Item(24) = "Y" Then
                        If Not IsDBNull(DataSet.Fields("uname").Value) Then
                            ListViews(cnt) = DataSet.Fields("uname").Value
                        End If
                        cnt = cnt + 1
                        If Not IsDBNull(DataSet.Fields("EntryDate1").Value) Then
                            ListViews(cnt) = DataSet.Fields("EntryDate1").Value
                        End If
                        cnt = cnt + 1
                    End If
                ElseIf ReportFilters.Item(24) = "Y" Then
                    cnt = cnt + 2
                End If
                ' Optional-field codes are turned into names with MasterOptFldCode2Name, and a
                ' DBNull code leaves its cell blank. The fields follow in flag order, 1 to 20,
                ' matching the columns. Union rows always supply empty strings here.
                If BlnOpOne Then
                    If Not IsDBNull(DataSet.Fields("opf1").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf1").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpTwo Then
                    If Not IsDBNull(DataSet.Fields("opf2").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf2").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpThr Then
                    If Not IsDBNull(DataSet.Fields("opf3").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf3").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpFor Then
                    If Not IsDBNull(DataSet.Fields("opf4").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf4").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpFiv Then
                    If Not IsDBNull(DataSet.Fields("opf5").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf5").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpSix Then
                    If Not IsDBNull(DataSet.Fields("opf6").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf6").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpSev Then
                    If Not IsDBNull(DataSet.Fields("opf7").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf7").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpEig Then
                    If Not IsDBNull(DataSet.Fields("opf8").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf8").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpNine Then
                    If Not IsDBNull(DataSet.Fields("opf9").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf9").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpTen Then
                    If Not IsDBNull(DataSet.Fields("opf10").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf10").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpEleven Then
                    If Not IsDBNull(DataSet.Fields("opf11").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf11").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpTwelve Then
                    If Not IsDBNull(DataSet.Fields("opf12").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf12").Value)
                    End If
                    cnt = cnt + 1
                End If
                If BlnOpThirteen Then
                    If Not IsDBNull(DataSet.Fields("opf13").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf13").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpFourteen Then
                    If Not IsDBNull(DataSet.Fields("opf14").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf14").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpFifteen Then
                    If Not IsDBNull(DataSet.Fields("opf15").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf15").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpSixteen Then
                    If Not IsDBNull(DataSet.Fields("opf16").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf16").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpSeventeen Then
                    If Not IsDBNull(DataSet.Fields("opf17").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf17").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpEighteen Then
                    If Not IsDBNull(DataSet.Fields("opf18").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf18").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpNineteen Then
                    If Not IsDBNull(DataSet.Fields("opf19").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf19").Value)
                    End If
                    cnt = cnt + 1
                End If

                If BlnOpTwenty Then
                    If Not IsDBNull(DataSet.Fields("opf20").Value) Then
                        ListViews(cnt) = MasterData.MasterOptFldCode2Name(DataSet.Fields("opf20").Value)
                    End If
                    cnt = cnt + 1
                End If
                ' The voucher and series codes are kept for the next row's new-voucher test and
                ' for this voucher's green summary row.
                Vchcode = DataSet.Fields("Vchcode").Value
                SeriesCode = DataSet.Fields("seriescode").Value
                Dim lvi1 As ListViewItem
                lvi1 = New ListViewItem(ListViews)
                ' Union rows (CCVch 1) are drawn in chocolate. The maroon test comes after it, so
                ' a row that meets both tests ends up maroon.
                If DataSet.Fields("CCVch").Value = 1 Then lvi1.ForeColor = Drawing.Color.Chocolate
                ' The Tag holds the voucher code, type and series code, each followed by a
                ' semicolon, for example "1024;9;37;". Green summary rows get no Tag.
                lvi1.Tag = DataSet.Fields("Vchcode").Value & ";" & DataSet.Fields("vchtype").Value & ";" & DataSet.Fields("seriescode").Value & ";"
                ' Maroon marks rows with vchaproval 0 and vchaproval1 not 0. These are exactly the
                ' vouchers the approval filter would drop, so they reach the list only when that
                ' filter is off.
                If ReportFilters.Item(25) = "Y" And DataSet.Fields("vchaproval").Value = 0 And DataSet.Fields("vchaproval1").Value <> 0 Then lvi1.ForeColor = Drawing.Color.Maroon
                MastList.Items.Add(lvi1)
                DataSet.MoveNext()
            Loop
        End If

        ' Inside the loop, a green row is added only when a new voucher starts, so the last
        ' voucher's green row is added here. It uses the codes left by the final data row.
        If ReportFilters.Item(14) = "Y" Then

            Dim rst As New ADODB.Recordset
            ' This lookup is the same as the one inside the loop: the final voucher code picks the
            ' vchotherinfo record, and the final series code supplies the field count.
            rst = QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & SeriesCode & ") as noofop from vchotherinfo as m where m.vchcode=" & Vchcode & "", 1)
            reccnt = 0
            valReccnt = 0
            OPToD = ""
            If rst.RecordCount > 0 Then


                Do While Not rst.EOF
                    ListViews(0) = ""
                    ListViews(1) = ""
                    ListViews(2) = ""
                    ListViews(3) = ""
                    ListViews(4) = ""
                    ListViews(5) = ""
                    ListViews(6) = ""
                    ListViews(7) = ""
                    ListViews(8) = ""
                    ListViews(9) = ""
                    ListViews(10) = ""
                    ListViews(11) = ""
                    ListViews(12) = ""
                    ListViews(13) = ""
                    ListViews(14) = ""
                    ListViews(15) = ""
                    ListViews(16) = ""
                    ListViews(17) = ""
                    ListViews(18) = ""
                    ListViews(19) = ""
                    ListViews(20) = ""
                    ListViews(21) = ""
                    ListViews(22) = ""
                    ListViews(23) = ""
                    ListViews(24) = ""
                    ListViews(25) = ""
                    ListViews(26) = ""
                    ListViews(27) = ""
                    ListViews(28) = ""
                    ListViews(29) = ""
                    ListViews(30) = ""
                    For k As Integer = 31 To 48 : ListViews(k) = "" : Next
                    valReccnt = rst.Fields("noofop").Value
                    For reccnt = 1 To valReccnt
                        If reccnt = 1 Then
                            OPToD = MasterData.MasterOptFldCode2Name(rst.Fields("op" & reccnt & "").Value)
                        Else
                            OPToD = OPToD & " , " & MasterData.MasterOptFldCode2Name(rst.Fields("op" & reccnt & "").Value)
                        End If
                    Next
                    rst.MoveNext()
                Loop
                ListViews(2) = OPToD
                Dim lvi As ListViewItem
                lvi = New ListViewItem(ListViews)
                lvi.ForeColor = Drawing.Color.Green
                MastList.Items.Add(lvi)
            End If
        End If
        ' Both flags are set to True on completion, just as on the early exit. This method never
        ' sets reportAbort back to False, so it must be cleared before the next load, or the
        ' per-row check leaves at the first row.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
