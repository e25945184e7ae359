' Fills a ListView with a sales, purchase or return register chosen by NewMasterType and the
' positional ReportFilters list. It first fixes the voucher-type condition, the sign and the
' series filters. It then adds grid columns and builds one SQL statement, optionally unioned with
' cancelled vouchers. Each result row becomes a string array fld, added as one ListView row.
' Column creation, SQL fields and the Srno cursor over fld are parallel sequences, so a change to
' one must be mirrored in the others. Totals build up in the caller's Throw_Total_Footer, and
' ReportReload with ReportState.reportAbort lets a repeat call stop a running load.
Option Strict OFF
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class AccRepModule
    Inherits Object
	
	''' <summary>
	''' ReportFilters is read purely by position and compared with exact strings such as "Y", "N",
	''' "ONE" or "--All Series--", so every index from 0 through 27 must be present in the expected
	''' order; ArrayList.Item throws for a missing index. Index 5 is the series name, 6 and 7 the
	''' from and to dates passed through CDate, 0 to 4 the account and type scope, and most higher
	''' indexes are Y/N switches for optional column groups. ReportReload and Throw_Total_Footer are
	''' ByRef because this method sets the first and replaces the second, and the caller sees both
	''' changes.
	''' </summary>
	Public Sub loadAccountRegister(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef NewMasterType As String)
		
		' Re-entry guard. The first call sets ReportReload to True before doing any work, so a
		' later call made while the refresh box is checked lands here and, instead of loading,
		' raises ReportState.reportAbort, which the row loop of a load in progress tests on every
		' record. Application.DoEvents lets queued UI messages run before returning. When the box
		' is unchecked the guard is skipped and a fresh load starts whatever ReportReload holds;
		' this method itself only ever sets ReportReload to True.
		If RefreshReport.Checked = True And ReportReload = True Then
			ReportState.tmpentercnt = True
			ReportState.reportAbort = True
			PrgressBar.Visible = False
			Application.DoEvents()
			Exit Sub
		End If
		
		' Marks that a load has begun; together with a checked RefreshReport this sends the next
		' call down the abort path above instead of starting another load.
		ReportReload = True
		
		Dim SQLFilter, SeriesFilter, ReportTitle As String
		Dim ItemSearchCode As Double
		Dim SQLReport As String
		Dim RsReport As ADODB.Recordset
		Dim StoreSalesAmount, StoreTaxAmount As Double
		Dim StoreSalesAccount, StoreTaxAccount, TaxAccountFilter As String
		Dim HdrOtherAmt As Double
		Dim HdrRows As Integer
		Dim AmtSign As Integer
		Dim AmtSignSql As String
		' VchCodeCheck holds the previous record's voucher code; the row loop compares each record
		' with it to tell a voucher's first line from its continuation lines, which decides both
		' header cells and once-per-voucher footer totals.
		Dim VchCodeCheck As Long
		Dim Currentseries As Long
		' Srno is the write cursor into fld. It is reset to 0 for every record and raised after
		' every cell, so at any point it equals the index of the next grid column to fill; as a
		' Double it is converted implicitly when used as an array index.
		Dim Srno As Double

        Dim ShowParty As Boolean
        Dim ShowShip As Boolean

        ' DrCrDiffer is recomputed on every header row and decides whether the Bill Amount cell
        ' and its footer use GrandTotal negated or as stored.
        Dim DrCrDiffer As Boolean

        ' Defaults for the case-specific values set below. With AmtSign 1 and an empty AmtSignSql,
        ' amounts keep their stored sign both in SQL and in VB arithmetic; only the Purchase
        ' Return and Sales branches flip them. TaxAccountFilter stays empty unless NewMasterType
        ' is one of the four register names, and the query later appends it directly after
        ' t2.vchtype.
        TaxAccountFilter = ""
        SQLFilter = ""
        SeriesFilter = ""
        ReportTitle = ""
        AmtSignSql = ""
        AmtSign = 1
        HdrRows = 0

        ' Item 15 picks the party columns by exact text: "Billing Parties Only" shows only billing
        ' details, "Shipping Parties Only" only shipping details, and any other value, including
        ' an empty string, shows both. ShowParty and ShowShip later gate the grid columns, the SQL
        ' fields and the row cells alike.
        Select Case ReportFilters.Item(15)
            Case "Billing Parties Only"
                ShowParty = True
            Case "Shipping Parties Only"
                ShowShip = True
            Case Else
                ShowParty = True
                ShowShip = True
        End Select

        ' Each register branch builds two copies of the series filter: SQLFilter uses the t2 alias
        ' for the main Tran2 query, SeriesFilter is unaliased for the cancelled-voucher part that
        ' reads tran1 directly, and both stay empty for "--All Series--". TaxAccountFilter is the
        ' vchtype condition, HdrRows is the master type later passed to MasterName2Code for the
        ' type filter, and the number given to MasterSeriesName2Code matches the code in
        ' TaxAccountFilter. Example: a Purchase Return register for a named series gets
        ' TaxAccountFilter " = 10 " and SQLFilter " and t2.seriescode = " followed by that series'
        ' code.
        If NewMasterType = "PurchaseReturnRegister" Then
            If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  " 'SalesType
            If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  " 'SalesType
            TaxAccountFilter = " = 10 "
            ReportTitle = "Purchase Return "
            ' AmtSignSql is SQL text spliced after each sum() and after t2.v145, so
            ' "sum(gst1.taxamt)* -1" negates the summed value inside the database; AmtSign does
            ' the same job for arithmetic done in VB on the row values. Only this branch and the
            ' Sales branch make them negative.
            AmtSignSql = "* -1 "
            AmtSign = -1
            HdrRows = 14
            ' The series configuration is loaded even when item 5 is "--All Series--". It is
            ' consulted below only for the settlement columns of a named series, and it is loaded
            ' again when optional fields are requested for a named series.
            _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10), "", 0)
        ElseIf NewMasterType = "SalesRegister" Then
            ' Item 23 "N" restricts the register to the single code 9; any other value widens both
            ' series filters and TaxAccountFilter to the pair 9 and 3, looking the series name up
            ' under each code. Example: with item 23 "Y" and a named series, SQLFilter becomes "
            ' and t2.seriescode in ( a,b ) " where a and b are what MasterSeriesName2Code returns
            ' for that name under 9 and under 3.
            If ReportFilters.Item(23) = "N" Then
                If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "  " 'SalesType
                If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "  " 'SalesType
                TaxAccountFilter = " = 9 "
            Else
                If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3) & "  )  " 'SalesType
                If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3) & "  )  " 'SalesType
                TaxAccountFilter = " in ( 9,3 )"
            End If
            ReportTitle = "Sales "
            AmtSignSql = "* -1 "
            AmtSign = -1
            HdrRows = 13
            _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9), "", 0)
        ElseIf NewMasterType = "SalesReturnRegister" Then
            If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3) & "  " 'SalesType
            If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3) & "  " 'SalesType
            TaxAccountFilter = " = 3 "
            ReportTitle = "Sales Return "
            HdrRows = 13
            _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 3), "", 0)
        ElseIf NewMasterType = "PurchaseRegister" Then
            ' Mirrors the Sales branch: item 23 "N" keeps code 2 only, while any other value also
            ' admits 10. The sign stays positive here, whereas the Purchase Return branch above
            ' negates.
            If ReportFilters.Item(23) = "N" Then
                If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  " 'SalesType
                If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  " 'SalesType
                TaxAccountFilter = " = 2 "
            Else
                If ReportFilters.Item(5) <> "--All Series--" Then SQLFilter = " and t2.seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  )  " 'SalesType
                If ReportFilters.Item(5) <> "--All Series--" Then SeriesFilter = " and seriescode  in ( " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "," & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 10) & "  )  " 'SalesType
                TaxAccountFilter = " in ( 2,10 )"
            End If
            HdrRows = 14
            ReportTitle = "Purchase "
            _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2), "", 0)
        End If

        ' ReportTitle ends in a space, so the heading reads, for example, "Sales Register"; an
        ' unrecognised NewMasterType leaves the heading as just "Register".
        LableHading.Text = ReportTitle & "Register"

        'CLEAR DATA IN GRID.
        MastList.Items.Clear()
        ' Columns are cleared as well as items because the column set depends on the filters and
        ' is rebuilt from scratch below. LoadDosColumns receives the header and footer labels and
        ' the footer array here, and is called a second time once the new columns exist.
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadDosColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' A branch restriction other than "ALL" is appended to both series filters, so the main
        ' query and the cancelled-voucher part select the same series set; FilterString supplies
        ' the IN list built from ReportState.ReportBranchName.
        If ReportState.ReportBranchName <> "ALL" Then
            SQLFilter = SQLFilter & " and t2.seriescode in (" & FilterString(ReportState.ReportBranchName, False) & " ) "
            SeriesFilter = SeriesFilter & " and seriescode in ( " & FilterString(ReportState.ReportBranchName, False) & " ) "
        End If

        ItemSearchCode = CDbl("99999999999.99")
        Dim TotatCol As Integer
        TotatCol = 0

        ' From here on, the order of the Columns.Add calls defines the cell positions that the row
        ' loop fills through fld and Srno. Every conditional column added below has a matching
        ' step there, guarded by the same filter, that either writes a value or advances Srno.
        ' Adding, removing or reordering a column therefore needs the same change in the row loop
        ' and, when the value comes from SQL, in the select list and the UNION part.
        MastList.Columns.Add("Date", 100, System.Windows.Forms.HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, System.Windows.Forms.HorizontalAlignment.Center)
        If ReportFilters.Item(23) = "Y" Then MastList.Columns.Add("Vchtype", 100, System.Windows.Forms.HorizontalAlignment.Center)
        ' Billing columns: the name always, then city and state for item 20, tax number for item 9
        ' with its caption chosen by company tax type, and mobile for item 10. The shipping block
        ' below repeats the same pattern, and the row loop mirrors both step for step in the
        ' header branch and the blanking branch.
        If ShowParty = True Then

            MastList.Columns.Add("Billing Party Name", 230, System.Windows.Forms.HorizontalAlignment.Left)

            If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("Billing Party City", 100, System.Windows.Forms.HorizontalAlignment.Left)
            If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("Billing Party State", 100, System.Windows.Forms.HorizontalAlignment.Left)

            ' Only the caption differs between GST and VAT companies; both are driven by item 9,
            ' and the SQL below selects mm1.t10 or mm1.t7 on the same Comp_GSTType test.
            If ReportState.Comp_GSTType <> "VAT" Then
                If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Billing Party GST No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
            Else
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("Billing Party TRN/TIN No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
                End If
            End If

            If ReportFilters.Item(10) = "Y" Then MastList.Columns.Add("Billing Party Mobile No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
        End If
        If ShowShip = True Then

            MastList.Columns.Add("Shipping Party Name", 230, System.Windows.Forms.HorizontalAlignment.Left)

            If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("Shipping City", 100, System.Windows.Forms.HorizontalAlignment.Left)
            If ReportFilters.Item(20) = "Y" Then MastList.Columns.Add("Shipping State", 100, System.Windows.Forms.HorizontalAlignment.Left)

            If ReportState.Comp_GSTType <> "VAT" Then
                If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Shipping GST No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
            Else
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("Shipping TRN/TIN No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
                End If
            End If

            If ReportFilters.Item(10) = "Y" Then MastList.Columns.Add("Shipping Mobile No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
        End If

        ' The contact column sits after the party blocks and before the type column, the same
        ' position at which the row loop writes the master name of Tran1.ContactCode.
        If ReportFilters.Item(27) = "Y" Then
            MastList.Columns.Add("Contact Master", 100, System.Windows.Forms.HorizontalAlignment.Left)
        End If

        ' The type caption is prefixed with ReportTitle, for example "Purchase Return Type"; its
        ' cell shows SalePurType, the master name of t2.V81 for Tran2 lines or of tran1.V3 for
        ' cancelled vouchers.
        If ReportFilters.Item(21) = "Y" Then MastList.Columns.Add(ReportTitle & "Type", 150, System.Windows.Forms.HorizontalAlignment.Left)

        ' For a Pakistan company with the tax breakup on (item 11 "Y"), Bill Amount is not placed
        ' here but as the last column of the tax block; with the breakup off, or for any other
        ' country, it goes here. The row loop applies exactly this test both when filling and when
        ' blanking the cell.
        If ReportState.Comp_Country = "Pakistan" Then
            If ReportFilters.Item(11) = "N" Then MastList.Columns.Add("Bill Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Bill Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
        End If

        ' Material Centre is filled on every row, not only on a voucher's first line, because it
        ' comes from each Tran2 line's mastercode2.
        If ReportFilters.Item(22) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, System.Windows.Forms.HorizontalAlignment.Left)
        End If

        ' Item 12 adds per-line item columns; with it off the query keeps only srno 1 of each
        ' voucher, giving one row per voucher. List price needs item 18, and the discount and
        ' markup columns need item 19 plus the matching inventory setting, the same condition the
        ' row loop tests before writing those cells.
        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters.Item(18) = "Y" Then MastList.Columns.Add("List Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters.Item(19) = "Y" Then
                If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then MastList.Columns.Add("Comp. Discount", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then MastList.Columns.Add("Comp. Markup", 100, System.Windows.Forms.HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Rate", 100, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Item Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)
        End If


        ' Tax breakup layouts: Pakistan adds four columns ending with Bill Amount; other non-India
        ' countries add taxable, VAT, import tax, optional cess and additional cess, and other
        ' amount; India adds taxable, IGST, CGST, SGST or UTGST, the optional cess pair, and other
        ' amount. The cess columns appear when either the company flag or the GST info setting is
        ' on. The row loop fills these cells only on a voucher's header rows, in this same order.
        If ReportFilters.Item(11) = "Y" Then
            If ReportState.Comp_Country = "Pakistan" Then
                MastList.Columns.Add("Taxable Amt", 140, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Amt", 120, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Bill Amount", 150, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportState.Comp_Country <> "India" Then
                MastList.Columns.Add("Taxable Amt", 140, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("VAT Amt", 120, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Import Tax", 120, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportState.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then MastList.Columns.Add("Cess Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If ReportState.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then MastList.Columns.Add("Acess Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Taxable Amount", 100, System.Windows.Forms.HorizontalAlignment.Right)

                MastList.Columns.Add("IGST Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)

                MastList.Columns.Add("CGST Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ' Union-territory companies see UTGST in place of SGST; either way the cell is
                ' filled from TotalSgstAmt.
                If ReportState.Comp_UTState = True Then
                    MastList.Columns.Add("UTGST Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If (ReportState.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True) Then MastList.Columns.Add("Cess Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                If (ReportState.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True) Then MastList.Columns.Add("Acess Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
            End If
        End If
        ' ColChar records which of the thirteen settlement columns exist, in fixed order: cash,
        ' cards 1 to 10, cheque, and amount debited to the party. The row loop reads only the
        ' settlement fields whose ColChar slot is set, and CcounterIni holds a count used to skip
        ' these cells on continuation rows.
        Dim ColChar(13) As Boolean
        Dim CcounterIni As Integer
        CcounterIni = 0


        ' Item 13 adds four account columns, captioned with ReportTitle such as "Sales Acc." and
        ' "Sales Amt.", filled from two per-voucher lookups of Tran2 lines made in the row loop.
        If ReportFilters.Item(13) = "Y" Then
            MastList.Columns.Add(ReportTitle & "Acc.", 200, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add(ReportTitle & "Amt.", 120, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Acc.", 200, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Amt.", 120, System.Windows.Forms.HorizontalAlignment.Right)
        End If

        ' Item 26 adds settlement columns, one per tender; their values come from the Settlement
        ' table left-joined on the voucher code.
        If ReportFilters.Item(26) = "Y" Then
            ' With "--All Series--" no single series configuration applies, so all thirteen
            ' settlement columns are shown with fixed captions and every ColChar slot is set.
            If ReportFilters.Item(5) = "--All Series--" Then
                MastList.Columns.Add("Cash Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(0) = True
                MastList.Columns.Add("Card1 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(1) = True
                MastList.Columns.Add("Card2 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(2) = True
                MastList.Columns.Add("Card3 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(3) = True
                MastList.Columns.Add("Card4 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(4) = True
                MastList.Columns.Add("Card5 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(5) = True
                MastList.Columns.Add("Card6 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(6) = True
                MastList.Columns.Add("Card7 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(7) = True
                MastList.Columns.Add("Card8 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(8) = True
                MastList.Columns.Add("Card9 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(9) = True
                MastList.Columns.Add("Card10 Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(10) = True
                MastList.Columns.Add("Cheque Amt", 138, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(11) = True
                MastList.Columns.Add("Amt Dr to Party", 139, System.Windows.Forms.HorizontalAlignment.Right)
                ColChar(12) = True
                CcounterIni = 12
            Else
                ' For a named series, each tender enabled in its settlement configuration adds one
                ' column, captioned with the configured caption or, when that caption is empty,
                ' with the name of the tender's account from MasterCode2Name. Each added column
                ' sets its ColChar slot and raises CcounterIni by one. Example: only cash and card
                ' 2 enabled gives two columns, ColChar(0) and ColChar(2) set, and CcounterIni 2.
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCash = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(0) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard1 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(1) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard2 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(2) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard3 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(3) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard4 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(4) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard5 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(5) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard6 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(6) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard7 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(7) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard8 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(8) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard9 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(9) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard10 = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(10) = True
                    CcounterIni = CcounterIni + 1
                End If
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCheque = True Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    ColChar(11) = True
                    CcounterIni = CcounterIni + 1
                End If
                ' The party column has no caption setting, so it always reads "Amt Dr to Party"
                ' and sets ColChar(12).
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableSettlementPartyAccount Then
                    MastList.Columns.Add("Amt Dr to Party", 138, System.Windows.Forms.HorizontalAlignment.Right)
                    ColChar(12) = True
                    CcounterIni = CcounterIni + 1
                End If
            End If
        End If

        ' User name and entry time come from CheckList subqueries that the select list adds under
        ' the same item 24 test.
        If ReportFilters.Item(24) = "Y" Then
            MastList.Columns.Add("User Name", 120, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date Time", 120, System.Windows.Forms.HorizontalAlignment.Left)
        End If

        ' staticstring gathers every plain column the select list mentions beyond the fixed
        ' group-by list, so the GROUP BY stays valid once the gstsummary sums are present. It
        ' starts as a space and every addition begins with a comma, so it can be appended straight
        ' after the fixed list.
        Dim staticstring As String
        ' The twenty flags and their captions are locals that start as False and Nothing, so an
        ' optional field stays off unless one of the branches below turns it on.
        Dim OptFld1, OptFld2, OptFld3, OptFld4, OptFld5, OptFld6, OptFld7, OptFld8, OptFld9, OptFld10 As Boolean
        Dim OptFld11, OptFld12, OptFld13, OptFld14, OptFld15, OptFld16, OptFld17, OptFld18, OptFld19, OptFld20 As Boolean
        Dim OptFld11Caption, OptFld12Caption, OptFld13Caption, OptFld14Caption, OptFld15Caption, OptFld16Caption As String
        Dim OptFld17Caption, OptFld18Caption, OptFld19Caption, OptFld20Caption As String
        Dim OptFld1Caption, OptFld2Caption, OptFld3Caption, OptFld4Caption, OptFld5Caption, OptFld6Caption, OptFld7Caption, OptFld8Caption, OptFld9Caption, OptFld10Caption As String
        staticstring = " "
        ' Item 14 adds up to twenty optional-field columns. With all series they are all shown
        ' under placeholder captions; for a named series the configuration is reloaded with
        ' "OptionalWindow" and only the first OptFld fields are shown, captioned from that
        ' configuration.
        If ReportFilters.Item(14) = "Y" Then
            If ReportFilters.Item(5) = "--All Series--" Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
                OptFld17 = True
                OptFld18 = True
                OptFld19 = True
                OptFld20 = True

                ' Placeholder captions Op1 to Op20 are used because with all series there is no
                ' single configuration to take real captions from; the data still comes from
                ' vch1.op1 to vch1.op20.
                OptFld1Caption = "Op1"
                OptFld2Caption = "Op2"
                OptFld3Caption = "Op3"
                OptFld4Caption = "Op4"
                OptFld5Caption = "Op5"
                OptFld6Caption = "Op6"
                OptFld7Caption = "Op7"
                OptFld8Caption = "Op8"
                OptFld9Caption = "Op9"
                OptFld10Caption = "Op10"
                OptFld11Caption = "Op11"
                OptFld12Caption = "Op12"
                OptFld13Caption = "Op13"
                OptFld14Caption = "Op14"
                OptFld15Caption = "Op15"
                OptFld16Caption = "Op16"
                OptFld17Caption = "Op17"
                OptFld18Caption = "Op18"
                OptFld19Caption = "Op19"
                OptFld20Caption = "Op20"
            Else
                ' This lookup passes 9 to MasterSeriesName2Code whatever NewMasterType is, and its
                ' result replaces _voucherSeriesConfig; the settlement settings read from the
                ' earlier configuration have already been turned into columns by this point.
                _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 9), "OptionalWindow", 0)

                ' OptFld acts as a count: a value n enables fields 1 to n. Any value outside 1 to
                ' 20, including 0, matches no branch and leaves every optional field off, so no
                ' optional columns or SQL fields are added. Example: OptFld 3 enables OptFld1,
                ' OptFld2 and OptFld3.
                If _voucherSeriesConfig.OptFld = 1 Then
                    OptFld1 = True
                ElseIf _voucherSeriesConfig.OptFld = 2 Then
                    OptFld1 = True
                    OptFld2 = True
                ElseIf _voucherSeriesConfig.OptFld = 3 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                ElseIf _voucherSeriesConfig.OptFld = 4 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                ElseIf _voucherSeriesConfig.OptFld = 5 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                ElseIf _voucherSeriesConfig.OptFld = 6 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                ElseIf _voucherSeriesConfig.OptFld = 7 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                ElseIf _voucherSeriesConfig.OptFld = 8 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                ElseIf _voucherSeriesConfig.OptFld = 9 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                ElseIf _voucherSeriesConfig.OptFld = 10 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                ElseIf _voucherSeriesConfig.OptFld = 11 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                ElseIf _voucherSeriesConfig.OptFld = 12 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                ElseIf _voucherSeriesConfig.OptFld = 13 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                ElseIf _voucherSeriesConfig.OptFld = 14 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                ElseIf _voucherSeriesConfig.OptFld = 15 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                ElseIf _voucherSeriesConfig.OptFld = 16 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                    OptFld16 = True
                ElseIf _voucherSeriesConfig.OptFld = 17 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                    OptFld16 = True
                    OptFld17 = True
                ElseIf _voucherSeriesConfig.OptFld = 18 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                    OptFld16 = True
                    OptFld17 = True
                    OptFld18 = True
                ElseIf _voucherSeriesConfig.OptFld = 19 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                    OptFld16 = True
                    OptFld17 = True
                    OptFld18 = True
                    OptFld19 = True
                ElseIf _voucherSeriesConfig.OptFld = 20 Then
                    OptFld1 = True
                    OptFld2 = True
                    OptFld3 = True
                    OptFld4 = True
                    OptFld5 = True
                    OptFld6 = True
                    OptFld7 = True
                    OptFld8 = True
                    OptFld9 = True
                    OptFld10 = True
                    OptFld11 = True
                    OptFld12 = True
                    OptFld13 = True
                    OptFld14 = True
                    OptFld15 = True
                    OptFld16 = True
                    OptFld17 = True
                    OptFld18 = True
                    OptFld19 = True
                    OptFld20 = True
                End If

                ' Captions come from the zero-based udtMasterOptionalFld array, so field n reads
                ' index n-1; only enabled fields are read, so the array only has to cover the
                ' first OptFld entries.
                If OptFld1 = True Then OptFld1Caption = _voucherSeriesConfig.udtMasterOptionalFld(0).Caption
                If OptFld2 = True Then OptFld2Caption = _voucherSeriesConfig.udtMasterOptionalFld(1).Caption
                If OptFld3 = True Then OptFld3Caption = _voucherSeriesConfig.udtMasterOptionalFld(2).Caption
                If OptFld4 = True Then OptFld4Caption = _voucherSeriesConfig.udtMasterOptionalFld(3).Caption
                If OptFld5 = True Then OptFld5Caption = _voucherSeriesConfig.udtMasterOptionalFld(4).Caption
                If OptFld6 = True Then OptFld6Caption = _voucherSeriesConfig.udtMasterOptionalFld(5).Caption
                If OptFld7 = True Then OptFld7Caption = _voucherSeriesConfig.udtMasterOptionalFld(6).Caption
                If OptFld8 = True Then OptFld8Caption = _voucherSeriesConfig.udtMasterOptionalFld(7).Caption
                If OptFld9 = True Then OptFld9Caption = _voucherSeriesConfig.udtMasterOptionalFld(8).Caption
                If OptFld10 = True Then OptFld10Caption = _voucherSeriesConfig.udtMasterOptionalFld(9).Caption
                If OptFld11 = True Then OptFld11Caption = _voucherSeriesConfig.udtMasterOptionalFld(10).Caption
                If OptFld12 = True Then OptFld12Caption = _voucherSeriesConfig.udtMasterOptionalFld(11).Caption
                If OptFld13 = True Then OptFld13Caption = _voucherSeriesConfig.udtMasterOptionalFld(12).Caption
                If OptFld14 = True Then OptFld14Caption = _voucherSeriesConfig.udtMasterOptionalFld(13).Caption
                If OptFld15 = True Then OptFld15Caption = _voucherSeriesConfig.udtMasterOptionalFld(14).Caption
                If OptFld16 = True Then OptFld16Caption = _voucherSeriesConfig.udtMasterOptionalFld(15).Caption
                If OptFld17 = True Then OptFld17Caption = _voucherSeriesConfig.udtMasterOptionalFld(16).Caption
                If OptFld18 = True Then OptFld18Caption = _voucherSeriesConfig.udtMasterOptionalFld(17).Caption
                If OptFld19 = True Then OptFld19Caption = _voucherSeriesConfig.udtMasterOptionalFld(18).Caption
                If OptFld20 = True Then OptFld20Caption = _voucherSeriesConfig.udtMasterOptionalFld(19).Caption
            End If

            ' Each enabled field adds its column and appends vch1.OpN to staticstring for the
            ' GROUP BY, while the select list below reads the same field under the alias opfN that
            ' the row loop looks up. All three sequences use the same field numbers in the same
            ' order.
            If OptFld1 = True Then
                MastList.Columns.Add(OptFld1Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op1 "
            End If
            If OptFld2 = True Then
                MastList.Columns.Add(OptFld2Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op2 "
            End If
            If OptFld3 = True Then
                MastList.Columns.Add(OptFld3Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op3 "
            End If
            If OptFld4 = True Then
                MastList.Columns.Add(OptFld4Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op4 "
            End If
            If OptFld5 = True Then
                MastList.Columns.Add(OptFld5Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op5 "
            End If
            If OptFld6 = True Then
                MastList.Columns.Add(OptFld6Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op6 "
            End If
            If OptFld7 = True Then
                MastList.Columns.Add(OptFld7Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op7 "
            End If
            If OptFld8 = True Then
                MastList.Columns.Add(OptFld8Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op8 "
            End If
            If OptFld9 = True Then
                MastList.Columns.Add(OptFld9Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op9 "
            End If
            If OptFld10 = True Then
                MastList.Columns.Add(OptFld10Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op10 "
            End If
            If OptFld11 = True Then
                MastList.Columns.Add(OptFld11Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op11 "
            End If
            If OptFld12 = True Then
                MastList.Columns.Add(OptFld12Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op12 "
            End If
            If OptFld13 = True Then
                MastList.Columns.Add(OptFld13Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op13 "
            End If
            If OptFld14 = True Then
                MastList.Columns.Add(OptFld14Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op14 "
            End If
            If OptFld15 = True Then
                MastList.Columns.Add(OptFld15Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op15 "
            End If
            If OptFld16 = True Then
                MastList.Columns.Add(OptFld16Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op16 "
            End If
            If OptFld17 = True Then
                MastList.Columns.Add(OptFld17Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op17 "
            End If
            If OptFld18 = True Then
                MastList.Columns.Add(OptFld18Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op18 "
            End If
            If OptFld19 = True Then
                MastList.Columns.Add(OptFld19Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op19 "
            End If
            If OptFld20 = True Then
                MastList.Columns.Add(OptFld20Caption, 100, System.Windows.Forms.HorizontalAlignment.Left)
                staticstring &= ",vch1.Op20 "
            End If

        End If
        SetGridTable(MastList)
        ' ListView columns are only displayed in Details view; GridLines and FullRowSelect make
        ' each register row read and select as a single line.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        SetOrigFrm(NewMasterType, MastList)
        Dim fld(0 To 80) As String
        ' VchTypeField is the IN list for t2.trantype. Item 25 "Y" widens it from 1 to 1,1001 and,
        ' further down, also drops the approval condition and colours rows by approval state
        ' instead.
        Dim VchTypeField As String = "1"

        If ReportFilters.Item(25) = "Y" Then
            VchTypeField = "1,1001"
        End If

        ' Called again now that the columns exist; the header label texts are set right after.
        LoadDosColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header text follows the account scope in item 0, and the same five values choose the
        ' account condition in both parts of the query. Any other value leaves Lbl_Header2
        ' unchanged here and adds no account condition.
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
        ' Type scope: "ONE" shows the name in item 4, anything else shows All; the same test adds
        ' the t1.v3 condition to the query.
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header3.Text = ReportTitle & "Type : " & ReportFilters.Item(4)
        Else
            Lbl_Header3.Text = ReportTitle & "Type : All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
        ' When the company's date type equals DateFormatTag the dates go through ShDsp, otherwise
        ' the fixed dd-MM-yyyy format is used; the row loop formats each voucher date with the
        ' same test. CDate throws if item 6 or 7 cannot be read as a date.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & ShDsp(CDate(ReportFilters.Item(6))) & " To : " & ShDsp(CDate(ReportFilters.Item(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
        End If

        ' The statement takes the shape select * from (select * from (grouped Tran2 query) as vv2
        ' [union all cancelled-voucher query]) as v order by .... CCVch is 0 for Tran2 rows and 1
        ' for the cancelled part, and vchaproval and vchaproval1 carry t1.v40 and
        ' t1.ApprovalStatus for the colouring done when each row is added.
        SQLReport = " select * from (select * from ( select t2.dated,t2.vchno,t2.vchcode,t2.srno, 0 as CCVch,t2.vchtype, t1.v40   as vchaproval, t1.ApprovalStatus   as vchaproval1"
        ' GrandTotal is read per voucher by a scalar subquery on tran1, so every line of a voucher
        ' carries the same bill amount; the row loop adds it to the footer only once per voucher.
        SQLReport = SQLReport & ",(select amount   from tran1 where vchcode=t2.vchcode) as GrandTotal"
        ' seriescode1 is the series name, while the numeric seriescode is kept for the row tag.
        SQLReport = SQLReport & ",t2.seriescode,(select    name from master1  where  code=t2.seriescode) as seriescode1"
        ' Item 8 names the master1 column used as the party's display name;
        ' QuoteRegisterColumnName brackets it so the value is read as a single identifier.
        SQLReport = SQLReport & ",t2.V80,(select    " & QuoteRegisterColumnName(ReportFilters.Item(8)) & " from master1   where  code = t2.V80) as AccountName "
        If ReportFilters.Item(12) = "Y" Then
            SQLReport = SQLReport & ",t2.mastercode1,(select name from master1 where code=t2.mastercode1) as ItemName"
            ' Only the quantity is multiplied by AmtSignSql; price (t2.v2), item amount (t2.v151)
            ' and the two net amounts come back as stored. These plain columns also go into
            ' staticstring because they are not aggregated.
            SQLReport = SQLReport & ",t2.v145 " & AmtSignSql & "  as qty,t2.v2 as price,t2.v151 as itemamt,t2.v43 as netamount,t2.v45 as netamount1"
            staticstring = staticstring & ",t2.mastercode1,t2.v145,t2.v2,t2.v43,t2.v45,t2.v151"
        End If
        If ReportFilters.Item(22) = "Y" Then
            ' The material centre is the master name of t2.mastercode2, which also joins the
            ' group-by list.
            SQLReport = SQLReport & ",t2.mastercode2,(select Name from master1 where code =t2.mastercode2) as MaterialCentre"
            staticstring = staticstring & ",t2.mastercode2"
        End If
        If ReportFilters.Item(20) = "Y" Then
            ' City and state names are resolved from the billing party row mm1, joined on t2.v80,
            ' whose v18 and v19 hold master codes; mm1.v18 and mm1.v19 therefore join the group-by
            ' list.
            SQLReport = SQLReport & ",(select  name from master1  where code = mm1.v18) as CityName  "
            SQLReport = SQLReport & ",(select  name from master1   where code  = mm1.v19) as StateName "
            staticstring = staticstring & ",mm1.v18,mm1.v19"
        End If

        If ReportFilters.Item(21) = "Y" Then
            ' SalePurType is the master name of t2.V81; t2.V81 itself is added to the group-by
            ' list.
            SQLReport = SQLReport & ",t2.V81,(select name from master1   where  code = t2.V81) as SalePurType "
            staticstring = staticstring & ",t2.V81"
        End If

        If ReportState.Comp_GSTType <> "VAT" Then
            ' The group-by entry for the tax-number column is added whether or not item 9 selects
            ' it, keyed on the same Comp_GSTType test as the column caption.
            If ReportFilters.Item(9) = "Y" Then SQLReport = SQLReport & ",mm1.t10   as GstNo"
            staticstring = staticstring & ",mm1.t10"
        Else
            If ReportFilters.Item(9) = "Y" Then SQLReport = SQLReport & ",mm1.t7    as GstNo"
            staticstring = staticstring & ",mm1.t7"
        End If
        If ReportFilters.Item(10) = "Y" Then
            SQLReport = SQLReport & ", mm1.t18 as MobileNo"
            staticstring = staticstring & ",mm1.t18"
        End If

        ' gstsummary is left-joined per voucher, so each sum() collapses every gstsummary row
        ' joined to a grouped line, and AmtSignSql then applies the register's sign. Example: in a
        ' Sales register, two joined rows with taxamt 1000 and 500 give TotalTaxableAmt -1500. The
        ' row loop reads these sums for the tax cells and for StoreTotalTaxableAmt.
        If ReportFilters.Item(11) = "Y" Then
            SQLReport = SQLReport & ",  sum(gst1.taxamt)" & AmtSignSql & "   as TotalTaxableAmt "
            SQLReport = SQLReport & ",  sum(gst1.igstamt)" & AmtSignSql & "   as TotalIgstAmt "
            SQLReport = SQLReport & ",  sum(gst1.cgstamt)" & AmtSignSql & "   as TotalCgstAmt  "
            SQLReport = SQLReport & ",  sum(gst1.sgstamt)" & AmtSignSql & "   as TotalSgstAmt "
            SQLReport = SQLReport & ",  sum(gst1.surchargeamt)" & AmtSignSql & "  as TotalCessAmt "
            SQLReport = SQLReport & ",  sum(gst1.acessamt)" & AmtSignSql & "   as TotalAcessAmt "
        End If
        ' Shipping details come from BillSettlement joined on vchcode; the state is stored as a
        ' master code and resolved to a name here. The same b1 columns are added to the GROUP BY
        ' when ShowShip is set.
        If ShowShip = True Then
            SQLReport = SQLReport & "   ,b1.PartyName  AS PartyBillShip"
            SQLReport = SQLReport & "       ,b1.Add1  AS add1BillShip"
            SQLReport = SQLReport & "       ,b1.Add2  AS add2BillShip"
            SQLReport = SQLReport & "      ,b1.Add3  AS add3BillShip"
            SQLReport = SQLReport & "      ,b1.Add4  AS add4BillShip"
            SQLReport = SQLReport & "      ,( select  Name FROM            Master1 WHERE        Code = b1.StateName ) AS statenameBillShip"
            SQLReport = SQLReport & "       ,b1.StateCode             AS statecodeBillShip"
            SQLReport = SQLReport & "       ,b1.MobileNo  AS mobilenoBillShip"
            SQLReport = SQLReport & "      ,b1.EmailID  AS emailidBillShip"
            SQLReport = SQLReport & "      ,b1.ITPAN  AS itpanBillShip"
            SQLReport = SQLReport & "     , b1.GSTTIN AS gsttinBillShip"
            SQLReport = SQLReport & "      ,b1.AadharNo  AS aadharnoBillShip"
        End If

        If ReportFilters.Item(19) = "Y" Then
            ' Discount parts come from DiscountMarkup (dis), matched per line on ItemSrno, and
            ' markup parts from t2.v22 to t2.v26; disfields and markfields are master1.v1 of the
            ' codes in t2.v82 and t2.v83, which the row loop uses as the number of parts to show.
            SQLReport = SQLReport & ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,dis.DiscountAmount1,dis.DiscountAmount2,dis.DiscountAmount3,dis.DiscountAmount4,dis.DiscountAmount5 "
            SQLReport = SQLReport & ",t2.v82,(select v1 from master1 where code = t2.v82) as disfields"
            SQLReport = SQLReport & ",t2.v83,(select v1 from master1 where code = t2.v83) as markfields"
            staticstring = staticstring & ",t2.v22,t2.v23,t2.v24,t2.v25,t2.v26,dis.DiscountAmount1,dis.DiscountAmount2,dis.DiscountAmount3,dis.DiscountAmount4,dis.DiscountAmount5,t2.v82,t2.v83"
        End If

        ' OtherAmt5 sums v3 over the voucher's Tran2 lines with trantype 2, and contact is
        ' Tran1.ContactCode; both are scalar subqueries and so need no group-by entry of their
        ' own.
        SQLReport = SQLReport & ",(select sum(t3.v3) from tran2 as t3 where t3.vchcode=t2.vchcode  and t3.trantype=2) as OtherAmt5 ,(select ContactCode from Tran1 t1 where t1.vchcode = t2.vchcode  ) as contact "
        If ReportFilters.Item(24) = "Y" Then
            ' top 1 keeps each subquery scalar when CheckList has several matching rows, so a
            ' single user name and entry date are returned per voucher.
            SQLReport = SQLReport & ",(select top 1 UserName from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as uname"
            SQLReport = SQLReport & ",(select top 1 EntryDate from CheckList where Vchcode = t2.vchcode and method=1 and Type=2 and TranMastType=t2.vchtype) as EntryDate1"
        End If

        If ReportFilters.Item(14) = "Y" Then
            ' The aliases opf1 to opf20 are the names the row loop reads, and each is selected
            ' only when its OptFld flag is set, matching the optional columns added above.
            If OptFld1 = True Then SQLReport = SQLReport & ",vch1.op1  as  opf1"
            If OptFld2 = True Then SQLReport = SQLReport & ",vch1.op2  as   opf2"
            If OptFld3 = True Then SQLReport = SQLReport & ",vch1.op3  as   opf3"
            If OptFld4 = True Then SQLReport = SQLReport & ",vch1.op4  as  opf4"
            If OptFld5 = True Then SQLReport = SQLReport & ",vch1.op5  as  opf5"
            If OptFld6 = True Then SQLReport = SQLReport & ",vch1.op6  as   opf6"
            If OptFld7 = True Then SQLReport = SQLReport & ",vch1.op7  as  opf7"
            If OptFld8 = True Then SQLReport = SQLReport & ",vch1.op8  as  opf8"
            If OptFld9 = True Then SQLReport = SQLReport & ",vch1.op9  as   opf9"
            If OptFld10 = True Then SQLReport = SQLReport & ",vch1.op10  as  opf10"
            If OptFld11 = True Then SQLReport = SQLReport & ",vch1.op11 as   opf11"
            If OptFld12 = True Then SQLReport = SQLReport & ",vch1.op12 as   opf12"
            If OptFld13 = True Then SQLReport = SQLReport & ",vch1.op13 as   opf13"
            If OptFld14 = True Then SQLReport = SQLReport & ",vch1.op14  as  opf14"
            If OptFld15 = True Then SQLReport = SQLReport & ",vch1.op15  as   opf15"
            If OptFld16 = True Then SQLReport = SQLReport & ",vch1.op16  as  opf16"
            If OptFld17 = True Then SQLReport = SQLReport & ",vch1.op17  as  opf17"
            If OptFld18 = True Then SQLReport = SQLReport & ",vch1.op18  as  opf18"
            If OptFld19 = True Then SQLReport = SQLReport & ",vch1.op19  as  opf19"
            If OptFld20 = True Then SQLReport = SQLReport & ",vch1.op20  as  opf20"
        End If

        If ReportFilters.Item(26) = "Y" Then
            ' Settlement amounts are aliased with a _1 suffix, the names the row loop reads;
            ' setl.vchcode and each plain amount column also go into staticstring for the GROUP
            ' BY.
            SQLReport = SQLReport & ",setl.cashamt as cashamt_1,setl.card1amt as card1amt_1,setl.card2amt as card2amt_1,setl.card3amt as card3amt_1,setl.card4amt as card4amt_1,setl.card5amt as card5amt_1,setl.card6amt as card6amt_1,setl.card7amt as card7amt_1,setl.card8amt as card8amt_1,setl.card9amt as card9amt_1,setl.card10amt as card10amt_1,setl.chequeamt as chequeamt_1,setl.partyamt  as partyamt_1"
            staticstring = staticstring & ",setl.vchcode,setl.cashamt,setl.card1amt,setl.card2amt,setl.card3amt,setl.card4amt,setl.card5amt,setl.card6amt,setl.card7amt,setl.card8amt,setl.card9amt,setl.card10amt,setl.chequeamt,setl.partyamt"
        End If

        ' Every side table is left-joined, so a Tran2 line is kept even when a side table has no
        ' matching row, and the missing fields arrive as NULL, which the row loop checks with
        ' IsDBNull before use. The joins are nested in one pair of parentheses per join.
        SQLReport = SQLReport & "  FROM            (((((((Tran2 as t2"
        SQLReport = SQLReport & "   left join Tran1 as t1 on t1.vchcode = t2.vchcode)"
        SQLReport = SQLReport & "   left join BillSettlement as b1 on b1.vchcode = t2.vchcode)  "
        SQLReport = SQLReport & "   left join VchOtherInfo as vch1 on vch1.vchcode = t2.vchcode) "
        SQLReport = SQLReport & "   left join gstsummary as gst1 on gst1.vchcode = t2.vchcode) "
        SQLReport = SQLReport & "   left join master1 as mm1 on mm1.code = t2.v80) "
        SQLReport = SQLReport & "   left join Settlement as setl on setl.vchcode = t2.vchcode) "
        ' DiscountMarkup is matched per item line through ItemSrno = srno, whereas every other
        ' join matches on the voucher code alone.
        SQLReport = SQLReport & "  left join DiscountMarkup as dis on dis.vchcode =  t2.vchcode and dis.ItemSrno = t2.srno)"

        SQLReport = SQLReport & " where t2.trantype in (" & VchTypeField & ") "
        ' Both date bounds are inclusive and go through SqlFormatter.FormatDate, the same
        ' formatting used in the cancelled part, so both halves cover the same range.
        SQLReport = SQLReport & " and t2.dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters.Item(6)), 0, False) & "  and t2.dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters.Item(7)), 0, False) & "  "
        ' With item 25 "N" a voucher is kept only if ApprovalStatus is 0 or V40 is non-zero; with
        ' "Y" no approval condition applies and the otherwise excluded vouchers are coloured when
        ' added to the grid.
        If ReportFilters.Item(25) = "N" Then SQLReport = SQLReport & "  and ((t1.ApprovalStatus = 0) OR (t1.V40 <> 0)) "
        ' TaxAccountFilter follows t2.vchtype with nothing in between, which is why each of its
        ' values starts with " = " or " in ", and the series filter comes right after it.
        SQLReport = SQLReport & "  and t2.vchtype" & TaxAccountFilter & SQLFilter & "  " 'SalesType
        ' Account scope: ONE resolves the name in item 2 with master type 2, GROUP takes every
        ' master whose parentgrp is in the list GroupFilterString builds from item 1, followed
        ' directly by -1, SELECTED uses ReportState.TempSelectedAccount verbatim as an IN list,
        ' CATEGORY looks item 2 up with type 101 in mastercategory, and ALL adds nothing. The
        ' cancelled part repeats the same choices on tran1.V1.
        If ReportFilters.Item(0) = "ONE" Then
            SQLReport = SQLReport & " and t2.V80 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "ALL" Then
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            SQLReport = SQLReport & " and t2.V80 in ( select code from master1 where parentgrp in (" & GroupFilterString(ReportFilters.Item(1), False) & "-1))"

        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            SQLReport = SQLReport & " and t2.V80 in (" & ReportState.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            SQLReport = SQLReport & " and t2.V80 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
        End If
        If ReportFilters.Item(3) = "ONE" Then
            ' Filtering by a single type looks item 4 up with HdrRows as the master type (14 for
            ' the two purchase registers, 13 for the two sales registers) and matches it against
            ' Tran1.v3.
            SQLReport = SQLReport & " and t1.v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), HdrRows, 0) & ") " 'SalesType
        End If
        ' Without item details only the srno 1 line of each voucher is returned, so every voucher
        ' appears once.
        If ReportFilters.Item(12) = "N" Then SQLReport = SQLReport & " and t2.srno = 1"
        ' The fixed group-by list covers the always-selected plain columns; the conditional ones
        ' arrive through the ShowShip block and staticstring. Grouping is what lets the gstsummary
        ' sums collapse the joined tax rows.
        SQLReport = SQLReport & "  group by t2.dated,t2.vchno,t2.vchcode,t2.srno,t2.VchType,t1.v40,t1.ApprovalStatus,t2.SeriesCode,t2.v80,ContactCode"
        If ShowShip = True Then
            SQLReport = SQLReport & "  ,b1.partyname,  b1.Add1 , b1.Add2 , b1.Add3 , b1.Add4, b1.StateName,b1.MobileNo,b1.EmailID,  b1.ITPAN , b1.GSTTIN , b1.AadharNo ,b1.StateCode "
        End If
        SQLReport = SQLReport & staticstring
        SQLReport = SQLReport & "  ) as vv2 "
        ' Item 17 appends cancelled vouchers from tran1 as header-only rows with CCVch 1 and srno
        ' 0. UNION ALL pairs columns by position, so each conditional block below has to supply a
        ' constant or lookup at the same position and under the same condition as its counterpart
        ' in the first select; any change to one select needs the same change here.
        If ReportFilters.Item(17) = "Y" Then
            SQLReport = SQLReport & " union all "
            ' Cancelled rows have no Tran2 lines, so srno and GrandTotal are 0, and the party
            ' name, city, state, type, tax number and mobile are looked up from tran1.V1 and
            ' tran1.V3 instead of through joins.
            SQLReport = SQLReport & " select dated,vchno,vchcode,0 as srno , 1 as CCVch,vchtype , v40 as vchaproval,ApprovalStatus as vchaproval1"
            SQLReport = SQLReport & ",0 as GrandTotal"
            SQLReport = SQLReport & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran1.seriescode) as seriescode1"
            ' The account name uses the same bracketed column name from item 8 as the first
            ' select, read here through the m1 alias.
            SQLReport = SQLReport & ",V1,(select top 1 m1." & QuoteRegisterColumnName(ReportFilters.Item(8)) & " from master1 as m1 where m1.code = tran1.V1) as AccountName "
            If ReportFilters.Item(12) = "Y" Then
                SQLReport = SQLReport & ",0 as mastercode1,'' as ItemName"
                SQLReport = SQLReport & ",0  as qty ,0 as price,0 as itemamt,0 as netamount,0 as netamount1"
            End If
            If ReportFilters.Item(22) = "Y" Then SQLReport = SQLReport & ",0 as mastercode2,'' as MaterialCentre"

            ' City and state are resolved in two steps from the party master of tran1.V1, since
            ' tran1 is not joined to master1 in this part.
            If ReportFilters.Item(20) = "Y" Then SQLReport = SQLReport & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V18 from master1 as m1 where m1.code = tran1.V1)) as CityName  "
            If ReportFilters.Item(20) = "Y" Then SQLReport = SQLReport & ",(select top 1 m1.name from master1 as m1 where m1.code in (select top 1 m1.V19 from master1 as m1 where m1.code = tran1.V1)) as StateName "

            If ReportFilters.Item(21) = "Y" Then SQLReport = SQLReport & ",V3,(select top 1 m1.name from master1 as m1 where m1.code = tran1.V3) as SalePurType "


            If ReportState.Comp_GSTType <> "VAT" Then
                If ReportFilters.Item(9) = "Y" Then SQLReport = SQLReport & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            Else
                If ReportFilters.Item(9) = "Y" Then SQLReport = SQLReport & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran1.V1) as GstNo"
            End If

            If ReportFilters.Item(10) = "Y" Then SQLReport = SQLReport & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran1.V1) as MobileNo"

            If ReportFilters.Item(11) = "Y" Then
                ' Constant zeros stand in for the tax sums because a cancelled voucher has no
                ' Tran2 lines to sum over.
                SQLReport = SQLReport & ",0 as TotalTaxableAmt "
                SQLReport = SQLReport & ",0 as TotalIgstAmt "
                SQLReport = SQLReport & ",0 as TotalCgstAmt  "
                SQLReport = SQLReport & ",0 as TotalSgstAmt "
                SQLReport = SQLReport & ",0 as TotalCessAmt "
                SQLReport = SQLReport & ",0 as TotalAcessAmt "
            End If
            If ShowShip = True Then
                SQLReport = SQLReport & " ,'' as PartyBillShip ,'' as add1BillShip ,'' as add2BillShip ,'' as add3BillShip ,'' as add4BillShip ,'' as statenameBillShip ,"
                SQLReport = SQLReport & " '' as statecodeBillShip ,'' as mobilenoBillShip ,'' as emailidBillShip ,'' as itpanBillShip ,'' as gsttinBillShip ,'' as aadharnoBillShip  "
            End If
            If ReportFilters.Item(19) = "Y" Then
                SQLReport = SQLReport & ",0 as v22,0 as v23,0 as v24,0 as v25,0 as v26,0 as  DiscountAmount1,0 as DiscountAmount2,0 as DiscountAmount3,0 as DiscountAmount4,0 as DiscountAmount5 "
                SQLReport = SQLReport & ",0 as v82,'' as disfields"
                SQLReport = SQLReport & ",0 as v83,'' as markfields"
            End If

            SQLReport = SQLReport & ",0 as OtherAmt5"

            If ReportFilters.Item(24) = "Y" Then
                SQLReport = SQLReport & ",(select top 1 UserName from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as uname"
                SQLReport = SQLReport & ",(select top 1 EntryDate from CheckList where Vchcode=tran1.vchcode and method=1 and Type=2 and TranMastType=tran1.vchtype) as EntryDate1"
            End If

            If ReportFilters.Item(14) = "Y" Then
                If OptFld1 = True Then SQLReport = SQLReport & ",'' as opf1"
                If OptFld2 = True Then SQLReport = SQLReport & ",'' as opf2"
                If OptFld3 = True Then SQLReport = SQLReport & ",'' as opf3"
                If OptFld4 = True Then SQLReport = SQLReport & ",'' as opf4"
                If OptFld5 = True Then SQLReport = SQLReport & ",'' as opf5"
                If OptFld6 = True Then SQLReport = SQLReport & ",'' as opf6"
                If OptFld7 = True Then SQLReport = SQLReport & ",'' as opf7"
                If OptFld8 = True Then SQLReport = SQLReport & ",'' as opf8"
                If OptFld9 = True Then SQLReport = SQLReport & ",'' as opf9"
                If OptFld10 = True Then SQLReport = SQLReport & ",'' as opf10"
                If OptFld11 = True Then SQLReport = SQLReport & ",'' as opf11"
                If OptFld12 = True Then SQLReport = SQLReport & ",'' as opf12"
                If OptFld13 = True Then SQLReport = SQLReport & ",'' as opf13"
                If OptFld14 = True Then SQLReport = SQLReport & ",'' as opf14"
                If OptFld15 = True Then SQLReport = SQLReport & ",'' as opf15"
                If OptFld16 = True Then SQLReport = SQLReport & ",'' as opf16"
                If OptFld17 = True Then SQLReport = SQLReport & ",'' as opf17"
                If OptFld18 = True Then SQLReport = SQLReport & ",'' as opf18"
                If OptFld19 = True Then SQLReport = SQLReport & ",'' as opf19"
                If OptFld20 = True Then SQLReport = SQLReport & ",'' as opf20"
            End If
            SQLReport = SQLReport & ", 0 as contact"

            If ReportFilters.Item(26) = "Y" Then
                ' With these zeros, cancelled rows leave every settlement cell empty, since the
                ' row loop writes no settlement amount that is zero.
                SQLReport = SQLReport & ", 0 as cashamt_1, 0 as card1amt_1, 0 as card2amt_1, 0 as card3amt_1, 0 as card4amt_1, 0 as card5amt_1, 0 as card6amt_1, 0 as card7amt_1, 0 as card8amt_1, 0 as card9amt_1, 0 as card10amt_1, 0 as chequeamt_1, 0 as partyamt_1  "
            End If

            ' Only vouchers with Cancelled <> 0 are taken here; the vchtype condition reuses
            ' TaxAccountFilter and the series restriction uses the unaliased SeriesFilter, with
            ' the same approval and date conditions as the first select.
            SQLReport = SQLReport & " from tran1 where  vchtype" & TaxAccountFilter & " and Cancelled<>0 " 'SalesType 
            If ReportFilters.Item(25) = "N" Then SQLReport = SQLReport & "  and (ApprovalStatus = 0 or v40 <> 0) "
            SQLReport = SQLReport & " and dated >= " & SqlFormatter.FormatDate(CDate(ReportFilters.Item(6)), 0, False) & "  and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters.Item(7)), 0, False) & SeriesFilter & "  " 'SalesType
            If ReportFilters.Item(0) = "ONE" Then
                SQLReport = SQLReport & " and V1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
            ElseIf ReportFilters.Item(0) = "ALL" Then
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                SQLReport = SQLReport & " and V1 in ( select code from master1 where parentgrp in (" & GroupFilterString(ReportFilters.Item(1), False) & "-1))"

            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                SQLReport = SQLReport & " and V1 in (" & ReportState.TempSelectedAccount & ")"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                SQLReport = SQLReport & " and V1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
            End If
            If ReportFilters.Item(3) = "ONE" Then
                ' The type filter uses the same HdrRows master type as the first select, matched
                ' against tran1.v3.
                SQLReport = SQLReport & " and v3 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), HdrRows, 0) & ") " 'SalesType
            End If
        End If
        ' Ordering by date, voucher number, voucher code, type and srno keeps a voucher's lines
        ' adjacent with its first line on top. The row loop depends on this: header cells and
        ' once-per-voucher totals are produced when vchcode differs from the previous row's.
        SQLReport = SQLReport & " ) as v order by dated,vchno,vchcode,vchtype,srno "
        RsReport = New ADODB.Recordset
        ' The whole report comes back as one recordset; its RecordCount drives both the empty
        ' check and the progress bar.
        RsReport = AppGlobals.BalanceRecalculator.RunSqlQueryReturn(SQLReport, 1)

        ' ProgressCounter is not declared in this method; it is reset to 1 here and raised once
        ' per record.
        ProgressCounter = 1
        Dim OrderItemRs As ADODB.Recordset
        Dim StoreTotalTaxableAmt As Double
        Dim CCVchBoolean As Boolean
        Dim Sqlitemsrl As String
        Dim strQuery As String
        ' The per-voucher accumulators start empty and are reset again each time the voucher code
        ' changes.
        strQuery = ""
        OrderItemRs = New ADODB.Recordset
        StoreSalesAccount = ""
        StoreSalesAmount = 0
        StoreTaxAccount = ""
        StoreTaxAmount = 0
        HdrOtherAmt = 0
        StoreTotalTaxableAmt = 0
        ' Sentinels for the previous voucher and series, so the first record counts as a new
        ' voucher unless its vchcode equals this value; for example a first vchcode of 501 differs
        ' and takes the first-line path.
        VchCodeCheck = -99999999999999
        Currentseries = -99999999999999
        CCVchBoolean = False
        Sqlitemsrl = ""
        ' BeginUpdate suspends repainting while rows are added; both the abort exit inside the
        ' loop and the normal end call EndUpdate to resume it.
        MastList.BeginUpdate()
        If RsReport.RecordCount > 0 Then
            Do While Not RsReport.EOF
                ' The abort flag is checked before each record. This method sets it to True in its
                ' guard and at its end and never clears it, so it has to be False on entry for any
                ' row to load.
                If ReportState.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                ' Progress is the share of records reached: with 200 records the 50th sets 50 /
                ' 200 * 100 = 25, and the last sets 100. The Double result is converted implicitly
                ' to the bar's integer Value.
                PrgressBar.Value = (ProgressCounter / RsReport.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1

                ' fld has 81 slots, 0 to 80, and is cleared for every record, so no cell carries
                ' over from the previous row; a layout wider than 81 columns cannot be filled.
                For iCtr As Integer = 0 To 80
                    fld(iCtr) = ""
                Next
                Sqlitemsrl = ""
                CCVchBoolean = False
                ' CCVchBoolean decides whether this row gets header cells: date, number, party,
                ' bill amount, tax, accounts, settlement and user. Item 16 "Y" fills them on every
                ' line; otherwise only the first line of each voucher does. Example: voucher 501
                ' with lines srno 1, 2 and 3 under item 16 "N" gives one full row and two rows
                ' carrying only the per-line cells.
                If ReportFilters.Item(16) = "Y" Then
                    CCVchBoolean = True
                ElseIf VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                    CCVchBoolean = True
                ElseIf VchCodeCheck = RsReport.Fields.Item("Vchcode").Value Then
                    CCVchBoolean = False
                End If
                ' On the first line of a new voucher the per-voucher values are reset and
                ' recomputed; later lines of the same voucher reuse them, which is how repeated
                ' header rows under item 16 show the same account figures.
                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then

                    StoreSalesAccount = ""
                    StoreSalesAmount = 0
                    StoreTaxAccount = ""
                    StoreTaxAmount = 0
                    HdrOtherAmt = 0
                    StoreTotalTaxableAmt = 0

                    ' StoreTotalTaxableAmt adds the taxable amount and every tax sum (IGST, CGST,
                    ' SGST, cess, additional cess), each already signed by AmtSignSql, with NULL
                    ' parts counting as zero. It is computed only when the voucher's first line is
                    ' srno 1, so cancelled rows (srno 0) keep 0. Example in a Sales register:
                    ' taxable 1000, CGST 90 and SGST 90 arrive as -1000, -90 and -90, giving
                    ' -1180.
                    If ReportFilters.Item(11) = "Y" And RsReport.Fields.Item("Srno").Value = 1 Then
                        If Not IsDBNull(RsReport.Fields.Item("TotalTaxableAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalTaxableAmt").Value)
                        If Not IsDBNull(RsReport.Fields.Item("TotalIgstAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalIgstAmt").Value)
                        If Not IsDBNull(RsReport.Fields.Item("TotalCgstAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalCgstAmt").Value)
                        If Not IsDBNull(RsReport.Fields.Item("TotalSgstAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalSgstAmt").Value)
                        If Not IsDBNull(RsReport.Fields.Item("TotalCessAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalCessAmt").Value)

                        If Not IsDBNull(RsReport.Fields.Item("TotalAcessAmt").Value) Then StoreTotalTaxableAmt += CDbl(RsReport.Fields.Item("TotalAcessAmt").Value)

                    End If
                    ' With item 13, two extra queries per voucher total the voucher's trantype 0
                    ' Tran2 lines posted to accounts whose parent group is 123 and 118
                    ' respectively. Amounts are summed across all returned accounts, while the
                    ' shown account name is the one on the last row read. Example: accounts with
                    ' 500 and 300 give StoreSalesAmount 800 and the name of whichever came last.
                    ' These lookups run only when the voucher's first line is srno 1.
                    If ReportFilters.Item(13) = "Y" And RsReport.Fields.Item("Srno").Value = 1 Then

                        If Not IsDBNull(RsReport.Fields.Item("OtherAmt5").Value) Then HdrOtherAmt = NumberToWords.FormatAmount2(RsReport.Fields.Item("OtherAmt5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                        strQuery = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & RsReport.Fields.Item("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =123)  group by mastercode1"
                        OrderItemRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)


                        ' An empty result leaves the account name empty and the amount 0, which
                        ' still produce cells for this voucher.
                        If OrderItemRs.RecordCount > 0 Then

                            Do While Not OrderItemRs.EOF
                                If Not IsDBNull(OrderItemRs.Fields("salesaccount").Value) Then StoreSalesAccount = OrderItemRs.Fields("salesaccount").Value
                                If Not IsDBNull(OrderItemRs.Fields("salesamt").Value) Then StoreSalesAmount = StoreSalesAmount + OrderItemRs.Fields("salesamt").Value
                                OrderItemRs.MoveNext()
                            Loop

                        End If

                        strQuery = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & RsReport.Fields.Item("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        OrderItemRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)
                        If OrderItemRs.RecordCount > 0 Then
                            Do While Not OrderItemRs.EOF
                                If Not IsDBNull(OrderItemRs.Fields("taxaccount").Value) Then StoreTaxAccount = OrderItemRs.Fields("taxaccount").Value
                                If Not IsDBNull(OrderItemRs.Fields("taxamount").Value) Then StoreTaxAmount = StoreTaxAmount + OrderItemRs.Fields("taxamount").Value
                                OrderItemRs.MoveNext()
                            Loop
                        End If
                    End If
                End If

                'Checking here if we have to show only first record.
                Srno = 0
                ' Header branch: cells are written in exactly the order the columns were added. A
                ' NULL field leaves the cell empty, but Srno still advances so every later cell
                ' stays under its own column.
                If CCVchBoolean = True Then

                    ' Same date-format test as the From and To heading, applied to each voucher's
                    ' date.
                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        fld(Srno) = ShDsp(CDate(RsReport.Fields.Item("dated").Value))
                    Else
                        fld(Srno) = Format(RsReport.Fields.Item("dated").Value, "dd-MM-yyyy")
                    End If
                    Srno = Srno + 1
                    fld(Srno) = Trim(RsReport.Fields.Item("vchno").Value)
                    Srno = Srno + 1
                    If ReportFilters.Item(23) = "Y" Then
                        ' The Vchtype cell takes whatever Vchtype2ShortName returns for the row's
                        ' vchtype; the column exists only when item 23 is "Y".
                        fld(Srno) = AppGlobals.MasterData.Vchtype2ShortName(RsReport.Fields.Item("vchtype").Value)
                        Srno = Srno + 1
                    End If

                    If ShowParty = True Then
                        If Not IsDBNull(RsReport.Fields.Item("AccountName").Value) Then fld(Srno) = RsReport.Fields.Item("AccountName").Value
                        Srno = Srno + 1
                        If ReportFilters.Item(20) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("CityName").Value) Then fld(Srno) = RsReport.Fields.Item("CityName").Value
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("StateName").Value) Then fld(Srno) = RsReport.Fields.Item("StateName").Value
                            Srno = Srno + 1
                        End If
                        ' GstNo holds mm1.t10 or mm1.t7 depending on the company tax type, as
                        ' chosen in the select list.
                        If ReportFilters.Item(9) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("GstNo").Value) Then fld(Srno) = RsReport.Fields.Item("GstNo").Value
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("MobileNo").Value) Then fld(Srno) = RsReport.Fields.Item("MobileNo").Value
                            Srno = Srno + 1
                        End If
                    End If

                    ' Shipping cells read the BillSettlement fields, except the city, which reuses
                    ' CityName from the billing party lookup; the steps match the shipping columns
                    ' added above.
                    If ShowShip = True Then
                        If Not IsDBNull(RsReport.Fields.Item("PartyBillShip").Value) Then fld(Srno) = RsReport.Fields.Item("PartyBillShip").Value
                        Srno = Srno + 1
                        If ReportFilters.Item(20) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("CityName").Value) Then fld(Srno) = RsReport.Fields.Item("CityName").Value
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("statenameBillShip").Value) Then fld(Srno) = RsReport.Fields.Item("statenameBillShip").Value
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("gsttinBillShip").Value) Then fld(Srno) = RsReport.Fields.Item("gsttinBillShip").Value
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            If Not IsDBNull(RsReport.Fields.Item("mobilenoBillShip").Value) Then fld(Srno) = RsReport.Fields.Item("mobilenoBillShip").Value
                            Srno = Srno + 1
                        End If

                    End If

                    If ReportFilters.Item(27) = "Y" Then
                        ' The contact cell is the master name of Tran1.ContactCode; cancelled rows
                        ' carry contact 0, which is passed to MasterCode2Name as well.
                        If Not IsDBNull(RsReport.Fields.Item("contact").Value) Then fld(Srno) = AppGlobals.MasterData.MasterCode2Name(RsReport.Fields.Item("contact").Value)
                        Srno = Srno + 1
                    End If

                    If ReportFilters.Item(21) = "Y" Then
                        If Not IsDBNull(RsReport.Fields.Item("SalePurType").Value) Then fld(Srno) = RsReport.Fields.Item("SalePurType").Value
                        Srno = Srno + 1
                    End If

                    ' Bill Amount sign: DrCrDiffer is False only when the row's vchtype is neither
                    ' 3 nor 10 and the register is Purchase or Sales; in every other case
                    ' GrandTotal is negated. Example: a SalesRegister with item 23 "Y" shows a
                    ' vchtype 9 row as stored and a vchtype 3 row negated, while a
                    ' SalesReturnRegister negates every row. The footer takes the value only on a
                    ' voucher's first row, so multi-line vouchers count once.
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters.Item(11) = "N" Then
                            ' Same sign rule as the non-Pakistan branch below; here the cell
                            ' exists only when item 11 is "N", matching the column test.
                            If Not CBool(RsReport.Fields.Item("vchtype").Value = 3 Or RsReport.Fields.Item("vchtype").Value = 10) AndAlso (NewMasterType = "PurchaseRegister" Or NewMasterType = "SalesRegister") Then
                                DrCrDiffer = False
                            Else
                                DrCrDiffer = True
                            End If
                            
                            If DrCrDiffer = True Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    ' Footer cells are strings. An empty one is set to "0" before
                                    ' adding because, with Option Strict Off, the + converts the
                                    ' string to Double and an empty string cannot be converted;
                                    ' the sum is then formatted back with FormatAmount2.
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            Else
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                        End If
                    Else
                        If Not CBool(RsReport.Fields.Item("vchtype").Value = 3 Or RsReport.Fields.Item("vchtype").Value = 10) AndAlso (NewMasterType = "PurchaseRegister" Or NewMasterType = "SalesRegister") Then
                            DrCrDiffer = False
                        Else
                            DrCrDiffer = True
                        End If

                        If DrCrDiffer = True Then
                            fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        Else
                            fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        Srno = Srno + 1
                    End If

                Else

                  
                    ' Continuation rows blank the same header positions in the same order and
                    ' under the same conditions, including the Pakistan Bill Amount test, so the
                    ' per-line cells that follow land under the right columns.
                    fld(Srno) = ""
                    Srno = Srno + 1
                    fld(Srno) = ""
                    Srno = Srno + 1
                    If ReportFilters.Item(23) = "Y" Then
                        fld(Srno) = ""
                        Srno = Srno + 1
                    End If
                    If ShowParty = True Then
                        fld(Srno) = ""
                        Srno = Srno + 1

                        If ReportFilters.Item(20) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                    End If
                    

                    If ShowShip = True Then
                        fld(Srno) = ""
                        Srno = Srno + 1
                        If ReportFilters.Item(20) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                    End If
                    If ReportFilters.Item(27) = "Y" Then
                        fld(Srno) = ""
                        Srno = Srno + 1
                    End If
                    If ReportFilters.Item(21) = "Y" Then
                        fld(Srno) = ""
                        Srno = Srno + 1
                    End If
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters.Item(11) = "N" Then
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                    Else
                        fld(Srno) = ""
                        Srno = Srno + 1
                    End If
                End If
                
                If ReportFilters.Item(22) = "Y" Then
                    If Not IsDBNull(RsReport.Fields.Item("MaterialCentre").Value) Then fld(Srno) = RsReport.Fields.Item("MaterialCentre").Value
                    Srno = Srno + 1
                End If


                ' Item cells are written on every line. The quantity footer is added for every
                ' line without a voucher check, since each line has its own quantity; cancelled
                ' rows contribute 0.
                If ReportFilters.Item(12) = "Y" Then
                    fld(Srno) = CType(RsReport.Fields.Item("ItemName").Value, String)
                    Srno = Srno + 1

                    fld(Srno) = numFldProcess(RsReport.Fields.Item("qty").Value, AppGlobals.InventorySettings.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("qty").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Srno = Srno + 1
                    If ReportFilters.Item(18) = "Y" Then
                        fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("price").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Srno = Srno + 1
                    End If
                    ' The discount text joins the first n discount amounts with " + ", where n is
                    ' disfields: disfields 2 with amounts 5 and 3 gives "5 + 3". A value outside 1
                    ' to 5, or an empty disfields, leaves the cell empty, and a NULL disfields
                    ' leaves it as cleared. Srno advances in every case while the discount setting
                    ' is on.
                    If ReportFilters.Item(19) = "Y" Then
                        If AppGlobals.InventorySettings.EnableItemWiseDiscount = True Then
                            If Not IsDBNull(RsReport.Fields.Item("disfields").Value) Then
                                fld(Srno) = ""
                                If Len(Trim(CStr(RsReport.Fields.Item("disfields").Value))) > 0 Then
                                    If RsReport.Fields.Item("disfields").Value = 1 Then fld(Srno) = RsReport.Fields.Item("DiscountAmount1").Value
                                    If RsReport.Fields.Item("disfields").Value = 2 Then fld(Srno) = RsReport.Fields.Item("DiscountAmount1").Value & " + " & RsReport.Fields.Item("DiscountAmount2").Value
                                    If RsReport.Fields.Item("disfields").Value = 3 Then fld(Srno) = RsReport.Fields.Item("DiscountAmount1").Value & " + " & RsReport.Fields.Item("DiscountAmount2").Value & " + " & RsReport.Fields.Item("DiscountAmount3").Value
                                    If RsReport.Fields.Item("disfields").Value = 4 Then fld(Srno) = RsReport.Fields.Item("DiscountAmount1").Value & " + " & RsReport.Fields.Item("DiscountAmount2").Value & " + " & RsReport.Fields.Item("DiscountAmount3").Value & " + " & RsReport.Fields.Item("DiscountAmount4").Value
                                    If RsReport.Fields.Item("disfields").Value = 5 Then fld(Srno) = RsReport.Fields.Item("DiscountAmount1").Value & " + " & RsReport.Fields.Item("DiscountAmount2").Value & " + " & RsReport.Fields.Item("DiscountAmount3").Value & " + " & RsReport.Fields.Item("DiscountAmount4").Value & " + " & RsReport.Fields.Item("DiscountAmount5").Value

                                Else
                                    fld(Srno) = ""
                                End If
                            End If
                            Srno = Srno + 1
                        End If
                        ' Markup follows the same rule, using markfields as the count and the
                        ' line's t2.v22 to t2.v26 as the parts.
                        If AppGlobals.InventorySettings.EnableItemWiseMarkup = True Then

                            If Not IsDBNull(RsReport.Fields.Item("markfields").Value) Then
                                fld(Srno) = ""
                                If Len(Trim(CStr(RsReport.Fields.Item("markfields").Value))) > 0 Then
                                    If RsReport.Fields.Item("markfields").Value = 1 Then fld(Srno) = RsReport.Fields.Item("v22").Value
                                    If RsReport.Fields.Item("markfields").Value = 2 Then fld(Srno) = RsReport.Fields.Item("v22").Value & " + " & RsReport.Fields.Item("v23").Value
                                    If RsReport.Fields.Item("markfields").Value = 3 Then fld(Srno) = RsReport.Fields.Item("v22").Value & " + " & RsReport.Fields.Item("v23").Value & " + " & RsReport.Fields.Item("v24").Value
                                    If RsReport.Fields.Item("markfields").Value = 4 Then fld(Srno) = RsReport.Fields.Item("v22").Value & " + " & RsReport.Fields.Item("v23").Value & " + " & RsReport.Fields.Item("v24").Value & " + " & RsReport.Fields.Item("v25").Value
                                    If RsReport.Fields.Item("markfields").Value = 5 Then fld(Srno) = RsReport.Fields.Item("v22").Value & " + " & RsReport.Fields.Item("v23").Value & " + " & RsReport.Fields.Item("v24").Value & " + " & RsReport.Fields.Item("v25").Value & " + " & RsReport.Fields.Item("v26").Value

                                Else
                                    fld(Srno) = ""
                                End If
                            End If
                            Srno = Srno + 1
                        End If

                    End If
                    ' The Rate column is filled from netamount (t2.v43) and Item Amount from
                    ' itemamt (t2.v151); the item amount footer, like the quantity footer, adds
                    ' every line.
                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("netamount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Srno = Srno + 1
                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("itemamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("itemamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Srno = Srno + 1
                End If

                ' Tax and account cells are written only on header rows, and each tax footer is
                ' added only on the voucher's first row.
                If CCVchBoolean = True Then
                    If ReportFilters.Item(11) = "Y" Then
                        ' Pakistan layout: Taxable Amt from TotalTaxableAmt, Tax Amt from
                        ' TotalSgstAmt, Other Amt computed below, and Bill Amount last, matching
                        ' the four columns added for item 11.
                        If ReportState.Comp_Country = "Pakistan" Then
                            If Not IsDBNull(RsReport.Fields.Item("TotalTaxableAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalSgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            Dim ActlTotalTaxableAmt As Double = 0
                            ' Other amount is computed from GrandTotal and StoreTotalTaxableAmt:
                            ' for vchtype 9 or 10 StoreTotalTaxableAmt times AmtSign is added, for
                            ' 2 or 3 it is subtracted, and for any other type the result stays 0.
                            ' Example in a Sales register: StoreTotalTaxableAmt -1180 and
                            ' GrandTotal -1200 give -1200 + (-1180 × -1) = -20.
                            If RsReport.Fields.Item("vchtype").Value = 9 Or RsReport.Fields.Item("vchtype").Value = 10 Then
                                ActlTotalTaxableAmt = CDbl(RsReport.Fields.Item("GrandTotal").Value) + (StoreTotalTaxableAmt * AmtSign)
                            ElseIf RsReport.Fields.Item("vchtype").Value = 2 Or RsReport.Fields.Item("vchtype").Value = 3 Then
                                ActlTotalTaxableAmt = CDbl(RsReport.Fields.Item("GrandTotal").Value) - (StoreTotalTaxableAmt * AmtSign)
                            End If
                            If ActlTotalTaxableAmt < 0 Then
                                ActlTotalTaxableAmt = ActlTotalTaxableAmt
                            End If
                            fld(Srno) = NumberToWords.FormatAmount2(ActlTotalTaxableAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                            If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + ActlTotalTaxableAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                            ' Bill Amount for a vchtype 3 row is multiplied by AmtSign, negating
                            ' it where AmtSign is -1 (Sales register) and leaving it as stored in
                            ' the Sales Return register; rows of other types are shown as stored.
                            If RsReport.Fields.Item("vchtype").Value = 3 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value * AmtSign, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value * AmtSign), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            Else
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("GrandTotal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("GrandTotal").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                        ElseIf ReportState.Comp_Country <> "India" Then

                            If Not IsDBNull(RsReport.Fields.Item("TotalTaxableAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalSgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalIgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalIgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1

                            If ReportState.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                If Not IsDBNull(RsReport.Fields.Item("TotalCessAmt").Value) Then
                                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalCessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                        Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalCessAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                                Srno = Srno + 1
                            End If

                            If ReportState.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                If Not IsDBNull(RsReport.Fields.Item("TotalAcessAmt").Value) Then
                                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalAcessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                        Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalAcessAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                                Srno = Srno + 1
                            End If

                            ' Declared with an initialiser inside the loop, so it restarts at 0
                            ' for every record and a vchtype outside 2, 3, 9 and 10 yields 0.
                            Dim ActlTotalTaxableAmt As Double = 0
                            If RsReport.Fields.Item("vchtype").Value = 9 Or RsReport.Fields.Item("vchtype").Value = 10 Then
                                ActlTotalTaxableAmt = CDbl(RsReport.Fields.Item("GrandTotal").Value) + (StoreTotalTaxableAmt * AmtSign)
                            ElseIf RsReport.Fields.Item("vchtype").Value = 2 Or RsReport.Fields.Item("vchtype").Value = 3 Then
                                ActlTotalTaxableAmt = CDbl(RsReport.Fields.Item("GrandTotal").Value) - (StoreTotalTaxableAmt * AmtSign)
                            End If
                            If ActlTotalTaxableAmt < 0 Then
                                ActlTotalTaxableAmt = ActlTotalTaxableAmt
                            End If
                            fld(Srno) = NumberToWords.FormatAmount2(ActlTotalTaxableAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                            If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + ActlTotalTaxableAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        Else
                            If Not IsDBNull(RsReport.Fields.Item("TotalTaxableAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalTaxableAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalTaxableAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalIgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalIgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalIgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalCgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalCgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalCgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If Not IsDBNull(RsReport.Fields.Item("TotalSgstAmt").Value) Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalSgstAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                    Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalSgstAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                            Srno = Srno + 1
                            If ReportState.Comp_EnableCess = True Or AppGlobals.GstInfoSettings.EnableCess = True Then
                                If Not IsDBNull(RsReport.Fields.Item("TotalCessAmt").Value) Then
                                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalCessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                        Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalCessAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                                Srno = Srno + 1
                            End If

                            If ReportState.Comp_EnableACess = True Or AppGlobals.GstInfoSettings.EnableAddCess = True Then
                                If Not IsDBNull(RsReport.Fields.Item("TotalAcessAmt").Value) Then
                                    fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields.Item("TotalAcessAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                        Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields.Item("TotalAcessAmt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                                Srno = Srno + 1
                            End If

                            Dim ActlTotalTaxableAmt1 As Double = 0
                            If RsReport.Fields.Item("vchtype").Value = 9 Or RsReport.Fields.Item("vchtype").Value = 10 Then
                                ActlTotalTaxableAmt1 = CDbl(RsReport.Fields.Item("GrandTotal").Value) + (StoreTotalTaxableAmt * AmtSign)
                            ElseIf RsReport.Fields.Item("vchtype").Value = 2 Or RsReport.Fields.Item("vchtype").Value = 3 Then
                                ActlTotalTaxableAmt1 = CDbl(RsReport.Fields.Item("GrandTotal").Value) - (StoreTotalTaxableAmt * AmtSign)
                            End If
                            If ActlTotalTaxableAmt1 < 0 Then
                                ActlTotalTaxableAmt1 = ActlTotalTaxableAmt1
                            End If
                            fld(Srno) = NumberToWords.FormatAmount2(ActlTotalTaxableAmt1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                            If VchCodeCheck <> RsReport.Fields.Item("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + ActlTotalTaxableAmt1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                    End If
                    ' Account cells come from the per-voucher lookups made on the first line.
                    ' These footers are added on every header row, without the voucher-change
                    ' check that the tax footers use.
                    If ReportFilters.Item(13) = "Y" Then
                        If Not IsDBNull(StoreSalesAccount) Then
                            fld(Srno) = StoreSalesAccount
                            Srno = Srno + 1
                        Else
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If Not IsDBNull(StoreSalesAmount) Then
                            fld(Srno) = NumberToWords.FormatAmount2(StoreSalesAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                            Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + StoreSalesAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Srno = Srno + 1
                        Else
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If Not IsDBNull(StoreTaxAccount) Then
                            fld(Srno) = StoreTaxAccount
                            Srno = Srno + 1
                        Else
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                        If Not IsDBNull(StoreTaxAmount) Then
                            ' The tax amount is negated only in the Purchase register; every other
                            ' register shows the summed v3 as stored.
                            If NewMasterType = "PurchaseRegister" Then
                                fld(Srno) = NumberToWords.FormatAmount2(StoreTaxAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) 'SalesType
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + StoreTaxAmount * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) 'SalesType
                            Else
                                fld(Srno) = NumberToWords.FormatAmount2(StoreTaxAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) 'SalesType
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + StoreTaxAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) 'SalesType
                            End If
                            Srno = Srno + 1
                        Else
                            fld(Srno) = ""
                            Srno = Srno + 1
                        End If
                    End If
                End If
                ' Settlement cells appear only on header rows. An amount is written and totalled
                ' only when it is not NULL and its formatted value is not zero; otherwise the cell
                ' stays empty. Srno advances for every existing column, so the ColChar flags have
                ' to match the columns added above. Example: cash 0 and card 1 250 leave the cash
                ' cell blank and add 250 to the card 1 footer.
                If CCVchBoolean = True Then
                    If ReportFilters.Item(26) = "Y" Then
                        If ColChar(0) = True Then
                            If Not IsDBNull(RsReport.Fields("cashamt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("cashamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("cashamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("cashamt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(1) = True Then
                            If Not IsDBNull(RsReport.Fields("card1amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card1amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card1amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card1amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(2) = True Then
                            If Not IsDBNull(RsReport.Fields("card2amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card2amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card2amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card2amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(3) = True Then
                            If Not IsDBNull(RsReport.Fields("card3amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card3amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card3amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card3amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(4) = True Then
                            If Not IsDBNull(RsReport.Fields("card4amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card4amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card4amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card4amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(5) = True Then
                            If Not IsDBNull(RsReport.Fields("card5amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card5amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card5amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card5amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(6) = True Then
                            If Not IsDBNull(RsReport.Fields("card6amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card6amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card6amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card6amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(7) = True Then
                            If Not IsDBNull(RsReport.Fields("card7amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card7amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card7amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card7amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(8) = True Then
                            If Not IsDBNull(RsReport.Fields("card8amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card8amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card8amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card8amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(9) = True Then
                            If Not IsDBNull(RsReport.Fields("card9amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card9amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card9amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card9amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(10) = True Then
                            If Not IsDBNull(RsReport.Fields("card10amt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("card10amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("card10amt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("card10amt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(11) = True Then
                            If Not IsDBNull(RsReport.Fields("chequeamt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("chequeamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("chequeamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("chequeamt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                        If ColChar(12) = True Then
                            If Not IsDBNull(RsReport.Fields("partyamt_1").Value) AndAlso NumberToWords.FormatAmount2(RsReport.Fields("partyamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                                fld(Srno) = NumberToWords.FormatAmount2(RsReport.Fields("partyamt_1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(Srno))) = 0 Then Throw_Total_Footer(Srno) = CStr(0)
                                Throw_Total_Footer(Srno) = NumberToWords.FormatAmount2(Throw_Total_Footer(Srno) + CDbl(RsReport.Fields("partyamt_1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Srno = Srno + 1
                        End If
                    End If
                    ' User name and entry time come from the CheckList subqueries; a NULL leaves
                    ' the cell empty while Srno still advances.
                    If ReportFilters.Item(24) = "Y" Then
                        If Not IsDBNull(RsReport.Fields("uname").Value) Then fld(Srno) = RsReport.Fields("uname").Value
                        Srno = Srno + 1
                        If Not IsDBNull(RsReport.Fields("EntryDate1").Value) Then fld(Srno) = RsReport.Fields("EntryDate1").Value
                        Srno = Srno + 1
                    End If
                Else
                    ' Continuation rows skip these cells by moving Srno forward by 2 plus
                    ' CcounterIni instead of writing blanks; the skipped slots keep the empty
                    ' strings from the per-record reset.
                    Srno = Srno + 2 + CcounterIni
                End If
                ' Optional fields are filled on every line, passing each stored value through
                ' MasterOptFldCode2Name and reading only the opf aliases that were selected.
                If ReportFilters.Item(14) = "Y" Then
                    If OptFld1 = True Then
                        If Not IsDBNull(RsReport.Fields("opf1").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf1").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld2 = True Then
                        If Not IsDBNull(RsReport.Fields("opf2").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf2").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld3 = True Then
                        If Not IsDBNull(RsReport.Fields("opf3").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf3").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld4 = True Then
                        If Not IsDBNull(RsReport.Fields("opf4").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf4").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld5 = True Then
                        If Not IsDBNull(RsReport.Fields("opf5").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf5").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld6 = True Then
                        If Not IsDBNull(RsReport.Fields("opf6").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf6").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld7 = True Then
                        If Not IsDBNull(RsReport.Fields("opf7").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf7").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld8 = True Then
                        If Not IsDBNull(RsReport.Fields("opf8").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf8").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld9 = True Then
                        If Not IsDBNull(RsReport.Fields("opf9").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf9").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld10 = True Then
                        If Not IsDBNull(RsReport.Fields("opf10").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf10").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld11 = True Then
                        If Not IsDBNull(RsReport.Fields("opf11").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf11").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld12 = True Then
                        If Not IsDBNull(RsReport.Fields("opf12").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf12").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld13 = True Then
                        If Not IsDBNull(RsReport.Fields("opf13").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf13").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld14 = True Then
                        If Not IsDBNull(RsReport.Fields("opf14").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf14").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld15 = True Then
                        If Not IsDBNull(RsReport.Fields("opf15").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf15").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld16 = True Then
                        If Not IsDBNull(RsReport.Fields("opf16").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf16").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld17 = True Then
                        If Not IsDBNull(RsReport.Fields("opf17").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf17").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld18 = True Then
                        If Not IsDBNull(RsReport.Fields("opf18").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf18").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld19 = True Then
                        If Not IsDBNull(RsReport.Fields("opf19").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf19").Value)
                        Srno = Srno + 1
                    End If
                    If OptFld20 = True Then
                        If Not IsDBNull(RsReport.Fields("opf20").Value) Then fld(Srno) = AppGlobals.MasterData.MasterOptFldCode2Name(RsReport.Fields("opf20").Value)
                        Srno = Srno + 1
                    End If

                End If
                ' The current voucher is remembered only after all cells are built, so throughout
                ' the cell code a difference from VchCodeCheck means this is the voucher's first
                ' line; moving this earlier would stop every once-per-voucher total and lookup.
                VchCodeCheck = RsReport.Fields("Vchcode").Value
                Currentseries = RsReport.Fields.Item("seriescode").Value

                ' LoadColumn2List receives the finished fld together with the row's vchcode and
                ' srno before the ListViewItem is created from the same array.
                LoadColumn2List(MastList, fld, RsReport.Fields.Item("Vchcode").Value, RsReport.Fields.Item("srno").Value, 1, 1, 0)

                'Now creating Listview item and add to the list.
                Dim ItemX As New ListViewItem(fld)
                ' Cancelled-voucher rows, with CCVch 1, are coloured chocolate.
                If RsReport.Fields.Item("CCVch").Value = 1 Then
                    ItemX.ForeColor = System.Drawing.Color.Chocolate
                End If
                ' The tag packs vchcode, seriescode and vchtype, each followed by a semicolon, for
                ' example "501;12;9;", tying the grid row back to its voucher.
                ItemX.Tag = RsReport.Fields.Item("Vchcode").Value & ";" & RsReport.Fields.Item("seriescode").Value & ";" & RsReport.Fields.Item("vchtype").Value & ";"
                ' With item 25 "Y" the approval condition is absent from the query, so rows with
                ' V40 0 and a non-zero ApprovalStatus, exactly the ones item 25 "N" excludes, are
                ' shown in maroon; this runs after the cancelled colour and overrides it.
                If (ReportFilters.Item(25) = "Y") And (RsReport.Fields.Item("vchaproval").Value = 0) And (RsReport.Fields.Item("vchaproval1").Value <> 0) Then
                    ItemX.ForeColor = System.Drawing.Color.Maroon
                End If
                ' Each record becomes exactly one ListView row, whether it is a header row or a
                ' continuation row.
                MastList.Items.Add(ItemX)
                RsReport.MoveNext()
            Loop
        End If
        ' LoadTotalIntoLastFooter receives the grid and the accumulated totals, and its result
        ' replaces the ByRef array so the caller sees the returned footer.
        MastList.EndUpdate()
        Throw_Total_Footer = LoadTotalIntoLastFooter(MastList, Throw_Total_Footer)
        ' A normal finish sets the same flags as the abort path, so reportAbort is True when this
        ' method returns either way.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
	End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for use as a SQL identifier, trimming it first and
    ''' doubling every ] so a bracket inside the name cannot end the identifier early. Example:
    ''' "Print Name" becomes "[Print Name]" and "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function QuoteRegisterColumnName(ByVal columnName As Object) As String
        Return "[" & Replace(Trim(CStr(columnName)), "]", "]]") & "]"
    End Function
	
End Class
