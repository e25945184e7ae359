' Fills a ListView with a line-by-line list of one voucher kind (sale, purchase, order, quotation,
' return, delivery note or receipt note) for one series or all series over a date range. Every
' choice is driven by the positional strings in ReportFilters. LoadListOfVch first rebuilds the
' columns, then runs a count query and a main line query against tran1, tran2 and master1 through
' QueryExecutor. It walks the main result once, adding a row per voucher line with optional
' serial, batch, parameter, MRP, cancelled and narration rows beneath it, and accumulates totals
' in the caller's Throw_Total_Footer array by column index. The class-level flags reportAbort and
' tmpentercnt and the ByRef ReportReload decide when a load is skipped or cut short.
Partial Public Class ReportTransactionList
#Region "Sale/Purchase/SaleOrder/PurchaseOrder List"
    ''' <summary>
    ''' ReportFilters is read by position. 0 is a series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 3 and 4 are master1 column names spliced into the query for the party and
    ''' item text, and 5 is the voucher kind label. Items 6 to 15 are switches compared with the
    ''' exact strings "Y" or "N": material centre, price and amount, tax number, serial, batch,
    ''' parameter and MRP details, cancelled vouchers, optional fields and narration.
    ''' Throw_Total_Footer is indexed by the same slot numbers as the columns.
    ''' </summary>
    Public Sub LoadListOfVch(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim VoucherCnfg As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim GeneralDetails As GALRAZO.UserControl.udtGeneral = AppGlobals.UserRights.GeneralDetails
        ' Decimal places used only for the Price column. Amount uses CurrencyDecimalPlace, and the
        ' footer totals always use two places.
        Dim ItemPriceDecimal As Integer = AppGlobals.InventorySettings.ItemPriceDecimal
        ' When the company date type equals this value, row dates and the header range go through
        ' MonthCloseDate instead of the fixed dd-MM-yyyy format.
        Const MONTHCLOSE As String = CompanyDateTypeAD
        Dim udtmasterOptionalDesc As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim ctr As Long
        Dim SerList As ListViewItem
        ' ReportReload is set True further down on every full load. So once one load has run, each
        ' later call with RefreshReport checked only sets the two class flags, hides the progress
        ' bar and pumps pending messages before returning, and the existing list stays as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Assigning -1 to a String stores "-1". If the tag series group is enabled but no master
        ' row is found, the series clause becomes "seriescode in (-1)". Otherwise the p1 text of
        ' the found row is spliced into an SQL in-list as-is, so it has to read as a
        ' comma-separated list of series codes for the queries to parse.
        Dim SerGrp As String = -1
        If GeneralDetails.EnableTagSeriesGroup = True Then
            Dim tagRs As New ADODB.Recordset
            tagRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The tag series group code is concatenated straight into the SQL, and top 1 means
            ' only the first matching row supplies the series list.
            Dim tagSql As String = "select top 1 p1 from master1  where mastertype=51 and code =" & GeneralDetails.TagSeriesGroup & " "
            tagRs = QueryExecutor.RunSqlQueryReturn(tagSql, 1)
            If tagRs.RecordCount > 0 Then
                SerGrp = tagRs.Fields("p1").Value
            End If
        End If
        ' Dis1 to Dis20 start False and are switched on as a prefix. A configured count N turns on
        ' the first N of them, and that decides how many captioned optional-field columns are
        ' added later.
        Dim Dis1 As Boolean, Dis2 As Boolean, Dis3 As Boolean, Dis4 As Boolean, Dis5 As Boolean, Dis6 As Boolean, Dis7 As Boolean, Dis8 As Boolean, Dis9 As Boolean, Dis10 As Boolean, Dis11 As Boolean, Dis12 As Boolean, Dis13 As Boolean, Dis14 As Boolean, Dis15 As Boolean, Dis16 As Boolean, Dis17 As Boolean, Dis18 As Boolean, Dis19 As Boolean, Dis20 As Boolean
        If ReportFilters.Item(0) <> "--All Series--" Then
            ' Only a specific series has its own optional-field setup. The series code is resolved
            ' with the voucher type code of the chosen kind. The two quotation labels use the
            ' quotation constants, and every other label goes through GetVoucherTypeCode. The
            ' "OptionalWindow" configuration of that series is then loaded.
            udtmasterOptionalDesc = VoucherCnfg.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), If(ReportFilters.Item(5) = "Sale Quotation", SALE_QUOTATION, If(ReportFilters.Item(5) = "Purchase Quotation", PURCHASE_QUOTATION, GetVoucherTypeCode(ReportFilters.Item(5))))), "OptionalWindow", 0)
            ' OptFld maps to a prefix of flags. For example, 3 sets Dis1, Dis2 and Dis3 and leaves
            ' the rest False. A value of 0, a negative value or a value above 20 sets none, so no
            ' captioned columns appear for that series.
            If udtmasterOptionalDesc.OptFld = 1 Then
                Dis1 = True
            ElseIf udtmasterOptionalDesc.OptFld = 2 Then
                Dis1 = True : Dis2 = True
            ElseIf udtmasterOptionalDesc.OptFld = 3 Then
                Dis1 = True : Dis2 = True : Dis3 = True
            ElseIf udtmasterOptionalDesc.OptFld = 4 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True
            ElseIf udtmasterOptionalDesc.OptFld = 5 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True
            ElseIf udtmasterOptionalDesc.OptFld = 6 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True
            ElseIf udtmasterOptionalDesc.OptFld = 7 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True
            ElseIf udtmasterOptionalDesc.OptFld = 8 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True
            ElseIf udtmasterOptionalDesc.OptFld = 9 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True
            ElseIf udtmasterOptionalDesc.OptFld = 10 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True
            ElseIf udtmasterOptionalDesc.OptFld = 11 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True
            ElseIf udtmasterOptionalDesc.OptFld = 12 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True
            ElseIf udtmasterOptionalDesc.OptFld = 13 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True
            ElseIf udtmasterOptionalDesc.OptFld = 14 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True
            ElseIf udtmasterOptionalDesc.OptFld = 15 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True
            ElseIf udtmasterOptionalDesc.OptFld = 16 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True : Dis16 = True
            ElseIf udtmasterOptionalDesc.OptFld = 17 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True : Dis16 = True : Dis17 = True
            ElseIf udtmasterOptionalDesc.OptFld = 18 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True : Dis16 = True : Dis17 = True : Dis18 = True
            ElseIf udtmasterOptionalDesc.OptFld = 19 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True : Dis16 = True : Dis17 = True : Dis18 = True : Dis19 = True
            ElseIf udtmasterOptionalDesc.OptFld = 20 Then
                Dis1 = True : Dis2 = True : Dis3 = True : Dis4 = True : Dis5 = True : Dis6 = True : Dis7 = True : Dis8 = True : Dis9 = True : Dis10 = True : Dis11 = True : Dis12 = True : Dis13 = True : Dis14 = True : Dis15 = True : Dis16 = True : Dis17 = True : Dis18 = True : Dis19 = True : Dis20 = True
            End If
        End If

        ' Marks that a full load has started. The caller sees the change through ByRef, and the
        ' guard at the top uses it to skip the next call made while RefreshReport is checked.
        ReportReload = True
        ' The heading follows the voucher kind label. A label outside these ten leaves the heading
        ' text from any previous report in place.
        If ReportFilters.Item(5) = "Sale Quotation" Then
            LableHading.Text = "Sale Quotation List"
        ElseIf ReportFilters.Item(5) = "Sale Order" Then
            LableHading.Text = "Sale Order List"
        ElseIf ReportFilters.Item(5) = "Sales" Then
            LableHading.Text = "Sales List"
        ElseIf ReportFilters.Item(5) = "Sales Return" Then
            LableHading.Text = "Sales Return List"
        ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
            LableHading.Text = "Purchase Quotation List"
        ElseIf ReportFilters.Item(5) = "Purchase Order" Then
            LableHading.Text = "Purchase Order List"
        ElseIf ReportFilters.Item(5) = "Purchase" Then
            LableHading.Text = "Purchase List"
        ElseIf ReportFilters.Item(5) = "Purchase Return" Then
            LableHading.Text = "Purchase Return List"
        ElseIf ReportFilters.Item(5) = "Delivery Note" Then
            LableHading.Text = "Delivery List"
        ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
            LableHading.Text = "Material Receipt Note List"
        End If
        ' Columns and items are cleared first so each call rebuilds the grid from scratch instead
        ' of appending to the columns of a previous report.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        Dim trcd As Double
        ' Start value for the previous-voucher trackers trcd and narrcd, converted from this
        ' string to Double. The first row is treated as a new voucher unless its code equals this
        ' value.
        trcd = "99999999999.99"
        Dim narrcd As Double = trcd

        ' Column order here must match the order in which each row's slots are filled below: Date,
        ' Vch No, Party Name, optional tax number, optional Material Centre, Item Name, Qty, Unit,
        ' optional Price and Amount, then optional fields. For example, with tax number on, centre
        ' off and price on, Item is slot 4, Qty 5, Unit 6, Price 7 and Amount 8.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters.Item(8) = "Y" Then
            ' Both captions show the same value, the party's master1 t10 field. Only the header
            ' text and the width depend on the company country.
            If Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        ' Both branches add the same Item Name column, so the serial, batch, parameter and MRP
        ' switches never change the column set. Their detail text is written into the Item Name
        ' slot of extra rows.
        If ReportFilters.Item(9) = "N" And ReportFilters.Item(10) = "N" And ReportFilters.Item(11) = "N" And ReportFilters.Item(12) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' For a specific series, one column is added per enabled flag, captioned from that series'
        ' configuration in order. With all series there is no single configuration, so twenty
        ' fixed captions Op1 to Op20 are used.
        If ReportFilters.Item(14) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then

                If Dis1 = True Then
                    ' Captions come from udtMasterOptionalFld by zero-based position: Dis1 uses
                    ' element 0 and Dis20 uses element 19.
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis2 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis3 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis4 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis5 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis6 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis7 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis8 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis9 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis10 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis11 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis12 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis13 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis14 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis15 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis16 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis17 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis18 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis19 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Dis20 = True Then
                    MastList.Columns.Add(udtmasterOptionalDesc.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                ' Twenty columns are always added here, matching the twenty op values each main
                ' row writes when optional fields are on.
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Details view with grid lines and full-row, multi-row selection, set once the columns
        ' exist.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called after every column and view setting is in place and before any row is added.
        ShowListView("SalesList", MastList)

        ' Row buffer of 91 strings, reused for every list row. With every switch on, the highest
        ' slot used is 29: three fixed columns, tax number, centre, item, qty, unit, price and
        ' amount, then twenty optional values. That is well inside the bound.
        Dim ReportFields(90) As String

        ' trindex counts live vouchers whose first line has been listed. entryno receives the
        ' voucher total from the count query below.
        Dim trindex As Long = 0, entryno As Long = 0

        ' Count query. It takes the distinct voucher codes of line rows (trantype=1) of the chosen
        ' kind in the series and date range. Through union all, it adds the codes of cancelled
        ' vouchers from tran1 under the same filters. Each half groups by vchcode on its own, so a
        ' voucher found in both halves is counted once per half.
        Dim sql As String = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  "
        ' Maps the voucher kind label to its vchtype code. The same ten mappings recur in every
        ' query below, and a label outside them adds no vchtype filter.
        If ReportFilters.Item(5) = "Sale Quotation" Then
            sql = sql & " and vchtype=26 "
        ElseIf ReportFilters.Item(5) = "Sale Order" Then
            sql = sql & " and vchtype=12 "
        ElseIf ReportFilters.Item(5) = "Sales" Then
            sql = sql & " and vchtype=9 "
        ElseIf ReportFilters.Item(5) = "Sales Return" Then
            sql = sql & " and vchtype=3 "
        ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
            sql = sql & " and vchtype=27 "
        ElseIf ReportFilters.Item(5) = "Purchase Order" Then
            sql = sql & " and vchtype=13 "
        ElseIf ReportFilters.Item(5) = "Purchase" Then
            sql = sql & " and vchtype=2 "
        ElseIf ReportFilters.Item(5) = "Purchase Return" Then
            sql = sql & " and vchtype=10 "
        ElseIf ReportFilters.Item(5) = "Delivery Note" Then
            sql = sql & " and vchtype=11 "
        ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
            sql = sql & " and vchtype=4 "
        End If
        ' With all series, a series filter is added only when a tag series group is enabled;
        ' otherwise every series of the kind is included. A named series is resolved with the
        ' SaleSeries master type whatever the voucher kind.
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                sql = sql & " and seriescode in (" & SerGrp & ") "
            End If
        Else
            sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), eMasterType.SaleSeries) & "  "
        End If
        ' Both ends of the date range are inclusive. Each date is converted by DateInPageFormat
        ' before being spliced into the SQL.
        sql = sql & " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
        sql = sql & "  group by vchcode"
        sql = sql & " union all "
        ' cancelled<>0 selects vouchers whose tran1 header is marked cancelled. The line half
        ' above does not exclude them, so a cancelled voucher that still has lines appears in both
        ' halves.
        sql = sql & " select vchcode from tran1 where  cancelled<>0"
        If ReportFilters.Item(5) = "Sale Quotation" Then
            sql = sql & " and vchtype=26 "
        ElseIf ReportFilters.Item(5) = "Sale Order" Then
            sql = sql & " and vchtype=12 "
        ElseIf ReportFilters.Item(5) = "Sales" Then
            sql = sql & " and vchtype=9 "
        ElseIf ReportFilters.Item(5) = "Sales Return" Then
            sql = sql & " and vchtype=3 "
        ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
            sql = sql & " and vchtype=27 "
        ElseIf ReportFilters.Item(5) = "Purchase Order" Then
            sql = sql & " and vchtype=13 "
        ElseIf ReportFilters.Item(5) = "Purchase" Then
            sql = sql & " and vchtype=2 "
        ElseIf ReportFilters.Item(5) = "Purchase Return" Then
            sql = sql & " and vchtype=10 "
        ElseIf ReportFilters.Item(5) = "Delivery Note" Then
            sql = sql & " and vchtype=11 "
        ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
            sql = sql & " and vchtype=4 "
        End If
        ' The cancelled half repeats the series and date filters of the line half, so both halves
        ' cover the same scope.
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                sql = sql & " and seriescode in (" & SerGrp & ") "
            End If
        Else
            sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), eMasterType.SaleSeries) & "  "
        End If
        sql = sql & " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
        sql = sql & "  group by vchcode) as v  "

        Dim rstInvoice As New ADODB.Recordset
        rstInvoice = QueryExecutor.RunSqlQueryReturn(sql, 1)
        ' entryno stays 0 when the count query returns no row.
        If rstInvoice.RecordCount > 0 Then entryno = rstInvoice.Fields("entryno").Value

        ' Main query, with one row per voucher line from tran2. The voucher's tran1 cancelled
        ' value is pulled in as cancel, and party, item, unit, material centre and tax number are
        ' resolved from master1 by correlated subqueries.
        Dim Sql1 As String = " select * from(select SeriesCode ,dated ,vchcode ,vchtype,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' ReportFilters(3) and ReportFilters(4) are master1 column names placed straight into the
        ' select list. They choose which master field appears as the party and item text.
        Sql1 = Sql1 + " (select " & ReportFilters(3) & " from master1 where code =tran2.v80) as partyName,"
        Sql1 = Sql1 + " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select Name from master1 as m  where m.code=tran2.v4) as unit,"
        Sql1 = Sql1 + " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        Sql1 = Sql1 + "   (select t10 from master1 where code=tran2.v80) as gstno,"
        ' Quantity is returned negated. The display and the totals below take its absolute value,
        ' so the sign only chooses which branch runs.
        Sql1 = Sql1 + " v145 * -1 as qty , v43 as price,v151  as amount"
        Sql1 = Sql1 + " from tran2 "
        ' trantype=1 restricts the first half to item line rows, the same rows the count query
        ' counts.
        Sql1 = Sql1 + " where trantype=1 "
        If ReportFilters.Item(5) = "Sale Quotation" Then
            Sql1 = Sql1 + " and vchtype=26 "
        ElseIf ReportFilters.Item(5) = "Sale Order" Then
            Sql1 = Sql1 + " and vchtype=12 "
        ElseIf ReportFilters.Item(5) = "Sales" Then
            Sql1 = Sql1 + " and vchtype=9 "
        ElseIf ReportFilters.Item(5) = "Sales Return" Then
            Sql1 = Sql1 + " and vchtype=3 "
        ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
            Sql1 = Sql1 + " and vchtype=27 "
        ElseIf ReportFilters.Item(5) = "Purchase Order" Then
            Sql1 = Sql1 + " and vchtype=13 "
        ElseIf ReportFilters.Item(5) = "Purchase" Then
            Sql1 = Sql1 + " and vchtype=2 "
        ElseIf ReportFilters.Item(5) = "Purchase Return" Then
            Sql1 = Sql1 + " and vchtype=10 "
        ElseIf ReportFilters.Item(5) = "Delivery Note" Then
            Sql1 = Sql1 + " and vchtype=11 "
        ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
            Sql1 = Sql1 + " and vchtype=4 "
        End If
        ' Same series rule as the count query: a tag-group in-list for all series when enabled,
        ' otherwise the single resolved series code.
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                Sql1 = Sql1 & " and seriescode in (" & SerGrp & ") "
            End If
        Else
            Sql1 = Sql1 + " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), eMasterType.SaleSeries) & "  "
        End If
        Sql1 = Sql1 + " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
        ' When cancelled vouchers are requested, one extra row per cancelled tran1 voucher is
        ' appended. It has cancel fixed at 1, srno 0, mastercode1 0, blank item and unit, and zero
        ' quantity, price and amount. So it sorts ahead of any line of the same voucher whose srno
        ' is positive.
        If ReportFilters.Item(13) = "Y" Then
            Sql1 = Sql1 + " union all "
            Sql1 = Sql1 + " select SeriesCode ,dated ,vchcode ,vchtype,0 as srno, vchno ,0 as mastercode1,1 as cancel,   "
            ' For the appended rows, the party comes from tran1.v1 and the centre from tran1.v2,
            ' instead of the line columns used above.
            Sql1 = Sql1 + " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
            Sql1 = Sql1 + " '' as itemName ,'' as unit,"
            Sql1 = Sql1 + " (select name from master1 where code=tran1.v2) as MC,"
            Sql1 = Sql1 + "   (select t10 from master1 where code = tran1.v1) as gstno,"
            Sql1 = Sql1 + " 0 as qty , 0 as price,0  as amount"
            Sql1 = Sql1 + " from tran1 "
            Sql1 = Sql1 + " where  cancelled<>0"
            If ReportFilters.Item(5) = "Sale Quotation" Then
                Sql1 = Sql1 + " and vchtype=26 "
            ElseIf ReportFilters.Item(5) = "Sale Order" Then
                Sql1 = Sql1 + " and vchtype=12 "
            ElseIf ReportFilters.Item(5) = "Sales" Then
                Sql1 = Sql1 + " and vchtype=9 "
            ElseIf ReportFilters.Item(5) = "Sales Return" Then
                Sql1 = Sql1 + " and vchtype=3 "
            ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                Sql1 = Sql1 + " and vchtype=27 "
            ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                Sql1 = Sql1 + " and vchtype=13 "
            ElseIf ReportFilters.Item(5) = "Purchase" Then
                Sql1 = Sql1 + " and vchtype=2 "
            ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                Sql1 = Sql1 + " and vchtype=10 "
            ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                Sql1 = Sql1 + " and vchtype=11 "
            ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                Sql1 = Sql1 + " and vchtype=4 "
            End If
            ' The appended cancelled rows get the same series and date filters as the line rows.
            If ReportFilters(0) = "--All Series--" Then
                If GeneralDetails.EnableTagSeriesGroup = True Then
                    Sql1 = Sql1 & " and seriescode in (" & SerGrp & ") "
                End If
            Else
                Sql1 = Sql1 + " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), eMasterType.SaleSeries) & "  "
            End If
            Sql1 = Sql1 + " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
        End If
        ' The union is wrapped as derived table v so one ordering covers both halves. Sorting by
        ' date, voucher number, voucher code and line number keeps all lines of a voucher
        ' together. The loop depends on that to print date, number and party only on a voucher's
        ' first line.
        Sql1 = Sql1 + " ) as v order by dated,vchno,vchcode,srno "

        Dim rstInvoice1 As New ADODB.Recordset
        rstInvoice1 = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
        ' Holds the cancel value of the current row. It is only overwritten when that value is not
        ' null, so a null keeps the previous row's value.
        Dim vchtype As Double = 0.0
        Dim Vchno As String = ""
        'add header before loading data in list
        ShowReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both headers are written after ShowReportHeaderFooter has run, so the series name and
        ' date range replace whatever that call put into Lbl_Header4 and Lbl_Header5.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' Same date rule as the rows: MonthCloseDate for the matching company date type, otherwise
        ' day-month-year with dashes.
        If Comp_CompanyDateType = MONTHCLOSE Then
            Lbl_Header5.Text = "From : " & MonthCloseDate(CDate(ReportFilters(1))) & " To : " & MonthCloseDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' ctr is the one-based position of the row being processed, used only for the progress
        ' bar.
        ctr = 1
        Do While rstInvoice1.EOF = False
            ' reportAbort is a class-level flag, and every exit path of this sub leaves it True.
            ' The caller must clear it before a load; otherwise the sub returns at the first row
            ' with an empty list and a visible progress bar.
            If reportAbort = True Then Exit Sub
            ' Progress is the share of rows reached so far. Because ctr starts at 1, four rows
            ' give readings of 25, 50, 75 and 100. An empty result never enters the loop, so
            ' RecordCount is not zero here.
            PrgressBar.Value = (ctr / rstInvoice1.RecordCount) * 100
            ctr = ctr + 1

            ' Every slot is blanked for each main row, so nothing from the previous row or its
            ' detail rows carries into this one.
            ReportFields(0) = ""
            ReportFields(1) = ""
            ReportFields(2) = ""
            ReportFields(3) = ""
            ReportFields(4) = ""
            ReportFields(5) = ""
            ReportFields(6) = ""
            ReportFields(7) = ""
            ReportFields(8) = ""
            ReportFields(9) = ""
            For ClearIndex As Integer = 10 To UBound(ReportFields)
                ReportFields(ClearIndex) = ""
            Next

            ' A null cancel value leaves the previous row's value in place rather than resetting
            ' it to zero.
            If IsDBNull(rstInvoice1.Fields("cancel").Value) = False Then
                vchtype = CDbl(rstInvoice1.Fields("cancel").Value)
            End If
            ' Slot cursor for the current row. Each filled column advances it by one, so the
            ' optional columns shift the later ones exactly as the column setup did.
            Dim ctrPA As Double = 0.0

            ' A zero cancel value means a line of a live voucher. Any other value, including the 1
            ' given to appended tran1 rows, goes to the cancelled branch.
            If vchtype = 0 Then
                ' The first line of a new voucher shows date, number and party. Later lines of the
                ' same voucher leave those blank and put a single space in the tax number and
                ' centre slots.
                If trcd <> rstInvoice1.Fields("vchcode").Value Then
                    ' Counted once per voucher, on its first live line only.
                    trindex = trindex + 1
                    If Comp_CompanyDateType = MONTHCLOSE Then
                        ReportFields(0) = MonthCloseDate(CDate(rstInvoice1.Fields("dated").Value))
                    Else
                        ReportFields(0) = Format((rstInvoice1.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ' Voucher numbers are trimmed, so padded values show without surrounding
                    ' spaces.
                    ReportFields(1) = Trim(rstInvoice1.Fields("vchno").Value)
                    If IsDBNull(rstInvoice1.Fields("partyName").Value) = False Then
                        ReportFields(2) = rstInvoice1.Fields("partyName").Value
                    End If
                    ctrPA = 3
                    If ReportFilters.Item(8) = "Y" Then
                        If IsDBNull(rstInvoice1.Fields("gstno").Value) = False Then
                            ReportFields(ctrPA) = CStr(rstInvoice1.Fields("gstno").Value)
                        End If
                        ctrPA = ctrPA + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        If IsDBNull(rstInvoice1.Fields("MC").Value) = False Then
                            ReportFields(ctrPA) = CStr(rstInvoice1.Fields("MC").Value)
                        End If
                        ctrPA = ctrPA + 1
                    End If
                Else
                    ReportFields(0) = ""
                    ReportFields(1) = ""
                    ReportFields(2) = ""
                    ctrPA = 3
                    If ReportFilters.Item(8) = "Y" Then
                        ReportFields(ctrPA) = " "
                        ctrPA = ctrPA + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        ReportFields(ctrPA) = " "
                        ctrPA = ctrPA + 1
                    End If
                End If
                ' Updated after every live line. Cancelled rows never change it, so the first-line
                ' test compares against the last live voucher.
                trcd = rstInvoice1.Fields("vchcode").Value
                ' A null item name leaves the Item Name slot blank from the clearing above.
                If IsDBNull(rstInvoice1.Fields("itemName").Value) = False Then ReportFields(ctrPA) = rstInvoice1.Fields("itemName").Value
                ctrPA = ctrPA + 1
                ' Both branches show and total the absolute quantity. For example, -3 shows as 3,
                ' and a footer slot holding 2.00 becomes 5.00. An empty footer slot is seeded with
                ' 0 first, so CDbl never meets a blank string.
                If rstInvoice1.Fields("qty").Value < 0 Then
                    ReportFields(ctrPA) = ShowQtyDecimalPlace(rstInvoice1.Fields("qty").Value * -1, QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ctrPA))) = 0 Then Throw_Total_Footer(ctrPA) = 0
                    ' The total is stored back as a string rounded to two places, and the next
                    ' addition parses that string again. The running total is therefore rounded at
                    ' every step.
                    Throw_Total_Footer(ctrPA) = FormatDecimal(CDbl(Throw_Total_Footer(ctrPA)) + CDbl(rstInvoice1.Fields("qty").Value * -1), 2)
                Else
                    ReportFields(ctrPA) = ShowQtyDecimalPlace(rstInvoice1.Fields("qty").Value, QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ctrPA))) = 0 Then Throw_Total_Footer(ctrPA) = 0
                    Throw_Total_Footer(ctrPA) = FormatDecimal(CDbl(Throw_Total_Footer(ctrPA)) + CDbl(rstInvoice1.Fields("qty").Value), 2)
                End If
                ctrPA = ctrPA + 1
                If IsDBNull(rstInvoice1.Fields("unit").Value) = False Then
                    ReportFields(ctrPA) = rstInvoice1.Fields("unit").Value
                End If
                ctrPA = ctrPA + 1
                If ReportFilters.Item(7) = "Y" Then
                    ' Price is formatted with the item price decimals and amount with the currency
                    ' decimals, while the amount footer uses two places.
                    ReportFields(ctrPA) = FormatDecimal(CDbl(rstInvoice1.Fields("price").Value), ItemPriceDecimal)
                    ctrPA = ctrPA + 1
                    ReportFields(ctrPA) = FormatDecimal(CDbl(rstInvoice1.Fields("amount").Value), CurrencyDecimalPlace)
                    ' Amounts are totalled with their sign as returned, unlike quantities, which
                    ' are totalled as absolute values.
                    If Len(Trim(Throw_Total_Footer(ctrPA))) = 0 Then Throw_Total_Footer(ctrPA) = 0
                    Throw_Total_Footer(ctrPA) = FormatDecimal(CDbl(Throw_Total_Footer(ctrPA)) + CDbl(rstInvoice1.Fields("amount").Value), 2)
                    ctrPA = ctrPA + 1
                End If
                If ReportFilters.Item(14) = "Y" Then
                    ' Extra fields come from the voucher's vchotherinfo row, so every line of a
                    ' voucher shows the same twenty values. When no row exists, these slots stay
                    ' blank.
                    Dim sql2 As String = "select * from vchotherinfo where vchcode=" & rstInvoice1.Fields("vchcode").Value & ""
                    Dim rstInvoice2 As New ADODB.Recordset
                    rstInvoice2 = QueryExecutor.RunSqlQueryReturn(sql2, 1)
                    If rstInvoice2.RecordCount > 0 Then
                        ' All twenty op values are written from the current slot onward. For a
                        ' single series, only the first OptFld of them fall under added columns.
                        ReportFields(ctrPA) = rstInvoice2.Fields("op1").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op2").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op3").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op4").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op5").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op6").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op7").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op8").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op9").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op10").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op11").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op12").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op13").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op14").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op15").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op16").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op17").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op18").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op19").Value
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = rstInvoice2.Fields("op20").Value
                        ctrPA = ctrPA + 1
                    End If
                End If
                ' The item is built from all 91 slots. The ListView shows only as many of them as
                ' there are columns.
                SerList = New ListViewItem(ReportFields)
                ' The Tag joins voucher code, voucher type and series code, each followed by a
                ' semicolon, for example "1052;9;7;". Only main line rows get a Tag; detail,
                ' cancelled and narration rows have none.
                SerList.Tag = rstInvoice1.Fields("vchcode").Value & ";" & rstInvoice1.Fields("vchtype").Value & ";" & rstInvoice1.Fields("seriescode").Value & ";"
                MastList.Items.Add(SerList)
                ' Serial rows for this line are matched by item code, voucher code, kind and date
                ' range, not by line. Two lines of one voucher with the same item therefore each
                ' list the same serials.
                If ReportFilters.Item(9) = "Y" Then
                    Dim SubSql As String
                    SubSql = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rstInvoice1.Fields("mastercode1").Value & "  "
                    If ReportFilters.Item(5) = "Sale Quotation" Then
                        SubSql = SubSql & " and vchtype=26 "
                    ElseIf ReportFilters.Item(5) = "Sale Order" Then
                        SubSql = SubSql & " and vchtype=12 "
                    ElseIf ReportFilters.Item(5) = "Sales" Then
                        SubSql = SubSql & " and vchtype=9 "
                    ElseIf ReportFilters.Item(5) = "Sales Return" Then
                        SubSql = SubSql & " and vchtype=3 "
                    ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                        SubSql = SubSql & " and vchtype=27 "
                    ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                        SubSql = SubSql & " and vchtype=13 "
                    ElseIf ReportFilters.Item(5) = "Purchase" Then
                        SubSql = SubSql & " and vchtype=2 "
                    ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                        SubSql = SubSql & " and vchtype=10 "
                    ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                        SubSql = SubSql & " and vchtype=11 "
                    ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                        SubSql = SubSql & " and vchtype=4 "
                    End If
                    SubSql = SubSql & " and vchcode=" & rstInvoice1.Fields("vchcode").Value & ""
                    SubSql = SubSql & " and dated>= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & "" & ""
                    Dim rst As New ADODB.Recordset
                    rst = QueryExecutor.RunSqlQueryReturn(SubSql, 1)
                    ' A green caption row comes before the details whenever the query returns any
                    ' row, even if every row is later skipped because its vchtype is zero.
                    If rst.RecordCount > 0 Then
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ctrPA = 3
                        If ReportFilters.Item(8) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        If ReportFilters.Item(6) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        ' The caption sits in the Item Name slot, after the fixed and optional
                        ' leading blanks, and the qty, unit and, when shown, price and amount
                        ' slots are blanked.
                        ReportFields(ctrPA) = "***** serial no. wise details *****"
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                        End If
                        SerList = New ListViewItem(ReportFields)
                        SerList.ForeColor = Color.Green
                        MastList.Items.Add(SerList)
                    End If
                    Do While rst.EOF = False
                        ' Detail rows with a zero vchtype are skipped, but they still count toward
                        ' the caption test above.
                        If rst.Fields("vchtype").Value <> 0 Then
                            ReportFields(0) = ""
                            ReportFields(1) = ""
                            ReportFields(2) = ""
                            ctrPA = 3
                            If ReportFilters.Item(8) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            ' Negative quantity and v3 values are flipped for display. For
                            ' example, mainqty -2 and v3 -150 with prices on give the serial
                            ' followed by 2.00 and 150.00, with seven spaces in each gap (a space,
                            ' Space(5), then a space). With prices off, only the serial and
                            ' quantity appear.
                            If rst.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = rst.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = rst.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            Else
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = rst.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = rst.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            End If
                            ' Blanking qty, unit and, when shown, price and amount keeps the
                            ' detail text alone in the Item Name column.
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                            End If
                            ' Detail rows are chocolate, captions green and main rows keep the
                            ' default colour, so the levels can be told apart.
                            SerList = New ListViewItem(ReportFields)
                            SerList.ForeColor = Color.Chocolate
                            MastList.Items.Add(SerList)
                        End If
                        rst.MoveNext()
                    Loop
                End If
                '-----------------------------------------------------------------------------
                '----------------------------------------------------------------------------
                If ReportFilters.Item(10) = "Y" Then
                    Dim SubSql As String
                    ' Same layout as the serial block, reading batchdetails, where the item is
                    ' matched on mastercode2.
                    SubSql = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rstInvoice1.Fields("mastercode1").Value & " "
                    If ReportFilters.Item(5) = "Sale Quotation" Then
                        SubSql = SubSql & " and vchtype=26 "
                    ElseIf ReportFilters.Item(5) = "Sale Order" Then
                        SubSql = SubSql & " and vchtype=12 "
                    ElseIf ReportFilters.Item(5) = "Sales" Then
                        SubSql = SubSql & " and vchtype=9 "
                    ElseIf ReportFilters.Item(5) = "Sales Return" Then
                        SubSql = SubSql & " and vchtype=3 "
                    ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                        SubSql = SubSql & " and vchtype=27 "
                    ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                        SubSql = SubSql & " and vchtype=13 "
                    ElseIf ReportFilters.Item(5) = "Purchase" Then
                        SubSql = SubSql & " and vchtype=2 "
                    ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                        SubSql = SubSql & " and vchtype=10 "
                    ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                        SubSql = SubSql & " and vchtype=11 "
                    ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                        SubSql = SubSql & " and vchtype=4 "
                    End If
                    SubSql = SubSql & " and vchcode=" & rstInvoice1.Fields("vchcode").Value & ""
                    SubSql = SubSql & " and dated>= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & "" & ""
                    Dim rst As New ADODB.Recordset
                    rst = QueryExecutor.RunSqlQueryReturn(SubSql, 1)
                    ' Same caption rule as for serials: any returned row, even one later skipped,
                    ' brings the green batch caption.
                    If rst.RecordCount > 0 Then
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ctrPA = 3
                        If ReportFilters.Item(8) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        If ReportFilters.Item(6) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        ReportFields(ctrPA) = "***** Batch no. wise details *****"
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                        End If
                        SerList = New ListViewItem(ReportFields)
                        SerList.ForeColor = Color.Green
                        MastList.Items.Add(SerList)
                    End If
                    Do While rst.EOF = False
                        If rst.Fields("vchtype").Value <> 0 Then
                            ReportFields(0) = ""
                            ReportFields(1) = ""
                            ReportFields(2) = ""
                            ctrPA = 3
                            If ReportFilters.Item(8) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            ' Same sign handling as serials, shown with the batch number in place
                            ' of the serial number.
                            If rst.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = rst.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = rst.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            Else
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = rst.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = rst.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            End If
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                            End If
                            SerList = New ListViewItem(ReportFields)
                            SerList.ForeColor = Color.Chocolate
                            MastList.Items.Add(SerList)
                        End If
                        rst.MoveNext()
                    Loop
                End If
                '----------------------------------------------------------------------------------
                If ReportFilters.Item(11) = "Y" Then
                    Dim SubSql As String
                    Dim ParConfig As MasterConfig.udtMasterItemGrp
                    ' The item's parent group configuration decides which parameterconfig rows
                    ' apply. Type 0 uses the rows stored under group code -1, and any other type
                    ' uses the rows of the item's own parent group in master1.
                    ParConfig = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rstInvoice1.Fields("mastercode1").Value))
                    If ParConfig.ParameterConfigType = 0 Then
                        SubSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        SubSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rstInvoice1.Fields("mastercode1").Value & ")"
                    End If
                    Dim rst1 As New ADODB.Recordset
                    rst1 = QueryExecutor.RunSqlQueryReturn(SubSql, 1)
                    ' Each configuration row repeats the whole detail query and its output, so the
                    ' details are listed once per matching configuration row.
                    Do Until rst1.EOF = True
                        ' Slots 0 to 8 are cleared here; each detail row below rewrites its
                        ' leading and trailing slots from the cursor anyway.
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ReportFields(3) = ""
                        ReportFields(4) = ""
                        ReportFields(5) = ""
                        ReportFields(6) = ""
                        ReportFields(7) = ""
                        ReportFields(8) = ""
                        Dim TotNoParameters As Object
                        ' numberofparameter decides how many P labels each detail row shows. Only
                        ' the values 1 to 5 produce text.
                        TotNoParameters = rst1.Fields("numberofparameter").Value
                        Dim sql2 As String
                        ' munit is the name of the master referenced by the item's v1 column.
                        ' Detail rows are matched by item, voucher, kind and date range.
                        sql2 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rstInvoice1.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rstInvoice1.Fields("mastercode1").Value & ""
                        sql2 = sql2 & " and vchcode=" & rstInvoice1.Fields("Vchcode").Value & "  "
                        If ReportFilters.Item(5) = "Sale Quotation" Then
                            sql2 = sql2 & " and vchtype=26 "
                        ElseIf ReportFilters.Item(5) = "Sale Order" Then
                            sql2 = sql2 & " and vchtype=12 "
                        ElseIf ReportFilters.Item(5) = "Sales" Then
                            sql2 = sql2 & " and vchtype=9 "
                        ElseIf ReportFilters.Item(5) = "Sales Return" Then
                            sql2 = sql2 & " and vchtype=3 "
                        ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                            sql2 = sql2 & " and vchtype=27 "
                        ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                            sql2 = sql2 & " and vchtype=13 "
                        ElseIf ReportFilters.Item(5) = "Purchase" Then
                            sql2 = sql2 & " and vchtype=2 "
                        ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                            sql2 = sql2 & " and vchtype=10 "
                        ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                            sql2 = sql2 & " and vchtype=11 "
                        ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                            sql2 = sql2 & " and vchtype=4 "
                        End If
                        sql2 = sql2 & " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
                        Dim rst As New ADODB.Recordset
                        rst = QueryExecutor.RunSqlQueryReturn(sql2, 1)
                        ' The green caption is printed only when detail rows exist, and the detail
                        ' loop sits inside this test, unlike the serial, batch and MRP blocks.
                        If rst.RecordCount > 0 Then
                            ReportFields(0) = ""
                            ReportFields(1) = ""
                            ReportFields(2) = ""
                            ctrPA = 3
                            If ReportFilters.Item(8) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            ReportFields(ctrPA) = "***** Parameters wise details *****"
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                            End If
                            SerList = New ListViewItem(ReportFields)
                            SerList.ForeColor = Color.Green
                            MastList.Items.Add(SerList)
                            Do While rst.EOF = False
                                ReportFields(0) = ""
                                ReportFields(1) = ""
                                ReportFields(2) = ""
                                ctrPA = 3
                                If ReportFilters.Item(8) = "Y" Then
                                    ReportFields(ctrPA) = " "
                                    ctrPA = ctrPA + 1
                                End If
                                If ReportFilters.Item(6) = "Y" Then
                                    ReportFields(ctrPA) = " "
                                    ctrPA = ctrPA + 1
                                End If
                                ' Each label pairs the configured caption p1 to p5 with the name
                                ' of the stored parameter code from MasterParameterCode2Name. With
                                ' two parameters, a row reads "P1(caption) : name , P2(caption) :
                                ' name , Qty : 4.00(unit)".
                                If rst.Fields("mainqty").Value >= 0 Then
                                    If TotNoParameters = 1 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 2 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 3 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 4 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , P4(" & rst1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para4").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 5 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , P4(" & rst1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para4").Value)) & " , P5(" & rst1.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para5").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    End If
                                Else
                                    ' Negative quantities are flipped for display; the parameter
                                    ' labels are built the same way in both branches.
                                    If TotNoParameters = 1 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 2 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 3 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 4 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , P4(" & rst1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para4").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    ElseIf TotNoParameters = 5 Then
                                        ReportFields(ctrPA) = "P1(" & rst1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para1").Value)) & " , P2(" & rst1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para2").Value)) & " , P3(" & rst1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para3").Value)) & " , P4(" & rst1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para4").Value)) & " , P5(" & rst1.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rst.Fields("para5").Value)) & " , Qty : " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & "(" & rst.Fields("munit").Value & ")"
                                        ctrPA = ctrPA + 1
                                    End If
                                End If
                                ' Qty, unit and, when shown, price and amount are blanked so the
                                ' parameter text stands alone.
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = ""
                                    ctrPA = ctrPA + 1
                                    ReportFields(ctrPA) = ""
                                    ctrPA = ctrPA + 1
                                End If
                                SerList = New ListViewItem(ReportFields)
                                SerList.ForeColor = Color.Chocolate
                                MastList.Items.Add(SerList)
                                rst.MoveNext()
                            Loop
                        End If
                        ' Moves to the next configuration row, which repeats the detail query for
                        ' the same item and voucher.
                        rst1.MoveNext()
                    Loop
                End If
                '---------------------------------------------------------------------------------------
                If ReportFilters.Item(12) = "Y" Then
                    Dim SubSql As String
                    ' Same layout as the serial block, reading itemmrpwisedetails and prefixing
                    ' each detail with "MRP:".
                    SubSql = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rstInvoice1.Fields("mastercode1").Value & " "
                    If ReportFilters.Item(5) = "Sale Quotation" Then
                        SubSql = SubSql & " and vchtype=26 "
                    ElseIf ReportFilters.Item(5) = "Sale Order" Then
                        SubSql = SubSql & " and vchtype=12 "
                    ElseIf ReportFilters.Item(5) = "Sales" Then
                        SubSql = SubSql & " and vchtype=9 "
                    ElseIf ReportFilters.Item(5) = "Sales Return" Then
                        SubSql = SubSql & " and vchtype=3 "
                    ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                        SubSql = SubSql & " and vchtype=27 "
                    ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                        SubSql = SubSql & " and vchtype=13 "
                    ElseIf ReportFilters.Item(5) = "Purchase" Then
                        SubSql = SubSql & " and vchtype=2 "
                    ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                        SubSql = SubSql & " and vchtype=10 "
                    ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                        SubSql = SubSql & " and vchtype=11 "
                    ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                        SubSql = SubSql & " and vchtype=4 "
                    End If
                    SubSql = SubSql & " and vchcode=" & rstInvoice1.Fields("vchcode").Value & " "
                    SubSql = SubSql & " and dated >= " & DateInPageFormat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateInPageFormat(CDate(ReportFilters.Item(2)), 0, False) & " "
                    Dim rst As New ADODB.Recordset
                    rst = QueryExecutor.RunSqlQueryReturn(SubSql, 1)
                    ' As with serials and batches, the green MRP caption appears whenever any row
                    ' comes back, before the zero-vchtype rows are filtered out.
                    If rst.RecordCount > 0 Then
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ctrPA = 3
                        If ReportFilters.Item(8) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        If ReportFilters.Item(6) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        ReportFields(ctrPA) = "***** MRP wise details *****"
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                        End If
                        SerList = New ListViewItem(ReportFields)
                        SerList.ForeColor = Color.Green
                        MastList.Items.Add(SerList)
                    End If
                    Do While rst.EOF = False
                        If rst.Fields("vchtype").Value <> 0 Then
                            ReportFields(0) = ""
                            ReportFields(1) = ""
                            ReportFields(2) = ""
                            ctrPA = 3
                            If ReportFilters.Item(8) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                ReportFields(ctrPA) = " "
                                ctrPA = ctrPA + 1
                            End If
                            ' For example, mrp 120, mainqty -5 and v3 -600 with prices on read
                            ' "MRP:120", then 5.00 and 600.00, with seven spaces in each gap.
                            If rst.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = "MRP:" & rst.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = "MRP:" & rst.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            Else
                                If ReportFilters.Item(7) = "Y" Then
                                    ReportFields(ctrPA) = "MRP:" & rst.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FormatDecimal(rst.Fields("v3").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                Else
                                    ReportFields(ctrPA) = "MRP:" & rst.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(rst.Fields("mainqty").Value * -1, 2)
                                    ctrPA = ctrPA + 1
                                End If
                            End If
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            If ReportFilters.Item(7) = "Y" Then
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                                ReportFields(ctrPA) = ""
                                ctrPA = ctrPA + 1
                            End If
                            SerList = New ListViewItem(ReportFields)
                            SerList.ForeColor = Color.Chocolate
                            MastList.Items.Add(SerList)
                        End If
                        rst.MoveNext()
                    Loop
                End If
                '---------------------------------------------------------------------------------------
            Else
                ' Rows with a non-zero cancel value, whether lines of a cancelled voucher or the
                ' appended tran1 row, show only when cancelled vouchers are requested. Each gives
                ' one chocolate row with date, number and the word Cancelled. It adds nothing to
                ' the footer totals and carries no Tag.
                If ReportFilters.Item(13) = "Y" Then
                    If Comp_CompanyDateType = MONTHCLOSE Then
                        ReportFields(0) = MonthCloseDate(CDate(rstInvoice1.Fields("dated").Value))
                    Else
                        ReportFields(0) = Format((rstInvoice1.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ReportFields(1) = Trim(rstInvoice1.Fields("vchno").Value)
                    ReportFields(2) = "Cancelled"
                    ' The five blank slots after the party column are written without checking the
                    ' tax number and centre switches. Since all of them are blank, the row lines
                    ' up either way.
                    ctrPA = 3
                    ReportFields(ctrPA) = ""
                    ctrPA = ctrPA + 1
                    ReportFields(ctrPA) = ""
                    ctrPA = ctrPA + 1
                    ReportFields(ctrPA) = ""
                    ctrPA = ctrPA + 1
                    ReportFields(ctrPA) = ""
                    ctrPA = ctrPA + 1
                    ReportFields(ctrPA) = ""
                    ctrPA = ctrPA + 1
                    If ReportFilters.Item(7) = "Y" Then
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                    End If
                    SerList = New ListViewItem(ReportFields)
                    SerList.ForeColor = Color.Chocolate
                    MastList.Items.Add(SerList)
                End If
            End If
            ' Narration is looked up once per voucher, at its first row of the main query, live or
            ' cancelled, by voucher code and type without a date filter. Both narration lines are
            ' printed only when narration1 is non-empty, so narration2 alone is never shown.
            If ReportFilters.Item(15) = "Y" And narrcd <> rstInvoice1.Fields("vchcode").Value Then
                ' narrcd is updated before the query runs, so a voucher without narration is still
                ' looked up only once.
                narrcd = rstInvoice1.Fields("vchcode").Value
                Dim SubSql As String
                ' Matched by voucher code and kind only. If several tran1 rows share the code and
                ' kind, each of them prints its own narration rows.
                SubSql = "  select narration1,narration2 from tran1 where vchcode=" & rstInvoice1.Fields("vchcode").Value & "  "
                If ReportFilters.Item(5) = "Sale Quotation" Then
                    SubSql = SubSql & " and vchtype=26 "
                ElseIf ReportFilters.Item(5) = "Sale Order" Then
                    SubSql = SubSql & " and vchtype=12 "
                ElseIf ReportFilters.Item(5) = "Sales" Then
                    SubSql = SubSql & " and vchtype=9 "
                ElseIf ReportFilters.Item(5) = "Sales Return" Then
                    SubSql = SubSql & " and vchtype=3 "
                ElseIf ReportFilters.Item(5) = "Purchase Quotation" Then
                    SubSql = SubSql & " and vchtype=27 "
                ElseIf ReportFilters.Item(5) = "Purchase Order" Then
                    SubSql = SubSql & " and vchtype=13 "
                ElseIf ReportFilters.Item(5) = "Purchase" Then
                    SubSql = SubSql & " and vchtype=2 "
                ElseIf ReportFilters.Item(5) = "Purchase Return" Then
                    SubSql = SubSql & " and vchtype=10 "
                ElseIf ReportFilters.Item(5) = "Delivery Note" Then
                    SubSql = SubSql & " and vchtype=11 "
                ElseIf ReportFilters.Item(5) = "Material Receipt Note" Then
                    SubSql = SubSql & " and vchtype=4 "
                End If
                Dim rst1 As New ADODB.Recordset
                rst1 = QueryExecutor.RunSqlQueryReturn(SubSql, 1)
                Do Until rst1.EOF = True
                    ' Slots 0 to 9 are cleared before each narration record; the rows below
                    ' rewrite their own leading slots from the cursor.
                    ReportFields(0) = ""
                    ReportFields(1) = ""
                    ReportFields(2) = ""
                    ReportFields(3) = ""
                    ReportFields(4) = ""
                    ReportFields(5) = ""
                    ReportFields(6) = ""
                    ReportFields(7) = ""
                    ReportFields(8) = ""
                    ReportFields(9) = ""
                    If IsDBNull(rst1.Fields("narration1").Value) = False AndAlso rst1.Fields("narration1").Value <> "" Then
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ctrPA = 3
                        If ReportFilters.Item(8) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        If ReportFilters.Item(6) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        ' Narration text goes into the Item Name slot, after the same leading
                        ' blanks the detail rows use.
                        ReportFields(ctrPA) = CStr(rst1.Fields("narration1").Value)
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                        End If
                        SerList = New ListViewItem(ReportFields)
                        SerList.ForeColor = Color.Chocolate()
                        MastList.Items.Add(SerList)
                        ' The buffer is cleared again, so the second narration row starts with the
                        ' same blank layout as the first.
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ReportFields(3) = ""
                        ReportFields(4) = ""
                        ReportFields(5) = ""
                        ReportFields(6) = ""
                        ReportFields(7) = ""
                        ReportFields(8) = ""
                        ReportFields(9) = ""
                        ReportFields(0) = ""
                        ReportFields(1) = ""
                        ReportFields(2) = ""
                        ctrPA = 3
                        If ReportFilters.Item(8) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        If ReportFilters.Item(6) = "Y" Then
                            ReportFields(ctrPA) = " "
                            ctrPA = ctrPA + 1
                        End If
                        ' narration2 goes into the same slot on its own chocolate row. When it is
                        ' empty, the row shows blank under a non-empty first line.
                        ReportFields(ctrPA) = CStr(rst1.Fields("narration2").Value)
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        ReportFields(ctrPA) = ""
                        ctrPA = ctrPA + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                            ReportFields(ctrPA) = ""
                            ctrPA = ctrPA + 1
                        End If
                        SerList = New ListViewItem(ReportFields)
                        SerList.ForeColor = Color.Chocolate()
                        MastList.Items.Add(SerList)
                    End If
                    rst1.MoveNext()
                Loop
            End If
            ' The advance happens after the narration check, so the narration follows the detail
            ' rows of the voucher's first line.
            rstInvoice1.MoveNext()
        Loop
        ' The closing steps run only when the whole result has been read. Both class flags are
        ' left True, the progress bar is hidden, and DoEvents lets the form repaint before
        ' returning.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub
    End Sub
#End Region
End Class
