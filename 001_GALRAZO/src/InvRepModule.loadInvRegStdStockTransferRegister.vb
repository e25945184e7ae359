' Builds a stock transfer register for vouchers of vchtype 5 inside a ListView the caller owns,
' steered by the flag strings in ReportFilters. Column headers are added first, and each row then
' fills its cells through the running index CountColumn in that same order, so the two must always
' be changed together. An outer query lists every voucher in the date range with one gmc and one
' cmc code taken from its lines. For each voucher a second query returns one row per item, with
' summed quantities, amounts and optional-field codes, and each item row may be followed by
' serial, batch, parameter or MRP sub-rows. Quantity and amount totals build up in
' Throw_Total_Footer by column index and go to ShowReportTotals at the end, while
' AppGlobals.reportAbort, AppGlobals.tmpentercnt and the counter ProgressCounter are shared with
' the rest of the program.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class InvRepModule
    ''' <summary>
    ''' Every argument is ByRef, so the caller's ReportReload flag and its Throw_Total_Footer array
    ''' are changed in place, and the labels, progress bar and list are filled directly.
    ''' ReportFilters is read by position. Entry 0 is a series name or '--All Series--'. Entries 1
    ''' and 2 are the from and to dates. Entry 3 is the column expression used for the item name.
    ''' Entries 4 to 11 are 'Y'/'N' switches: the MC column, price and amount, serial rows,
    ''' parameter rows, batch rows, MRP rows, optional-field columns, and whether vouchers whose v40
    ''' is 0 are listed.
    ''' </summary>
    Public Sub loadInvRegStdStockTransferRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company date type is compared with this constant. On a match, dates pass through
        ' FormatCompanyDate; otherwise they are printed as dd-MM-yyyy. The same test is made for
        ' the header range and again for the date cell of each voucher's first row.
        Const SystemDateFormat As String = CompanyDateTypeAD
        ' Filled only when a single series is chosen and optional fields are on; with '--All
        ' Series--' it stays unused, because there is no one series whose settings apply.
        Dim SeriesConfig As ConfigurationInfo.udtVoucherSeriesConfig
        ' Both conditions must hold to skip the rebuild: RefreshReport must be ticked and
        ' ReportReload must already be True. In that case the list keeps its current rows, and
        ' only the abort flag and progress bar are reset. Control still falls through to L14 after
        ' the outer End If, so these four steps run a second time there with the same effect.
        If (RefreshReport.Checked And ReportReload) = True Then
            AppGlobals.tmpentercnt = True
            ' Setting the abort flag here also stops a build loop that is still running, since
            ' that loop checks the flag once per voucher.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint and any pending clicks be handled
            ' before the method returns.
            Application.DoEvents()
        Else
        ' This sets the caller's own flag, so a later call made while RefreshReport is still
        ' ticked takes the skip branch above. To force a fresh build, the caller has to set
        ' ReportReload back to False first.
        ReportReload = True
        ' Items and columns are both cleared before anything is added, so a rerun does not stack
        ' rows or headers on top of the last report. Refresh repaints the emptied list before the
        ' slow queries start.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        LableHading.Text = "Stock Transfer Register"
        ' LastCode and CountColumn are Doubles. CountColumn is used as an array index throughout,
        ' which Option Strict Off allows by converting it to an integer each time.
        Dim LastCode As Double
        Dim CountColumn As Double
        ' This is a starting value that the first item row's vchcode is expected to differ from,
        ' so that row shows its date and number. LastCode is kept across every voucher rather than
        ' reset for each one, and each item row compares it with its own vchcode to decide whether
        ' the voucher cells repeat.
        LastCode = 99999999999.99
        ' Each flag turns on one optional-field slot. All of them start False and stay False
        ' unless ReportFilters(10) is 'Y'. Because the optional columns, the query fields and the
        ' row cells all read these flags, the three stay absent together.
        Dim optGST As Boolean, optCST As Boolean, optSTax As Boolean, optFreight As Boolean, optAddLess As Boolean, optSubTotal As Boolean, optRoundOff As Boolean, optGrandTotal As Boolean
        Dim optFld9 As Boolean, optFld10 As Boolean, optFld11 As Boolean, optFld12 As Boolean, optFld13 As Boolean, optFld14 As Boolean, optFld15 As Boolean, optFld16 As Boolean, optFld17 As Boolean, optFld18 As Boolean, optFld19 As Boolean, optFld20 As Boolean
        ' A caption is set only for a slot that is switched on. A slot that is off never has its
        ' caption read, because its column is never added.
        Dim optGSTCap As String, optCSTCap As String, optSTaxCap As String, optFreightCap As String, optAddLessCap As String, optSubTotalCap As String, optRoundOffCap As String, optGrandTotalCap As String
        Dim optFld9Cap As String, optFld10Cap As String, optFld11Cap As String, optFld12Cap As String, optFld13Cap As String, optFld14Cap As String, optFld15Cap As String, optFld16Cap As String, optFld17Cap As String, optFld18Cap As String, optFld19Cap As String, optFld20Cap As String

        ' BCCondition is added word for word to the voucher query. It starts empty, which puts no
        ' restriction on series.
        Dim BCCondition As String: BCCondition = ""
        ' With the branch name 'ALL', or with a group mode other than 'ONE' or 'GROUP', no
        ' condition is added. Otherwise seriescode is limited to the list that
        ' GetBranchSeriesCodes returns.
        If Not AppGlobals.ReportBranchName = "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                ' Single-branch mode passes False as the second argument; group mode below passes
                ' True. The returned text goes inside the IN list as it is, so it must already be
                ' a comma-separated list of codes.
                BCCondition += " and seriescode in (" & GetBranchSeriesCodes(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                BCCondition += " and seriescode in (" & GetBranchSeriesCodes(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        ' The order of the columns here fixes the cell order used when rows are filled: Date, Vch
        ' No, the optional MC column, Item Name, Quantity, Unit, and then the optional Price and
        ' Amount pair. For example, with filters 4 and 5 both 'Y', Item Name is cell 3, Quantity
        ' cell 4, Unit cell 5, Price cell 6 and Amount cell 7. These indexes are also where
        ' Throw_Total_Footer keeps the running totals.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        ' With ReportFilters(4) set to 'Y', one cell is added after Vch No. The row code fills it
        ' with the CMC name first and the GMC name second, matching the two parts of this header.
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Source MC / Target MC", 150, HorizontalAlignment.Left)
        End If
        ' Item Name sits at cell 2 or 3, depending on whether the MC column exists. The serial,
        ' batch and MRP sub-rows put their text in cell 2, so they show under MC when it is
        ' present and under Item Name when it is not.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Price and Amount always come as a pair. The row code moves two cells forward whenever
        ' this flag is 'Y', even when its amount is NULL.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Optional-field columns come after every fixed column, so their cell indexes start at 5,
        ' 6, 7 or 8, depending on filters 4 and 5.
        If ReportFilters(10) = "Y" Then
            ' With every series selected there is no single series whose settings could be read.
            ' All twenty slots are therefore shown, under the fixed captions Op1 to Op20.
            If ReportFilters(0) = "--All Series--" Then
                optGST = True
                optCST = True
                optSTax = True
                optFreight = True
                optAddLess = True
                optSubTotal = True
                optRoundOff = True
                optGrandTotal = True
                optFld9 = True
                optFld10 = True
                optFld11 = True
                optFld12 = True
                optFld13 = True
                optFld14 = True
                optFld15 = True
                optFld16 = True
                optFld17 = True
                optFld18 = True
                optFld19 = True
                optFld20 = True
                ' These fixed captions apply only in the all-series case. With a single series,
                ' the captions come from that series' settings further down.
                optGSTCap = "Op1"
                optCSTCap = "Op2"
                optSTaxCap = "Op3"
                optFreightCap = "Op4"
                optAddLessCap = "Op5"
                optSubTotalCap = "Op6"
                optRoundOffCap = "Op7"
                optGrandTotalCap = "Op8"
                optFld9Cap = "Op9"
                optFld10Cap = "Op10"
                optFld11Cap = "Op11"
                optFld12Cap = "Op12"
                optFld13Cap = "Op13"
                optFld14Cap = "Op14"
                optFld15Cap = "Op15"
                optFld16Cap = "Op16"
                optFld17Cap = "Op17"
                optFld18Cap = "Op18"
                optFld19Cap = "Op19"
                optFld20Cap = "Op20"
            Else
                ' For a single series, its code is looked up from the name with vchtype 5, and the
                ' 'OptionalWindow' settings of that series are loaded. OptFld then gives how many
                ' slots are in use.
                SeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), 5), "OptionalWindow", 0)
                ' OptFld works as a count. A value N from 1 to 20 turns on the first N slots and
                ' no others; for example, 3 turns on optGST, optCST and optSTax. Any other value,
                ' such as 0, matches no branch and leaves every slot off, so no optional column,
                ' query field or cell is created.
                If SeriesConfig.OptFld = 1 Then
                    optGST = True
                ElseIf SeriesConfig.OptFld = 2 Then
                    optGST = True
                    optCST = True
                ElseIf SeriesConfig.OptFld = 3 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                ElseIf SeriesConfig.OptFld = 4 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                ElseIf SeriesConfig.OptFld = 5 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                ElseIf SeriesConfig.OptFld = 6 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                ElseIf SeriesConfig.OptFld = 7 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                ElseIf SeriesConfig.OptFld = 8 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                ElseIf SeriesConfig.OptFld = 9 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                ElseIf SeriesConfig.OptFld = 10 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                ElseIf SeriesConfig.OptFld = 11 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                ElseIf SeriesConfig.OptFld = 12 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                ElseIf SeriesConfig.OptFld = 13 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                ElseIf SeriesConfig.OptFld = 14 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                ElseIf SeriesConfig.OptFld = 15 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                ElseIf SeriesConfig.OptFld = 16 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                    optFld16 = True
                ElseIf SeriesConfig.OptFld = 17 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                    optFld16 = True
                    optFld17 = True
                ElseIf SeriesConfig.OptFld = 18 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                    optFld16 = True
                    optFld17 = True
                    optFld18 = True
                ElseIf SeriesConfig.OptFld = 19 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                    optFld16 = True
                    optFld17 = True
                    optFld18 = True
                    optFld19 = True
                ElseIf SeriesConfig.OptFld = 20 Then
                    optGST = True
                    optCST = True
                    optSTax = True
                    optFreight = True
                    optAddLess = True
                    optSubTotal = True
                    optRoundOff = True
                    optGrandTotal = True
                    optFld9 = True
                    optFld10 = True
                    optFld11 = True
                    optFld12 = True
                    optFld13 = True
                    optFld14 = True
                    optFld15 = True
                    optFld16 = True
                    optFld17 = True
                    optFld18 = True
                    optFld19 = True
                    optFld20 = True
                End If
                ' Captions are copied only for slots that are on, reading udtMasterOptionalFld by
                ' zero-based position, so slot N takes entry N - 1. For example, with OptFld set
                ' to 2, entries 0 and 1 give the captions of the first two optional columns.
                If optGST Then
                    optGSTCap = SeriesConfig.udtMasterOptionalFld(0).Caption
                End If
                If optCST Then
                    optCSTCap = SeriesConfig.udtMasterOptionalFld(1).Caption
                End If
                If optSTax Then
                    optSTaxCap = SeriesConfig.udtMasterOptionalFld(2).Caption
                End If
                If optFreight Then
                    optFreightCap = SeriesConfig.udtMasterOptionalFld(3).Caption
                End If
                If optAddLess Then
                    optAddLessCap = SeriesConfig.udtMasterOptionalFld(4).Caption
                End If
                If optSubTotal Then
                    optSubTotalCap = SeriesConfig.udtMasterOptionalFld(5).Caption
                End If
                If optRoundOff Then
                    optRoundOffCap = SeriesConfig.udtMasterOptionalFld(6).Caption
                End If
                If optGrandTotal Then
                    optGrandTotalCap = SeriesConfig.udtMasterOptionalFld(7).Caption
                End If
                If optFld9 Then
                    optFld9Cap = SeriesConfig.udtMasterOptionalFld(8).Caption
                End If
                If optFld10 Then
                    optFld10Cap = SeriesConfig.udtMasterOptionalFld(9).Caption
                End If
                If optFld11 Then
                    optFld11Cap = SeriesConfig.udtMasterOptionalFld(10).Caption
                End If
                If optFld12 Then
                    optFld12Cap = SeriesConfig.udtMasterOptionalFld(11).Caption
                End If
                If optFld13 Then
                    optFld13Cap = SeriesConfig.udtMasterOptionalFld(12).Caption
                End If
                If optFld14 Then
                    optFld14Cap = SeriesConfig.udtMasterOptionalFld(13).Caption
                End If
                If optFld15 Then
                    optFld15Cap = SeriesConfig.udtMasterOptionalFld(14).Caption
                End If
                If optFld16 Then
                    optFld16Cap = SeriesConfig.udtMasterOptionalFld(15).Caption
                End If
                If optFld17 Then
                    optFld17Cap = SeriesConfig.udtMasterOptionalFld(16).Caption
                End If
                If optFld18 Then
                    optFld18Cap = SeriesConfig.udtMasterOptionalFld(17).Caption
                End If
                If optFld19 Then
                    optFld19Cap = SeriesConfig.udtMasterOptionalFld(18).Caption
                End If
                If optFld20 Then
                    optFld20Cap = SeriesConfig.udtMasterOptionalFld(19).Caption
                End If
            End If
            ' One 100-pixel column is added for each enabled slot, in slot order 1 to 20. The
            ' fields selected in each item query and the cells filled for each row follow the same
            ' order from the same flags, which keeps every value under its own caption.
            If optGST Then : MastList.Columns.Add(optGSTCap, 100, HorizontalAlignment.Left) : End If
            If optCST Then : MastList.Columns.Add(optCSTCap, 100, HorizontalAlignment.Left) : End If
            If optSTax Then : MastList.Columns.Add(optSTaxCap, 100, HorizontalAlignment.Left) : End If
            If optFreight Then : MastList.Columns.Add(optFreightCap, 100, HorizontalAlignment.Left) : End If
            If optAddLess Then : MastList.Columns.Add(optAddLessCap, 100, HorizontalAlignment.Left) : End If
            If optSubTotal Then : MastList.Columns.Add(optSubTotalCap, 100, HorizontalAlignment.Left) : End If
            If optRoundOff Then : MastList.Columns.Add(optRoundOffCap, 100, HorizontalAlignment.Left) : End If
            If optGrandTotal Then : MastList.Columns.Add(optGrandTotalCap, 100, HorizontalAlignment.Left) : End If
            If optFld9 Then : MastList.Columns.Add(optFld9Cap, 100, HorizontalAlignment.Left) : End If
            If optFld10 Then : MastList.Columns.Add(optFld10Cap, 100, HorizontalAlignment.Left) : End If
            If optFld11 Then : MastList.Columns.Add(optFld11Cap, 100, HorizontalAlignment.Left) : End If
            If optFld12 Then : MastList.Columns.Add(optFld12Cap, 100, HorizontalAlignment.Left) : End If
            If optFld13 Then : MastList.Columns.Add(optFld13Cap, 100, HorizontalAlignment.Left) : End If
            If optFld14 Then : MastList.Columns.Add(optFld14Cap, 100, HorizontalAlignment.Left) : End If
            If optFld15 Then : MastList.Columns.Add(optFld15Cap, 100, HorizontalAlignment.Left) : End If
            If optFld16 Then : MastList.Columns.Add(optFld16Cap, 100, HorizontalAlignment.Left) : End If
            If optFld17 Then : MastList.Columns.Add(optFld17Cap, 100, HorizontalAlignment.Left) : End If
            If optFld18 Then : MastList.Columns.Add(optFld18Cap, 100, HorizontalAlignment.Left) : End If
            If optFld19 Then : MastList.Columns.Add(optFld19Cap, 100, HorizontalAlignment.Left) : End If
            If optFld20 Then : MastList.Columns.Add(optFld20Cap, 100, HorizontalAlignment.Left) : End If
        End If

        ' When parameter rows are on and there are no Price or Amount columns, blank columns are
        ' added so the parameter sub-rows, which write from t(2) onward, have cells to appear in.
        ' For example, filters 4 'N', 5 'N' and 7 'Y' give five base columns plus three, so cells
        ' 0 to 7 are shown; with no optional columns, that is enough for a four-parameter row with
        ' Unit at t(7). With filter 4 'Y', one blank column raises six columns to seven.
        If ReportFilters(4) = "N" And ReportFilters(5) = "N" And ReportFilters(7) = "Y" Then
            MastList.Columns.Add("", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(4) = "Y" And ReportFilters(5) = "N" And ReportFilters(7) = "Y" Then
            MastList.Columns.Add("", 100, HorizontalAlignment.Right)
        End If


        ' Details view is what displays the column headers and the sub-item cells. GridLines and
        ' FullRowSelect only change how rows look and how a click selects them.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' This runs after every column, including the optional and blank ones, has been added, so
        ' it works on the complete set of columns under this report's key.
        LoadListColumnWidths("InvRegStdStockTransferRegister", MastList)
        ' This is one shared cell buffer reused for every row: each ListViewItem is built from it,
        ' and each row overwrites only the cells it needs. Its 51 cells hold the widest item row,
        ' which reaches at most t(27): two fixed cells, MC, item, quantity, unit, price, amount
        ' and twenty optional cells. ListViewItem takes the strings when it is constructed, so
        ' later changes to t do not alter rows already added.
        Dim t(50) As String
        ' This is called before Lbl_Header4 and Lbl_Header5 are assigned, so whatever it does to
        ' them cannot overwrite the series name and date range set next.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' ReportFilters(1) and (2) must be strings that CDate can read. The same strings are
        ' converted again for every query's date bounds, so a value that cannot be converted fails
        ' here first.
        If AppGlobals.Comp_CompanyDateType = SystemDateFormat Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Dim r As ListViewItem

        Dim gmc As Long
        Dim cmc As Long

        ' This returns one row per voucher of vchtype 5 with trantype 1 or 1001 in the range,
        ' because grouping by vchcode and seriescode collapses its lines. The two correlated
        ' subqueries take one mastercode2 from the voucher's lines with srno below 1000 (gmc) and
        ' one from lines with srno 1000 or above (cmc). TOP 1 has no ORDER BY, so if one side has
        ' several codes, the database decides which one is returned.
        Dim strSQLQuery As String: strSQLQuery = "select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1000 and  v.trantype in (1,1001)) as gmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1000 and  v.trantype in (1,1001)) as cmc from tran2 where vchtype=" & 5 & " and trantype in (1,1001)"
        ' Both date bounds are inclusive. DateToSqlString turns each date into the literal used in
        ' the SQL text.
        strSQLQuery = strSQLQuery & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
        strSQLQuery = strSQLQuery & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
        ' The branch condition begins with ' and ', so it joins the WHERE clause directly, and an
        ' empty string leaves the query unchanged.
        strSQLQuery = strSQLQuery & "  " & BCCondition
        strSQLQuery = strSQLQuery & "  group by vchcode,seriescode"
        ' The new Recordset is replaced straight away by the one that the query executor returns.
        Dim qs As ADODB.Recordset = New ADODB.Recordset
        qs = QueryExecutor.RunSqlQueryReturn(strSQLQuery, 1)
        ' ProgressCounter is shared state, not a local variable. It is reset to 1 here so the bar
        ' starts from the first voucher of this run.
        ProgressCounter = 1
        Do While Not qs.EOF
            ' The loop stops at the first voucher whenever AppGlobals.reportAbort is already True.
            ' Every exit path, including a normal finish, sets it back to True at L14. The caller
            ' must therefore clear it before each run, or the report comes out empty.
            If AppGlobals.reportAbort Then GoTo L14
            ' The value is counter divided by RecordCount, times 100, set before the counter is
            ' increased, so the first voucher already shows one step. For example, 4 vouchers give
            ' 25, 50, 75 and 100; with 3 vouchers, 33.3 and 66.7 are converted to whole numbers
            ' under Option Strict Off. This depends on RecordCount giving the real row count, and
            ' the last voucher lands exactly on 100.
            PrgressBar.Value = (ProgressCounter / qs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ' A voucher with no line on a side gives NULL for that code, and 0 marks that side as
            ' absent when choosing the query form below. cmc = 0 is tested first, so the first
            ' form is taken when both are 0. The SQL text itself uses the raw field values, not
            ' these Long variables.
            If VB.IsDBNull(qs.Fields("gmc").Value) Then
                gmc = 0
            Else
                gmc = qs.Fields("gmc").Value
            End If
            If VB.IsDBNull(qs.Fields("cmc").Value) Then
                cmc = 0
            Else
                cmc = qs.Fields("cmc").Value
            End If
            Dim strSQL As String
            ' There are three query forms. With cmc 0, only the gmc side is summed. With gmc 0,
            ' only the cmc side is summed. Otherwise both sides are summed. Every form returns the
            ' same column names (GMC, CMC, gqty, cqty, gamt, camt) for the row code to read: the
            ' missing side's store is the literal 0, and so are its sums, except that with cmc 0
            ' cqty and camt, which the row shows, repeat the gmc side's sums.
            If cmc = 0 Then
                ' These are the item rows for a voucher with no cmc code. Each row is one item
                ' (mastercode1) of this voucher. Its display name is read through the column
                ' expression in ReportFilters(3), placed in the SQL as the selected column, and
                ' its unit name is found through the item's v1 code.
                strSQL = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1, "
                strSQL = strSQL & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as itemName ,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' GMC becomes the name of the master whose code is the voucher's gmc value. CMC is
                ' the literal 0, which is what the MC cell shows for the missing side.
                strSQL = strSQL & " (select name from master1 where code in (" & qs.Fields("gmc").Value & ")) as GMC,0 as CMC,"
                ' gqty is the total v145 of this item's lines in this voucher that are booked to
                ' the gmc code, have positive v145 and srno below 1001, and fall in the date
                ' range. For example, two lines of 4 and 6 give 10.
                strSQL = strSQL & " (select sum(v145) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as gqty, "
                strSQL = strSQL & " (select sum(v145) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as cqty, "
                ' gamt sums v151 over exactly the lines gqty uses, so the two are NULL together.
                ' The same pairing of lines holds for cqty and camt in every form.
                strSQL = strSQL & " (select sum(v151) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as gamt, "
                strSQL = strSQL & " (select sum(v151) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as camt "
                ' This is v40 of the voucher's tran1 row with the same series. It is read at the
                ' row only when ReportFilters(11) is 'Y', to choose the row's colour.
                strSQL = strSQL & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
                ' Optional values come from the vchotherinfo columns op1 to op20 under the aliases
                ' opf1 to opf20. Only enabled slots are selected, so a field such as opf3 exists
                ' in the recordset only when its flag is on, and the row code reads it only under
                ' that same flag.
                If optGST Then
                    strSQL = strSQL & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
                End If
                If optCST Then
                    strSQL = strSQL & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
                End If
                If optSTax Then
                    strSQL = strSQL & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
                End If
                If optFreight Then
                    strSQL = strSQL & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
                End If
                If optAddLess Then
                    strSQL = strSQL & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
                End If
                If optSubTotal Then
                    strSQL = strSQL & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
                End If
                If optRoundOff Then
                    strSQL = strSQL & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
                End If
                If optGrandTotal Then
                    strSQL = strSQL & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
                End If
                If optFld9 Then
                    strSQL = strSQL & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
                End If
                If optFld10 Then
                    strSQL = strSQL & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
                End If
                If optFld11 Then
                    strSQL = strSQL & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
                End If
                If optFld12 Then
                    strSQL = strSQL & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
                End If
                If optFld13 Then
                    strSQL = strSQL & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
                End If
                If optFld14 Then
                    strSQL = strSQL & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
                End If
                If optFld15 Then
                    strSQL = strSQL & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
                End If
                If optFld16 Then
                    strSQL = strSQL & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
                End If
                If optFld17 Then
                    strSQL = strSQL & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
                End If
                If optFld18 Then
                    strSQL = strSQL & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
                End If
                If optFld19 Then
                    strSQL = strSQL & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
                End If
                If optFld20 Then
                    strSQL = strSQL & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
                End If
                strSQL = strSQL & " from tran2 "
                ' This keeps only this voucher's lines with trantype 1 or 1001. It drops the
                ' voucher entirely if its vchcode also appears on a tran1 row with adjrectype 25
                ' or 8 and vchtype 2 or 9.
                strSQL = strSQL & " where trantype in (1,1001) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & qs.Fields("vchcode").Value & " and vchtype=" & 5 & ""
                ' Unless ReportFilters(11) is 'Y', only vouchers that have some tran1 row with a
                ' non-zero v40 are listed. With 'Y' every voucher is listed, and those whose v40
                ' is 0 are coloured maroon further down.
                If ReportFilters(11) <> "Y" Then
                    strSQL = strSQL & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
                End If

                ' With all series chosen nothing is added, since the empty string leaves the text
                ' as it is. Otherwise rows are limited to the code of the named series, found with
                ' vchtype 5.
                If ReportFilters(0) = "--All Series--" Then
                    strSQL = strSQL & ""
                Else
                    strSQL = strSQL & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 5) & "  "
                End If
                strSQLQuery = strSQLQuery & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                strSQLQuery = strSQLQuery & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                strSQLQuery = strSQLQuery & "  " & BCCondition
                ' Grouping by mastercode1 as well gives one row per item of the voucher, so each
                ' item's lines are summed once by the subqueries rather than listed line by line.
                ' The order keys do not rank items, so items of one voucher that share a date and
                ' number come back in whatever order the database returns.
                strSQL = strSQL & "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1 order by dated,vchno,vchcode"
            ElseIf gmc = 0 Then
                strSQL = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1, "
                strSQL = strSQL & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as itemName ,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' This mirrors the first form: CMC is the name for the cmc code, and GMC together
                ' with its quantity and amount are the literal 0.
                strSQL = strSQL & " 0 as GMC,(select name from master1 where code in (" & qs.Fields("cmc").Value & ")) as CMC,"
                strSQL = strSQL & " 0 as gqty, "
                ' cqty flips the sign of the negative lines booked to cmc with srno 1001 or above.
                ' For example, lines of -4 and -6 sum to -10 and are shown as 10.
                strSQL = strSQL & " (select sum(v145)*-1 from tran2 as t  where t.mastercode2=" & qs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as cqty, "
                strSQL = strSQL & " 0 as gamt, "
                ' camt sums v151 over the same cmc-side lines as cqty but does not flip its sign.
                ' The Amount cell and the Amount total therefore take v151 exactly as stored.
                strSQL = strSQL & " (select sum(v151) from tran2 as t  where t.mastercode2=" & qs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as camt "
                strSQL = strSQL & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
                If optGST Then
                    strSQL = strSQL & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
                End If
                If optCST Then
                    strSQL = strSQL & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
                End If
                If optSTax Then
                    strSQL = strSQL & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
                End If
                If optFreight Then
                    strSQL = strSQL & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
                End If
                If optAddLess Then
                    strSQL = strSQL & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
                End If
                If optSubTotal Then
                    strSQL = strSQL & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
                End If
                If optRoundOff Then
                    strSQL = strSQL & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
                End If
                If optGrandTotal Then
                    strSQL = strSQL & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
                End If
                If optFld9 Then
                    strSQL = strSQL & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
                End If
                If optFld10 Then
                    strSQL = strSQL & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
                End If
                If optFld11 Then
                    strSQL = strSQL & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
                End If
                If optFld12 Then
                    strSQL = strSQL & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
                End If
                If optFld13 Then
                    strSQL = strSQL & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
                End If
                If optFld14 Then
                    strSQL = strSQL & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
                End If
                If optFld15 Then
                    strSQL = strSQL & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
                End If
                If optFld16 Then
                    strSQL = strSQL & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
                End If
                If optFld17 Then
                    strSQL = strSQL & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
                End If
                If optFld18 Then
                    strSQL = strSQL & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
                End If
                If optFld19 Then
                    strSQL = strSQL & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
                End If
                If optFld20 Then
                    strSQL = strSQL & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
                End If
                strSQL = strSQL & " from tran2 "
                ' This has the same voucher, trantype and exclusion rules as the first form; only
                ' the selected sums differ between the three forms.
                strSQL = strSQL & " where trantype in (1,1001) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & qs.Fields("vchcode").Value & " and vchtype=" & 5 & ""
                If ReportFilters(11) <> "Y" Then
                    strSQL = strSQL & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
                End If

                If ReportFilters(0) = "--All Series--" Then
                    strSQL = strSQL & ""
                Else
                    strSQL = strSQL & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 5) & "  "
                End If
                strSQLQuery = strSQLQuery & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                strSQLQuery = strSQLQuery & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                strSQLQuery = strSQLQuery & "  " & BCCondition
                strSQL = strSQL & "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1 order by dated,vchno,vchcode "
            Else
                ' Both sides are summed here: the gmc side over positive lines below srno 1001,
                ' and the cmc side over negative lines from 1001 up. The row code reads the cqty
                ' and camt sums.
                strSQL = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1, "
                strSQL = strSQL & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as itemName ,(select name from master1 where code in (Select v1 from master1 where code=tran2.mastercode1)) as unit,"
                ' Both names are looked up by their own codes. The MC cell later joins them as CMC
                ' then GMC.
                strSQL = strSQL & " (select name from master1 where code in (" & qs.Fields("gmc").Value & ")) as GMC,(select name from master1 where code in (" & qs.Fields("cmc").Value & ")) as CMC,"
                strSQL = strSQL & " (select sum(v145) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as gqty, "
                strSQL = strSQL & " (select sum(v145)*-1 from tran2 as t  where t.mastercode2=" & qs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as cqty, "
                strSQL = strSQL & " (select sum(v151) from tran2 as t  where t.mastercode2=" & qs.Fields("gmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145>0 and t.srno<1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as gamt, "
                strSQL = strSQL & " (select sum(v151) from tran2 as t  where t.mastercode2=" & qs.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and  t.v145<0 and t.srno>=1001 and t.trantype in (1,1001) and t.vchtype=" & 5 & " and t.dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & DateToSqlString(CDate(ReportFilters(2)), 0, False) & " ) as camt "
                strSQL = strSQL & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
                If optGST Then
                    strSQL = strSQL & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
                End If
                If optCST Then
                    strSQL = strSQL & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
                End If
                If optSTax Then
                    strSQL = strSQL & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
                End If
                If optFreight Then
                    strSQL = strSQL & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
                End If
                If optAddLess Then
                    strSQL = strSQL & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
                End If
                If optSubTotal Then
                    strSQL = strSQL & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
                End If
                If optRoundOff Then
                    strSQL = strSQL & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
                End If
                If optGrandTotal Then
                    strSQL = strSQL & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
                End If
                If optFld9 Then
                    strSQL = strSQL & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
                End If
                If optFld10 Then
                    strSQL = strSQL & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
                End If
                If optFld11 Then
                    strSQL = strSQL & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
                End If
                If optFld12 Then
                    strSQL = strSQL & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
                End If
                If optFld13 Then
                    strSQL = strSQL & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
                End If
                If optFld14 Then
                    strSQL = strSQL & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
                End If
                If optFld15 Then
                    strSQL = strSQL & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
                End If
                If optFld16 Then
                    strSQL = strSQL & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
                End If
                If optFld17 Then
                    strSQL = strSQL & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
                End If
                If optFld18 Then
                    strSQL = strSQL & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
                End If
                If optFld19 Then
                    strSQL = strSQL & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
                End If
                If optFld20 Then
                    strSQL = strSQL & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
                End If
                strSQL = strSQL & " from tran2 "
                strSQL = strSQL & " where trantype in (1,1001) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchcode = " & qs.Fields("vchcode").Value & " and vchtype=" & 5 & ""
                If ReportFilters(11) <> "Y" Then
                    strSQL = strSQL & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
                End If

                If ReportFilters(0) = "--All Series--" Then
                    strSQL = strSQL & ""
                Else
                    strSQL = strSQL & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 5) & "  "
                End If
                strSQLQuery = strSQLQuery & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                strSQLQuery = strSQLQuery & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                strSQLQuery = strSQLQuery & "  " & BCCondition
                strSQL = strSQL & "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1 order by dated,vchno,vchcode "
            End If
            ' A new recordset is created for each voucher. LastCode lives longer than it, so a
            ' voucher's first row is compared with the code of the previous voucher's last row.
            Dim qitem As ADODB.Recordset = New ADODB.Recordset
            qitem = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
            Dim LastCode1 As String: LastCode1 = ""
            Do While Not qitem.EOF

                ' Clearing up to t(16) covers every cell the sub-rows can write; the parameter
                ' rows go furthest, to t(15). Text from the previous item's serial, batch,
                ' parameter or MRP rows is therefore not carried into this item row.
                t(0) = ""
                t(1) = ""
                t(2) = ""
                t(3) = ""
                t(4) = ""
                t(5) = ""
                t(6) = ""
                t(7) = ""
                t(8) = ""
                t(9) = ""
                t(10) = ""
                t(11) = ""
                t(12) = ""
                t(13) = ""
                t(14) = ""
                t(15) = ""
                t(16) = ""
                CountColumn = 0
                ' Only the first row of a voucher shows its date, number and MC names. For
                ' example, a voucher 120 with items A and B shows them on A; B finds LastCode
                ' already 120 and leaves those cells blank. The next voucher's code differs, so
                ' its first row shows them again.
                If LastCode <> qitem.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = SystemDateFormat Then
                        t(0) = FormatCompanyDate(CDate(qitem.Fields("dated").Value))
                    Else
                        ' VB.Format is given the raw field value here, while the company format
                        ' path converts it with CDate first.
                        t(0) = VB.Format(qitem.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' The voucher number is trimmed, because the stored vchno may carry padding
                    ' spaces.
                    t(1) = VB.Trim(qitem.Fields("vchno").Value)
                    CountColumn = 2
                    If ReportFilters(4) = "Y" Then
                        ' The cell shows CMC then GMC, joined by ' / '. In the one-sided forms the
                        ' missing side is the literal 0, so a voucher with no cmc code shows '0 /
                        ' ' followed by the GMC name.
                        t(CountColumn) = qitem.Fields("CMC").Value & " / " & qitem.Fields("GMC").Value
                        CountColumn = CountColumn + 1
                    End If
                Else
                    ' Repeat rows of the same voucher still move CountColumn past the same cells,
                    ' so the item and quantity cells stay under their headers.
                    t(0) = ""
                    t(1) = ""
                    CountColumn = 2
                    If ReportFilters(4) = "Y" Then
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                    End If
                End If
                ' LastCode is updated after the test, so the next row is compared with this one.
                LastCode = qitem.Fields("vchcode").Value
                ' The item name is read through the ReportFilters(3) expression chosen by the
                ' caller.
                t(CountColumn) = qitem.Fields("itemName").Value
                CountColumn = CountColumn + 1
                ' The Quantity cell and its total come from cqty. The Amount cell and its total
                ' come from camt. A sum over no lines (the item has none on the side summed, as
                ' when its lines are in another store than the one picked above) is NULL, and
                ' leaves its cells blank and the totals as they were.
                If Not VB.IsDBNull(qitem.Fields("cqty").Value) Then
                    t(CountColumn) = FormatQty(qitem.Fields("cqty").Value, InventorySettings.QtyDecimal)
                    ' Totals are kept as strings per column index, and a blank entry is first set
                    ' to 0 so CDbl can read it. For example, a total of 12.5 plus a cqty of 3
                    ' gives 15.5, which RoundToString rounds to QtyDecimal places. The totals run
                    ' across every voucher of the report.
                    If Len(VB.Trim(Throw_Total_Footer(CountColumn))) = 0 Then Throw_Total_Footer(CountColumn) = 0
                    Throw_Total_Footer(CountColumn) = RoundToString(CDbl(Throw_Total_Footer(CountColumn)) + CDbl(qitem.Fields("cqty").Value), InventorySettings.QtyDecimal)
                End If
                ' CountColumn moves forward even when cqty is NULL, so the Unit cell is always the
                ' next cell after Quantity.
                CountColumn = CountColumn + 1
                ' A NULL unit leaves the cell blank, as the reset left it. CountColumn still moves
                ' forward at the next step, so later cells stay under their headers.
                If Not VB.IsDBNull(qitem.Fields("unit").Value) Then t(CountColumn) = qitem.Fields("unit").Value
                CountColumn = CountColumn + 1
                If ReportFilters(5) = "Y" Then
                    ' Price is camt divided by cqty, rounded to 2 places; for example, camt 250
                    ' over cqty 10 gives 25. Whenever camt is present, cqty is above 0: both are
                    ' summed over the same lines, all with positive v145 in the first form, and
                    ' all negative and then flipped in the others.
                    If Not VB.IsDBNull(qitem.Fields("camt").Value) Then t(CountColumn) = RoundToString(qitem.Fields("camt").Value / qitem.Fields("cqty").Value, 2)
                    CountColumn = CountColumn + 1
                    If Not VB.IsDBNull(qitem.Fields("camt").Value) Then
                        ' The cell uses the company's currency decimal places, while the running
                        ' total on the next line is rounded to 2 places.
                        t(CountColumn) = RoundToString(qitem.Fields("camt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(VB.Trim(Throw_Total_Footer(CountColumn))) = 0 Then Throw_Total_Footer(CountColumn) = 0
                        Throw_Total_Footer(CountColumn) = RoundToString(CDbl(Throw_Total_Footer(CountColumn)) + CDbl(qitem.Fields("camt").Value), 2)
                    End If
                    CountColumn = CountColumn + 1
                End If
                ' Each enabled slot takes one cell whether or not its value is NULL, so
                ' CountColumn moves forward outside the NULL test and later slots stay under their
                ' headers. A stored code is turned into its display name by MasterOptFldCode2Name.
                If optGST Then
                    If Not VB.IsDBNull(qitem.Fields("opf1").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf1").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optCST Then
                    If Not VB.IsDBNull(qitem.Fields("opf2").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf2").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optSTax Then
                    If Not VB.IsDBNull(qitem.Fields("opf3").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf3").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFreight Then
                    If Not VB.IsDBNull(qitem.Fields("opf4").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf4").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optAddLess Then
                    If Not VB.IsDBNull(qitem.Fields("opf5").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf5").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optSubTotal Then
                    If Not VB.IsDBNull(qitem.Fields("opf6").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf6").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optRoundOff Then
                    If Not VB.IsDBNull(qitem.Fields("opf7").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf7").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optGrandTotal Then
                    If Not VB.IsDBNull(qitem.Fields("opf8").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf8").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld9 Then
                    If Not VB.IsDBNull(qitem.Fields("opf9").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf9").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld10 Then
                    If Not VB.IsDBNull(qitem.Fields("opf10").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf10").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld11 Then
                    If Not VB.IsDBNull(qitem.Fields("opf11").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf11").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld12 Then
                    If Not VB.IsDBNull(qitem.Fields("opf12").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf12").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld13 Then
                    If Not VB.IsDBNull(qitem.Fields("opf13").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf13").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld14 Then
                    If Not VB.IsDBNull(qitem.Fields("opf14").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf14").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld15 Then
                    If Not VB.IsDBNull(qitem.Fields("opf15").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf15").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld16 Then
                    If Not VB.IsDBNull(qitem.Fields("opf16").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf16").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld17 Then
                    If Not VB.IsDBNull(qitem.Fields("opf17").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf17").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld18 Then
                    If Not VB.IsDBNull(qitem.Fields("opf18").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf18").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld19 Then
                    If Not VB.IsDBNull(qitem.Fields("opf19").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf19").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                If optFld20 Then
                    If Not VB.IsDBNull(qitem.Fields("opf20").Value) Then
                        t(CountColumn) = MasterData.MasterOptFldCode2Name(qitem.Fields("opf20").Value)
                    End If
                    CountColumn = CountColumn + 1
                End If
                ' The Tag is 'vchcode;seriescode;' with a trailing semicolon, for example
                ' '4512;3;'. All three branches set the same Tag and differ only in colour.
                If ReportFilters(11) <> "Y" Then
                    r = New ListViewItem(t)
                    r.Tag = qitem.Fields("Vchcode").Value & ";" & qitem.Fields("SeriesCode").Value & ";"
                    MastList.Items.Add(r)
                Else
                    ' This branch runs only when ReportFilters(11) is 'Y', the one case in which
                    ' vouchers with v40 = 0 reach the list. Such rows are coloured maroon; the
                    ' others keep the default colour.
                    If qitem.Fields("vchaproval").Value = 0 Then
                        r = New ListViewItem(t)
                        r.Tag = qitem.Fields("Vchcode").Value & ";" & qitem.Fields("SeriesCode").Value & ";"
                        r.ForeColor = Color.Maroon
                        MastList.Items.Add(r)
                    Else
                        r = New ListViewItem(t)
                        r.Tag = qitem.Fields("Vchcode").Value & ";" & qitem.Fields("SeriesCode").Value & ";"
                        MastList.Items.Add(r)
                    End If
                End If
                ' These are sub-rows for the serial numbers of this item in this voucher, read
                ' from itemserialnumer by item code, voucher code, vchtype 5 and the same dates.
                ' They follow the item row directly, before any batch, parameter or MRP rows.
                If ReportFilters(6) = "Y" Then
                    Dim strSQL1 As String: strSQL1 = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & qitem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & qitem.Fields("vchcode").Value & " "
                    strSQL1 = strSQL1 & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                    strSQL1 = strSQL1 & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                    strSQL1 = strSQL1 & "  "
                    Dim q1 As ADODB.Recordset = New ADODB.Recordset

                    q1 = QueryExecutor.RunSqlQueryReturn(strSQL1, 1)
                    ' The green heading row is added only when RecordCount is above 0, which
                    ' depends on the recordset reporting its count. Its text sits in t(2), under
                    ' MC when filter 4 is 'Y' and under Item Name when it is not.
                    If q1.RecordCount > 0 Then
                        ' This blanks a run of cells starting at t(3), whose length depends on
                        ' filters 4 and 5. With both 'N' the run is t(3) to t(5); with both 'Y' it
                        ' is t(3) to t(11). Cells after the run are not touched.
                        t(0) = ""
                        t(1) = ""
                        t(2) = "***** serial no. wise details *****"
                        CountColumn = 3
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        r = New ListViewItem(t)
                        r.ForeColor = Color.Green
                        MastList.Items.Add(r)
                    End If
                    ' Each record with a non-zero vchtype becomes one chocolate-coloured row. The
                    ' serial number, quantity and, when price columns are shown, v3 are packed
                    ' into the single cell t(2), separated by spaces.
                    Do While q1.EOF = False
                        If q1.Fields("vchtype").Value <> 0 Then
                            t(0) = ""
                            t(1) = ""
                            ' A negative mainqty is shown as its absolute value, and v3 is flipped
                            ' along with it. For example, a mainqty of -2 with v3 of -300 shows 2
                            ' and 300.
                            If q1.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    t(2) = q1.Fields("serialno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value, 2)
                                Else
                                    t(2) = q1.Fields("serialno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    t(2) = q1.Fields("serialno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value * -1, 2)
                                Else
                                    t(2) = q1.Fields("serialno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            ' The same run of blanks as the heading row is cleared, so the
                            ' quantity and unit cells of the item row do not repeat on each serial
                            ' row.
                            CountColumn = 3
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            r = New ListViewItem(t)
                            r.ForeColor = Color.Chocolate
                            MastList.Items.Add(r)
                        End If
                        q1.MoveNext()
                    Loop
                End If
                ' This has the same layout as the serial block, read from batchdetails, where the
                ' item code is matched against mastercode2 rather than itemcode.
                If ReportFilters(8) = "Y" Then
                    Dim strSQL1 As String: strSQL1 = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & qitem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & qitem.Fields("vchcode").Value & " "
                    strSQL1 = strSQL1 & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                    strSQL1 = strSQL1 & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                    strSQL1 = strSQL1 & "  "
                    Dim q1 As ADODB.Recordset = New ADODB.Recordset

                    q1 = QueryExecutor.RunSqlQueryReturn(strSQL1, 1)
                    If q1.RecordCount > 0 Then
                        t(0) = ""
                        t(1) = ""
                        ' The heading again goes in t(2) in green, added only when the batch query
                        ' reports rows.
                        t(2) = "***** Batch wise details *****"
                        CountColumn = 3
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        r = New ListViewItem(t)
                        r.ForeColor = Color.Green
                        MastList.Items.Add(r)
                    End If
                    Do While q1.EOF = False
                        If q1.Fields("vchtype").Value <> 0 Then
                            t(0) = ""
                            t(1) = ""
                            ' Quantity and v3 are shown as absolute values together, as in the
                            ' serial rows; for example, a mainqty of -5 with v3 of -75 shows 5 and
                            ' 75.
                            If q1.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    t(2) = q1.Fields("batchno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value, 2)
                                Else
                                    t(2) = q1.Fields("batchno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    t(2) = q1.Fields("batchno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value * -1, 2)
                                Else
                                    t(2) = q1.Fields("batchno").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            CountColumn = 3
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            r = New ListViewItem(t)
                            r.ForeColor = Color.Chocolate
                            MastList.Items.Add(r)
                        End If
                        q1.MoveNext()
                    Loop
                End If

                If ReportFilters(7) = "Y" Then
                    ' The item group settings are loaded with the code that MasterCode2ParGrpCode
                    ' returns for this item. Only their ParameterConfigType is used, to choose
                    ' which parameterconfig rows to read.
                    Dim udtMasterItemGrp As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(qitem.Fields("mastercode1").Value))
                    Dim strSQL1 As String
                    ' A ParameterConfigType of 0 sends the config query to itemgrpcode -1. Any
                    ' other value uses the parentgrp of this item's own master row.
                    If udtMasterItemGrp.ParameterConfigType = 0 Then
                        strSQL1 = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        strSQL1 = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & qitem.Fields("mastercode1").Value & ")"
                    End If

                    Dim q1 As ADODB.Recordset = New ADODB.Recordset

                    q1 = QueryExecutor.RunSqlQueryReturn(strSQL1, 1)
                    Dim numberofParameter As Integer: numberofParameter = 0
                    Dim Parameter1 As String
                    Dim Parameter2 As String
                    Dim Parameter3 As String
                    Dim Parameter4 As String
                    Dim Parameter5 As String
                    Dim Parameter6 As String
                    Dim Parameter7 As String
                    Dim Parameter8 As String
                    Dim Parameter9 As String
                    Dim Parameter10 As String
                    Dim Parameter11 As String
                    Dim Parameter12 As String

                    ' When several config rows come back, each pass overwrites the names and the
                    ' count, so the last row read wins. When none come back, numberofParameter
                    ' stays 0.
                    Do While q1.EOF = False
                        Parameter1 = ""
                        Parameter2 = ""
                        Parameter3 = ""
                        Parameter4 = ""
                        Parameter5 = ""
                        Parameter6 = ""
                        Parameter7 = ""
                        Parameter8 = ""
                        Parameter9 = ""
                        Parameter10 = ""
                        Parameter11 = ""
                        Parameter12 = ""
                        numberofParameter = q1.Fields("numberofparameter").Value
                        If Not VB.IsDBNull(q1.Fields("p1").Value) Then Parameter1 = q1.Fields("p1").Value
                        If Not VB.IsDBNull(q1.Fields("p2").Value) Then Parameter2 = q1.Fields("p2").Value
                        If Not VB.IsDBNull(q1.Fields("p3").Value) Then Parameter3 = q1.Fields("p3").Value
                        If Not VB.IsDBNull(q1.Fields("p4").Value) Then Parameter4 = q1.Fields("p4").Value
                        If Not VB.IsDBNull(q1.Fields("p5").Value) Then Parameter5 = q1.Fields("p5").Value
                        If Not VB.IsDBNull(q1.Fields("p6").Value) Then Parameter6 = q1.Fields("p6").Value
                        If Not VB.IsDBNull(q1.Fields("p7").Value) Then Parameter7 = q1.Fields("p7").Value
                        If Not VB.IsDBNull(q1.Fields("p8").Value) Then Parameter8 = q1.Fields("p8").Value
                        If Not VB.IsDBNull(q1.Fields("p9").Value) Then Parameter9 = q1.Fields("p9").Value
                        If Not VB.IsDBNull(q1.Fields("p10").Value) Then Parameter10 = q1.Fields("p10").Value
                        If Not VB.IsDBNull(q1.Fields("p11").Value) Then Parameter11 = q1.Fields("p11").Value
                        If Not VB.IsDBNull(q1.Fields("p12").Value) Then Parameter12 = q1.Fields("p12").Value
                        q1.MoveNext()
                    Loop

                    ' The heading row starts from a fully cleared buffer, unlike the serial, batch
                    ' and MRP headings, so no cell of the item row shows on it.
                    t(0) = ""
                    t(1) = ""
                    t(2) = ""
                    t(3) = ""
                    t(4) = ""
                    t(5) = ""
                    t(6) = ""
                    t(7) = ""
                    t(8) = ""
                    t(9) = ""
                    t(10) = ""
                    t(11) = ""
                    t(12) = ""
                    t(13) = ""
                    t(14) = ""
                    t(15) = ""
                    t(16) = ""

                    t(2) = "***** Parameter wise details *****"

                    r = New ListViewItem(t)
                    r.ForeColor = Color.Green
                    MastList.Items.Add(r)

                    ' The buffer is cleared again so the caption row carries nothing from the
                    ' heading row.
                    t(0) = ""
                    t(1) = ""
                    t(2) = ""
                    t(3) = ""
                    t(4) = ""
                    t(5) = ""
                    t(6) = ""
                    t(7) = ""
                    t(8) = ""
                    t(9) = ""
                    t(10) = ""
                    t(11) = ""
                    t(12) = ""
                    t(13) = ""
                    t(14) = ""
                    t(15) = ""
                    t(16) = ""

                    ' Captions fill t(2) onward, one per parameter, followed by 'Qty' and 'Unit'.
                    ' For example, 3 parameters put names in t(2) to t(4), 'Qty' in t(5) and
                    ' 'Unit' in t(6). A count of 0 or above 12 leaves the caption row blank, but
                    ' it is still added.
                    If numberofParameter = 1 Then
                        t(2) = Parameter1
                        t(3) = "Qty"
                        t(4) = "Unit"
                    ElseIf numberofParameter = 2 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = "Qty"
                        t(5) = "Unit"
                    ElseIf numberofParameter = 3 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = "Qty"
                        t(6) = "Unit"
                    ElseIf numberofParameter = 4 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = "Qty"
                        t(7) = "Unit"
                    ElseIf numberofParameter = 5 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = "Qty"
                        t(8) = "Unit"
                    ElseIf numberofParameter = 6 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = "Qty"
                        t(9) = "Unit"
                    ElseIf numberofParameter = 7 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = "Qty"
                        t(10) = "Unit"
                    ElseIf numberofParameter = 8 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = Parameter8
                        t(10) = "Qty"
                        t(11) = "Unit"
                    ElseIf numberofParameter = 9 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = Parameter8
                        t(10) = Parameter9
                        t(11) = "Qty"
                        t(12) = "Unit"
                    ElseIf numberofParameter = 10 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = Parameter8
                        t(10) = Parameter9
                        t(11) = Parameter10
                        t(12) = "Qty"
                        t(13) = "Unit"
                    ElseIf numberofParameter = 11 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = Parameter8
                        t(10) = Parameter9
                        t(11) = Parameter10
                        t(12) = Parameter11
                        t(13) = "Qty"
                        t(14) = "Unit"
                    ElseIf numberofParameter = 12 Then
                        t(2) = Parameter1
                        t(3) = Parameter2
                        t(4) = Parameter3
                        t(5) = Parameter4
                        t(6) = Parameter5
                        t(7) = Parameter6
                        t(8) = Parameter7
                        t(9) = Parameter8
                        t(10) = Parameter9
                        t(11) = Parameter10
                        t(12) = Parameter11
                        t(13) = Parameter12
                        t(14) = "Qty"
                        t(15) = "Unit"
                    End If

                    r = New ListViewItem(t)
                    ' The caption row is blue, set apart from the green heading above it and the
                    ' chocolate value rows below.
                    r.ForeColor = Color.Blue
                    MastList.Items.Add(r)

                    'Parameter wise fields
                    Dim strSQL2 As String: strSQL2 = "Select para1,para2,para3,para4,para5, para6,para7,para8,para9,para10,para11,para12, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & qitem.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & qitem.Fields("mastercode1").Value & ""
                    strSQL2 = strSQL2 & " and itemsrno>=1001 and vchcode=" & qitem.Fields("Vchcode").Value & " and vchtype=" & 5 & " "
                    strSQL2 = strSQL2 & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                    strSQL2 = strSQL2 & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                    strSQL2 = strSQL2 & "  "

                    Dim q2 As ADODB.Recordset = New ADODB.Recordset
                    q2 = QueryExecutor.RunSqlQueryReturn(strSQL2, 1)

                    ' Each record becomes one chocolate row whose cells line up under the caption
                    ' row: parameter codes turned into names, then the quantity made positive,
                    ' then the unit. With a count outside 1 to 12 no cell is written, and the
                    ' blank buffer left by the caption row is added once per record.
                    If q2.RecordCount > 0 Then
                        Do While q2.EOF = False
                            If numberofParameter = 1 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                ' The quantity is first formatted as stored and then replaced with
                                ' the negated value when it is negative, so -5 is shown as 5. The
                                ' same two-step pattern repeats for every parameter count.
                                If q2.Fields("mainqty").Value < 0 Then t(3) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(4) = q2.Fields("munit").Value
                            ElseIf numberofParameter = 2 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(4) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(5) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 3 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(5) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(6) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 4 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(6) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(7) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 5 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(7) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(8) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 6 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(8) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(9) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 7 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(9) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(10) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 8 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = MasterData.MasterParameterCode2Name(q2.Fields("para8").Value)
                                t(10) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(10) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(11) = q2.Fields("munit").Value

                            ElseIf numberofParameter = 9 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = MasterData.MasterParameterCode2Name(q2.Fields("para8").Value)
                                t(10) = MasterData.MasterParameterCode2Name(q2.Fields("para9").Value)
                                t(11) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(11) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(12) = q2.Fields("munit").Value
                            ElseIf numberofParameter = 10 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = MasterData.MasterParameterCode2Name(q2.Fields("para8").Value)
                                t(10) = MasterData.MasterParameterCode2Name(q2.Fields("para9").Value)
                                t(11) = MasterData.MasterParameterCode2Name(q2.Fields("para10").Value)
                                t(12) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(12) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(13) = q2.Fields("munit").Value
                            ElseIf numberofParameter = 11 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = MasterData.MasterParameterCode2Name(q2.Fields("para8").Value)
                                t(10) = MasterData.MasterParameterCode2Name(q2.Fields("para9").Value)
                                t(11) = MasterData.MasterParameterCode2Name(q2.Fields("para10").Value)
                                t(12) = MasterData.MasterParameterCode2Name(q2.Fields("para11").Value)
                                t(13) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(13) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(14) = q2.Fields("munit").Value
                            ElseIf numberofParameter = 12 Then
                                t(2) = MasterData.MasterParameterCode2Name(q2.Fields("para1").Value)
                                t(3) = MasterData.MasterParameterCode2Name(q2.Fields("para2").Value)
                                t(4) = MasterData.MasterParameterCode2Name(q2.Fields("para3").Value)
                                t(5) = MasterData.MasterParameterCode2Name(q2.Fields("para4").Value)
                                t(6) = MasterData.MasterParameterCode2Name(q2.Fields("para5").Value)
                                t(7) = MasterData.MasterParameterCode2Name(q2.Fields("para6").Value)
                                t(8) = MasterData.MasterParameterCode2Name(q2.Fields("para7").Value)
                                t(9) = MasterData.MasterParameterCode2Name(q2.Fields("para8").Value)
                                t(10) = MasterData.MasterParameterCode2Name(q2.Fields("para9").Value)
                                t(11) = MasterData.MasterParameterCode2Name(q2.Fields("para10").Value)
                                t(12) = MasterData.MasterParameterCode2Name(q2.Fields("para11").Value)
                                t(13) = MasterData.MasterParameterCode2Name(q2.Fields("para12").Value)
                                t(14) = FormatQty(q2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If q2.Fields("mainqty").Value < 0 Then t(14) = FormatQty(q2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                t(15) = q2.Fields("munit").Value
                            End If

                            ' Each row is added before the next record overwrites the same cells,
                            ' so every record gets its own row.
                            r = New ListViewItem(t)
                            r.ForeColor = Color.Chocolate
                            MastList.Items.Add(r)
                            q2.MoveNext()
                        Loop
                    End If
                End If
                ' This has the same layout as the serial and batch blocks, read from
                ' itemmrpwisedetails by item code, voucher code, vchtype 5 and dates. Each row's
                ' text in t(2) starts with 'MRP:' followed by the stored mrp value.
                If ReportFilters(9) = "Y" Then

                    Dim strSQL1 As String: strSQL1 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & qitem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & qitem.Fields("vchcode").Value & ""
                    strSQL1 = strSQL1 & "  and dated >= " & DateToSqlString(CDate(ReportFilters(1)), 0, False)
                    strSQL1 = strSQL1 & "  and dated <= " & DateToSqlString(CDate(ReportFilters(2)), 0, False)
                    strSQL1 = strSQL1 & "  "
                    Dim q1 As ADODB.Recordset = New ADODB.Recordset

                    q1 = QueryExecutor.RunSqlQueryReturn(strSQL1, 1)
                    If q1.RecordCount > 0 Then
                        t(0) = ""
                        t(1) = ""
                        t(2) = "***** MRP wise details *****"
                        CountColumn = 3
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        t(CountColumn) = ""
                        CountColumn = CountColumn + 1
                        If ReportFilters(5) = "Y" Then
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                        End If
                        r = New ListViewItem(t)
                        r.ForeColor = Color.Green
                        MastList.Items.Add(r)
                    End If
                    Do While q1.EOF = False
                        If q1.Fields("vchtype").Value <> 0 Then
                            t(0) = ""
                            t(1) = ""
                            ' As in the other blocks, a negative mainqty and its v3 are both shown
                            ' as absolute values; for example, a mainqty of -3 with v3 of -90
                            ' shows 3 and 90.
                            If q1.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    t(2) = "MRP:" & q1.Fields("mrp").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value, 2)
                                Else
                                    t(2) = "MRP:" & q1.Fields("mrp").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    t(2) = "MRP:" & q1.Fields("mrp").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & RoundToString(q1.Fields("v3").Value * -1, 2)
                                Else
                                    t(2) = "MRP:" & q1.Fields("mrp").Value & " " & Space(5) & " " & FormatQty(q1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            CountColumn = 3
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            t(CountColumn) = ""
                            CountColumn = CountColumn + 1
                            If ReportFilters(5) = "Y" Then
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                                t(CountColumn) = ""
                                CountColumn = CountColumn + 1
                            End If
                            r = New ListViewItem(t)
                            r.ForeColor = Color.Chocolate
                            MastList.Items.Add(r)
                        End If
                        q1.MoveNext()
                    Loop
                End If
                ' Moves to the next item of the same voucher. LastCode keeps this row's vchcode,
                ' so that item's voucher cells stay blank.
                qitem.MoveNext()
            Loop
            ' Moves to the next voucher. The abort check at the top of the loop runs again before
            ' any more queries are issued.
            qs.MoveNext()
        Loop
        ' This is reached only after every voucher has been processed. The abort jump skips it, so
        ' totals are not passed to ShowReportTotals on an aborted run, and its result replaces the
        ' caller's array.
        Throw_Total_Footer = ShowReportTotals(MastList, Throw_Total_Footer)
        End If
' This is the common exit for the skip branch, an aborted loop and a full run. The progress bar is
' hidden here in every case.
L14:    AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
