' Builds a list of sale quotation vouchers in a ListView from two SQL queries: one counts the
' vouchers in the date range, and the other returns one row per tran2 item line, optionally joined
' by cancelled tran1 vouchers. Columns are added first according to the ReportFilters switches.
' The row loop then fills one reused ReportCol array in the same column order, so the two parts
' must always change together. Quantity and amount totals are kept in Throw_Total_Footer at the
' index of their column. Optional voucher fields, item parameter detail rows and cancelled rows
' are added depending on further switches, and the shared reportAbort and tmpentercnt flags mark
' an early stop and completion.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by position: 0 is a series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, and 3 and 4 are column names selected from master1 for the party and item
    ''' text. Positions 5 to 10 are "Y" switches for material centre, price and amount, the tax
    ''' number column, parameter details, cancelled vouchers and optional fields.
    ''' </summary>
    Public Sub loadSaleQuotationList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The tag series group settings from here decide how the "--All Series--" filter is
        ' written in every query below.
        Dim GeneralDetails As GALRAZO.UserControl.udtGeneral = AppGlobals.UserRights.GeneralDetails
        ' Number of decimals used for the Price cell. Amount uses CurrencyDecimalPlace instead.
        Dim ItemPriceDecimal As Integer = AppGlobals.InventorySettings.ItemPriceDecimal
        ' Compared with Comp_CompanyDateType both in the header and in each row to pick the date
        ' formatter.
        Const paramCompanyDateTypeENG As String = CompanyDateTypeAD
        Dim VchConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim tmpcnt As Long
        ' After a report is built, ReportReload is True. While RefreshReport is checked, a further
        ' call therefore returns at once and leaves the list untouched. The caller has to set
        ' ReportReload back to False to force a rebuild. The same completion flags as at the end
        ' of the method are set here, so callers see the run as finished.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Implicit conversion makes this the text "-1". If the tag group is enabled but its master
        ' row is not found, the series filters below become "seriescode in (-1)".
        Dim tmpvar As String = -1

        ' The p1 text of the tag group's master row is pasted directly into each "seriescode in
        ' (...)" clause below. It therefore has to be a comma-separated list of series codes for
        ' those queries to run.
        If GeneralDetails.EnableTagSeriesGroup = True Then
            Dim TagRecSet As New ADODB.Recordset
            TagRecSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim TagSqlStr As String
            TagSqlStr = "select top 1 p1 from master1  where mastertype=51 and code =" & GeneralDetails.TagSeriesGroup & " "
            TagRecSet = RunSqlQueryReturn(TagSqlStr, 1)
            If TagRecSet.RecordCount > 0 Then
                tmpvar = CStr(TagRecSet.Fields("p1").Value())
            End If
        End If

        ' Each flag enables one optional-field column: RF4 shows caption 0, and RF10 through RF28
        ' show captions 1 to 19. They stay False for "--All Series--", where generic headers are
        ' used instead.
        Dim RF4 As Boolean = False, RF10 As Boolean = False, RF11 As Boolean = False, RF12 As Boolean = False, RF13 As Boolean = False
        Dim RF14 As Boolean = False, RF15 As Boolean = False, RF16 As Boolean = False, RF17 As Boolean = False, RF18 As Boolean = False
        Dim RF19 As Boolean = False, RF20 As Boolean = False, RF21 As Boolean = False, RF22 As Boolean = False, RF23 As Boolean = False
        Dim RF24 As Boolean = False, RF25 As Boolean = False, RF26 As Boolean = False, RF27 As Boolean = False, RF28 As Boolean = False
        Dim RF29 As Boolean = False, RF30 As Boolean = False

        ' The voucher series configuration is read only when a single series is chosen. With
        ' "--All Series--", VchConfig keeps its default value and its captions are never read.
        If ReportFilters(0) <> "--All Series--" Then
            VchConfig = LoadVoucherSeriesConfig(MasterSeriesName2Code(CStr(ReportFilters(0)), 26), "OptionalWindow", 0)
            ' OptFld n turns on the first n flags in order, so the number of optional columns
            ' equals OptFld. For OptFld 3, RF4, RF10 and RF11 are set, and captions 0, 1 and 2
            ' become headers. A value outside 1 to 20 matches no branch and leaves every flag
            ' False, so no optional columns are added for that series.
            If VchConfig.OptFld = 1 Then
                RF4 = True
            ElseIf VchConfig.OptFld = 2 Then
                RF4 = True
                RF10 = True
            ElseIf VchConfig.OptFld = 3 Then
                RF4 = True
                RF10 = True
                RF11 = True
            ElseIf VchConfig.OptFld = 4 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
            ElseIf VchConfig.OptFld = 5 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
            ElseIf VchConfig.OptFld = 6 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
            ElseIf VchConfig.OptFld = 7 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
            ElseIf VchConfig.OptFld = 8 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
            ElseIf VchConfig.OptFld = 9 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
            ElseIf VchConfig.OptFld = 10 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
            ElseIf VchConfig.OptFld = 11 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
            ElseIf VchConfig.OptFld = 12 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
            ElseIf VchConfig.OptFld = 13 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
            ElseIf VchConfig.OptFld = 14 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
            ElseIf VchConfig.OptFld = 15 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
            ElseIf VchConfig.OptFld = 16 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
                RF24 = True
            ElseIf VchConfig.OptFld = 17 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
                RF24 = True
                RF25 = True
            ElseIf VchConfig.OptFld = 18 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
                RF24 = True
                RF25 = True
                RF26 = True
            ElseIf VchConfig.OptFld = 19 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
                RF24 = True
                RF25 = True
                RF26 = True
                RF27 = True
            ElseIf VchConfig.OptFld = 20 Then
                RF4 = True
                RF10 = True
                RF11 = True
                RF12 = True
                RF13 = True
                RF14 = True
                RF15 = True
                RF16 = True
                RF17 = True
                RF18 = True
                RF19 = True
                RF20 = True
                RF21 = True
                RF22 = True
                RF23 = True
                RF24 = True
                RF25 = True
                RF26 = True
                RF27 = True
                RF28 = True
            End If
        End If

        ' This is set before any data is read. So even if the loop is stopped through reportAbort,
        ' the guard at the top treats the report as loaded.
        ReportReload = True
        LableHading.Text = "List of Sale Quotation Vouchers"
        ' Old columns and items are removed, so the headers below are rebuilt from scratch for the
        ' current filter set.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ' Holds the vchcode of the previous live row, with implicit conversion from the text. The
        ' first row compares unequal unless its vchcode is exactly this value, so it opens a
        ' voucher.
        Dim Oldvchcode As Double = "99999999999.99"

        ' The column order set here defines the indexes the row loop writes into ReportCol: Date
        ' 0, Vch No 1, Party Name 2, and each optional block shifts the later columns by its
        ' width. With filters 7, 5 and 6 all "Y": tax number 3, Material Centre 4, Item Name 5,
        ' Qty 6, Unit 7, Price 8, Amount 9, and optional fields from 10.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then
            ' Only the header text depends on the country; the row loop fills this column from the
            ' same gstno field in both cases.
            If Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        ' The material centre column is one cell wide, so switching it on moves every later column
        ' one index to the right.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Price and Amount are added together, so filter 6 shifts the optional-field columns by
        ' two.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' With one series, the headers come from that series' captions and their number follows
        ' OptFld. With all series, twenty generic headers Op1 to Op20 are added. The rows always
        ' write twenty values in op1 to op20 order, so the k-th optional column shows the k-th
        ' value.
        If ReportFilters(10) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If RF4 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF10 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF11 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF12 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF13 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF14 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF15 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF16 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF17 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF18 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF19 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF20 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF21 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF22 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF23 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF24 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF25 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF26 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF27 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If RF28 = True Then
                    MastList.Columns.Add(VchConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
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


        ' The columns only show in Details view. FullRowSelect and MultiSelect let whole rows be
        ' picked.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called after every column has been added, so it sees the final column set for this
        ' filter combination.
        Call SetUserColumn("SaleQuotationList", MastList)

        ' One array is reused for every row. It has 101 slots, well above the widest row, and each
        ' ListViewItem built from it takes every slot as a sub-item; slots beyond the defined
        ' columns are not displayed.
        Dim ReportCol(100) As String
        Dim LI As ListViewItem
        ' Used as the index into both ReportCol and Throw_Total_Footer. Being a Double, it is
        ' converted to an integer index on each use.
        Dim colmncnt As Double
        ' vchcode of the previous row that received optional-field values. Starting at -1 lets the
        ' first row receive them.
        Dim oldPoitemcode As Double = -1
        ' entrycnt is the voucher count from the count query, and vchcnt is the running ordinal of
        ' the voucher being printed. Both go into each item row's Tag.
        Dim entrycnt As Long = 0
        Dim vchcnt As Long = 0

        Dim SqlStr As String
        ' Counts vouchers rather than lines: each part groups by vchcode, so a voucher with three
        ' item lines gives one row. The first part takes item lines (trantype 1) of vchtype 26 and
        ' the second the cancelled tran1 vouchers. UNION ALL keeps both sets before the outer
        ' count.
        SqlStr = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 26 & " "
        ' This series filter is repeated in the count query, in the main query and in its
        ' cancelled part. The copies must stay identical, or entrycnt will not match the rows
        ' listed. With all series, the tag group list is used when enabled; otherwise only series
        ' code 1375 is left out.
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup Then
                SqlStr &= " and seriescode in (" & tmpvar & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup = False Then
                SqlStr &= " and seriescode <> 1375  "
            End If
        Else
            SqlStr &= " and seriescode = " & MasterSeriesName2Code(CStr(ReportFilters(0)), 26) & "  "
        End If
        ' Both ends of the date range are inclusive, and the dates are formatted by
        ' FormatDBDateTime for the SQL text.
        SqlStr &= " and dated >= " & FormatDBDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(2)), 0, False) & " "
        SqlStr &= "  group by vchcode "
        SqlStr &= " union all "
        ' Cancelled vouchers are selected from tran1 by a non-zero cancelled column.
        SqlStr &= " select vchcode from tran1 where vchtype=" & 26 & " and cancelled<>0"
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup Then
                SqlStr &= " and seriescode in (" & tmpvar & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup = False Then
                SqlStr &= " and seriescode <> 1375  "
            End If
        Else
            SqlStr &= " and seriescode = " & MasterSeriesName2Code(CStr(ReportFilters(0)), 26) & "  "
        End If
        SqlStr &= " and dated >= " & FormatDBDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(2)), 0, False) & " "
        ' The derived table must have an alias for the outer count to be valid SQL.
        SqlStr &= "  group by vchcode  ) as v  "
        Dim Rec As New ADODB.Recordset
        Rec = RunSqlQueryReturn(SqlStr, 1)
        ' With no rows, entrycnt stays 0.
        If Rec.RecordCount > 0 Then
            entrycnt = Rec.Fields("entryno").Value()
        End If
        ' Main query: one row per tran2 item line, with names fetched by correlated subqueries.
        ' cancel comes from the voucher's tran1 row, so the item lines of a cancelled voucher also
        ' carry a non-zero cancel and are handled by the cancelled branch of the loop.
        SqlStr = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' ReportFilters(3) and (4) are inserted as the selected master1 column, which chooses
        ' which master field is shown as the party and item text.
        SqlStr &= " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
        ' unit returns a master code, which the loop turns into a name with MasterCode2Name.
        SqlStr &= " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        SqlStr &= " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        SqlStr &= "   (select t10 from master1 where code = tran2.v80) as gstno,"
        ' Quantity, price and amount come from tran2 columns v1, v43 and v151.
        SqlStr &= " v1  as qty , v43 as price,v151  as amount,"
        ' Each optional value comes from its own subquery on vchotherinfo, keyed by vchcode and
        ' aliased op11 to op120. Every line of a voucher therefore gets the same values.
        SqlStr &= "  (select op1 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op11,"
        SqlStr &= " (select op2 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op12,"
        SqlStr &= " (select op3 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op13,"
        SqlStr &= " (select op4 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op14,"
        SqlStr &= " (select op5 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op15,"
        SqlStr &= " (select op6 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op16,"
        SqlStr &= " (select op7 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op17,"
        SqlStr &= " (select op8 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op18,"
        SqlStr &= " (select op9 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op19,"
        SqlStr &= " (select op10 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op110,"
        SqlStr &= " (select op11 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op111,"
        SqlStr &= " (select op12 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op112,"
        SqlStr &= " (select op13 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op113,"
        SqlStr &= " (select op14 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op114,"
        SqlStr &= " (select op15 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op115,"
        SqlStr &= " (select op16 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op116,"
        SqlStr &= " (select op17 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op117,"
        SqlStr &= " (select op18 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op118,"
        SqlStr &= " (select op19 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op119,"
        SqlStr &= " (select op20 from vchotherinfo as v where v.vchcode=tran2.vchcode) as op120"
        SqlStr &= " from tran2 "
        SqlStr &= " where trantype=1  and vchtype=" & 26 & ""
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup Then
                SqlStr &= " and seriescode in (" & tmpvar & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup = False Then
                SqlStr &= " and seriescode <> 1375  "
            End If
        Else
            SqlStr &= " and seriescode = " & MasterSeriesName2Code(CStr(ReportFilters(0)), 26) & "  "
        End If
        SqlStr &= " and dated >= " & FormatDBDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(2)), 0, False) & " "
        ' The cancelled part has to return the same number of columns in the same order as the
        ' first select for UNION ALL to work. Any column added above needs a matching placeholder
        ' here. cancel is fixed at 1 and the numbers at 0, so these rows always take the cancelled
        ' branch.
        If ReportFilters(9) = "Y" Then
            SqlStr &= " union all "
            SqlStr &= " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,1 as cancel,   "
            SqlStr &= " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
            SqlStr &= " '' as itemName ,'' as unit,"
            SqlStr &= " (select name from master1 where code=tran1.v2) as MC,"
            SqlStr &= "   (select t10 from master1 where code = tran1.v1) as gstno,"
            ' Empty placeholders for the twenty optional values, in the same positions as op11 to
            ' op120 above.
            SqlStr &= " 0 as qty , 0 as price,0  as amount, '' as op11,'' as op12 ,'' as op13,'' as op14, '' as op15,'' as op16,'' as op17,'' as op18,'' as op19,'' as op110,'' as op111,'' as op112,'' as op113,'' as op114,'' as op115,'' as op116,'' as op117,'' as op118,'' as op119,'' as op120"
            SqlStr &= " from tran1 "
            SqlStr &= " where vchtype=" & 26 & "  and cancelled<>0 "
            If ReportFilters(0) = "--All Series--" Then
                If GeneralDetails.EnableTagSeriesGroup Then
                    SqlStr &= " and seriescode in (" & tmpvar & ") "
                End If
                If GeneralDetails.EnableTagSeriesGroup = False Then
                    SqlStr &= " and seriescode <> 1375  "
                End If
            Else
                SqlStr &= " and seriescode = " & MasterSeriesName2Code(CStr(ReportFilters(0)), 26) & "  "
            End If
            SqlStr &= " and dated >= " & FormatDBDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(2)), 0, False) & " "
        End If
        ' Sorting by date, voucher number and vchcode keeps the lines of one voucher next to each
        ' other. The Oldvchcode and oldPoitemcode comparisons rely on this to print voucher-level
        ' fields only on the first line.
        SqlStr &= "  order by dated,vchno,vchcode "

        Dim RecSet As New ADODB.Recordset
        Dim LocationStr As String = ""
        ' The progress calculation in the loop divides by this recordset's RecordCount.
        RecSet = RunSqlQueryReturn(SqlStr, 1)

        ' Header and footer labels are set up before the loop. The series and date-range labels
        ' are then overwritten with this report's filters.
        Call setreportheadernames2(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' The company date type picks the date format: FormatApplicationDateEng when it equals
        ' CompanyDateTypeAD, otherwise a plain dd-MM-yyyy format. The rows use the same rule.
        If Comp_CompanyDateType = paramCompanyDateTypeENG Then
            Lbl_Header5.Text = "From : " & FormatApplicationDateEng(CDate(ReportFilters(1))) & " To : " & FormatApplicationDateEng(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' Starts at 1, so the bar already moves on the first row.
        tmpcnt = 1

        ' Each source row adds one list item, plus parameter rows when filter 8 is on. A cancelled
        ' row adds one item when filter 9 is on and nothing otherwise.
        Do While Not RecSet.EOF
            ' reportAbort is never cleared in this method, so the caller must reset it before
            ' calling. If it is left True, the loop returns before the first row and the list
            ' keeps only its headers.
            If reportAbort = True Then Exit Sub
            ' Percentage of rows handled: with 4 rows, the bar reads 25, 50, 75 and 100. The
            ' Double quotient is converted when assigned to Value.
            PrgressBar.Value = (tmpcnt / RecSet.RecordCount) * 100
            tmpcnt = tmpcnt + 1

            ' Every slot is blanked, so nothing from the previous item or parameter row carries
            ' into this one.
            ReportCol(0) = ""
            ReportCol(1) = ""
            ReportCol(2) = ""
            ReportCol(3) = ""
            ReportCol(4) = ""
            ReportCol(5) = ""
            ReportCol(6) = ""
            ReportCol(7) = ""
            ReportCol(8) = ""
            ReportCol(9) = ""
            ReportCol(10) = ""
            ReportCol(11) = ""
            ReportCol(12) = ""
            ReportCol(13) = ""
            ReportCol(14) = ""
            ReportCol(15) = ""
            ReportCol(16) = ""
            ReportCol(17) = ""
            ReportCol(18) = ""
            ReportCol(19) = ""
            ReportCol(20) = ""
            For ClearIndex As Integer = 21 To UBound(ReportCol)
                ReportCol(ClearIndex) = ""
            Next

            colmncnt = 0.0
            ' A zero cancel means a live voucher line. Any other value goes to the cancelled
            ' branch at the end of the loop.
            If RecSet.Fields("cancel").Value = 0 Then
                ' The first line of a voucher shows the date, number, party and the optional tax
                ' and material centre cells, and raises vchcnt. Later lines of the same voucher
                ' leave these cells blank.
                If Oldvchcode <> RecSet.Fields("vchcode").Value Then
                    vchcnt = vchcnt + 1
                    ' The same date-format rule as the header label.
                    If Comp_CompanyDateType = paramCompanyDateTypeENG Then
                        ReportCol(0) = FormatApplicationDateEng(RecSet.Fields("dated").Value())
                    Else
                        ReportCol(0) = Format$(RecSet.Fields("dated").Value(), "dd-MM-yyyy")
                    End If
                    ' The voucher number is trimmed of surrounding spaces before display.
                    ReportCol(1) = Trim(RecSet.Fields("vchno").Value())
                    colmncnt = 2
                    ' A null party name leaves the cell blank, but colmncnt still moves on, so
                    ' later cells keep their column.
                    If Not IsDBNull(RecSet.Fields("partyName").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("partyName").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If ReportFilters(7) = "Y" Then
                        ' Both branches advance colmncnt, so the tax column always takes exactly
                        ' one cell when filter 7 is on.
                        If IsDBNull(RecSet.Fields("gstno").Value()) Then
                            ReportCol(colmncnt) = ""
                            colmncnt = colmncnt + 1
                        Else
                            ReportCol(colmncnt) = (RecSet.Fields("gstno").Value())
                            colmncnt = colmncnt + 1
                        End If
                    End If
                    If ReportFilters(5) = "Y" Then
                        ' Appending "" turns a null material centre into an empty string.
                        ReportCol(colmncnt) = (RecSet.Fields("MC").Value() & "")
                        colmncnt = colmncnt + 1
                    End If
                Else
                    ' Continuation line: the tax and material centre cells get a single space, so
                    ' colmncnt lands on the same Item Name index as on a first line.
                    ReportCol(0) = ""
                    ReportCol(1) = ""
                    ReportCol(2) = ""
                    colmncnt = 3
                    If ReportFilters(7) = "Y" Then
                        ReportCol(colmncnt) = " "
                        colmncnt = colmncnt + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        ReportCol(colmncnt) = " "
                        colmncnt = colmncnt + 1
                    End If
                End If
                ' Updated only for live rows, so a cancelled row in between does not upset the
                ' first-line test.
                Oldvchcode = RecSet.Fields("vchcode").Value
                ' From here the index is shared by both branches. With filters 7 and 5 on, for
                ' example, Item Name is written at 5.
                ReportCol(colmncnt) = (RecSet.Fields("itemName").Value())
                colmncnt = colmncnt + 1
                ' Quantities are shown and totalled as absolute values: -5 and 5 both display 5
                ' and both add 5 to the total. Zero takes the else branch and stays 0.
                If RecSet.Fields("qty").Value > 0 Then
                    ReportCol(colmncnt) = FormatIndianNumbers((RecSet.Fields("qty").Value), QtyDecimal)
                    ' The footer total is keyed by column index, so the Qty total sits under the
                    ' Qty column. A blank or all-space entry is set to "0" before the first
                    ' addition.
                    If Len(Trim(Throw_Total_Footer(colmncnt))) = 0 Then
                        Throw_Total_Footer(colmncnt) = CStr(0)
                    End If
                    ' The total is kept as text rounded to 2 places and parsed back with CDbl on
                    ' each row. For example, "12.50" plus 3 stores "15.50".
                    Throw_Total_Footer(colmncnt) = FormatNumeric((CDbl(Throw_Total_Footer(colmncnt)) + RecSet.Fields("qty").Value), 2)
                    colmncnt = colmncnt + 1
                Else
                    ReportCol(colmncnt) = FormatIndianNumbers((RecSet.Fields("qty").Value * -1), QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(colmncnt))) = 0 Then
                        Throw_Total_Footer(colmncnt) = CStr(0)
                    End If
                    Throw_Total_Footer(colmncnt) = FormatNumeric((CDbl(Throw_Total_Footer(colmncnt)) + (RecSet.Fields("qty").Value * -1)), 2)
                    colmncnt = colmncnt + 1
                End If

                ' The unit code returned by the query is converted to its name here.
                ReportCol(colmncnt) = MasterCode2Name(RecSet.Fields("unit").Value())
                colmncnt = colmncnt + 1
                If ReportFilters(6) = "Y" Then
                    ' Price uses the inventory price decimals and amount uses
                    ' CurrencyDecimalPlace, while the stored total is always formatted to 2
                    ' places.
                    ReportCol(colmncnt) = FormatNumeric(RecSet.Fields("price").Value(), ItemPriceDecimal)
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = FormatNumeric(RecSet.Fields("amount").Value(), CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colmncnt))) = 0 Then
                        Throw_Total_Footer(colmncnt) = CStr(0)
                    End If
                    ' Unlike quantity, the amount is added with its sign, so a negative amount
                    ' lowers the total.
                    Throw_Total_Footer(colmncnt) = FormatNumeric((CDbl(Throw_Total_Footer(colmncnt)) + RecSet.Fields("amount").Value), 2)
                    colmncnt = colmncnt + 1
                End If

                ' Optional-field values are written only on the first live line of each voucher.
                ' Later lines get twenty blanks, so the cell count is the same either way.
                If oldPoitemcode <> RecSet.Fields("vchcode").Value Then
                    ' A null value leaves its cell blank, but colmncnt moves on regardless, so op1
                    ' to op20 always fill twenty consecutive cells.
                    If Not IsDBNull(RecSet.Fields("op11").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op11").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op12").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op12").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op13").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op13").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op14").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op14").Value())
                    End If
                    colmncnt = colmncnt + 1

                    If Not IsDBNull(RecSet.Fields("op15").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op15").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op16").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op16").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op17").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op17").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op18").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op18").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op19").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op19").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op110").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op110").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op111").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op111").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op112").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op112").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op113").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op113").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op114").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op114").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op115").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op115").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op116").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op116").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op117").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op117").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op118").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op118").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op119").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op119").Value())
                    End If
                    colmncnt = colmncnt + 1
                    If Not IsDBNull(RecSet.Fields("op120").Value()) Then
                        ReportCol(colmncnt) = (RecSet.Fields("op120").Value())
                    End If
                    colmncnt = colmncnt + 1


                Else
                    ' Twenty blanks, matching the twenty values written in the branch above.
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1

                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1

                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                End If

                ' Recorded after the optional values, so the next line of this voucher takes the
                ' blank branch.
                oldPoitemcode = RecSet.Fields("vchcode").Value
                ' The ListViewItem takes its sub-items from the array when it is built, so
                ' ReportCol can be overwritten for the next row.
                LI = New ListViewItem(ReportCol)
                ' Tag holds vchcode, series code, voucher type 26, the voucher ordinal and the
                ' voucher count, each followed by ";". For example, the third voucher of 40, with
                ' vchcode 1045 in series 12, gives "1045;12;26;3;40;". Only these item rows carry
                ' a Tag; parameter and cancelled rows have none.
                LI.Tag = RecSet.Fields("Vchcode").Value() & ";" & RecSet.Fields("SeriesCode").Value() & ";" & 26 & ";" & vchcnt & ";" & entrycnt & ";"
                MastList.Items.Add(LI)
                ' Parameter details for the item just listed are added as extra rows directly
                ' below it.
                If ReportFilters(8) = "Y" Then

                    ' The item's parent group configuration decides where the parameter definition
                    ' is read. Type 0 uses the row keyed -1; any other type uses the row of the
                    ' item's parent group.
                    Dim PcSaleItemConfig As MasterConfig.udtMasterItemGrp = LoadItemGrpMaster(MasterCode2ParGrpCode(RecSet.Fields("mastercode1").Value()))
                    Dim PcSaleItemParamstr As String
                    If PcSaleItemConfig.ParameterConfigType = 0 Then
                        PcSaleItemParamstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        PcSaleItemParamstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RecSet.Fields("mastercode1").Value() & ")"
                    End If

                    Dim PcSaleItemParamRecSet As New ADODB.Recordset
                    Dim PParaVar As Object = Nothing
                    ' Each configuration row returned repeats the whole detail block below, using
                    ' that row's parameter count and its p1 to p5 labels.
                    PcSaleItemParamRecSet = RunSqlQueryReturn(PcSaleItemParamstr, 1)
                    Do While Not PcSaleItemParamRecSet.EOF
                        ' Blanked again because the item row's values are still in the array.
                        ReportCol(0) = ""
                        ReportCol(1) = ""
                        ReportCol(2) = ""
                        ReportCol(3) = ""
                        ReportCol(4) = ""
                        ReportCol(5) = ""
                        ReportCol(6) = ""
                        ReportCol(7) = ""
                        ReportCol(8) = ""
                        ReportCol(9) = ""
                        ReportCol(10) = ""
                        ReportCol(11) = ""
                        ReportCol(12) = ""
                        ReportCol(13) = ""
                        ReportCol(14) = ""
                        ReportCol(15) = ""
                        ReportCol(16) = ""
                        ReportCol(17) = ""
                        ReportCol(18) = ""
                        ReportCol(19) = ""
                        ReportCol(20) = ""
                        For ClearIndex As Integer = 21 To UBound(ReportCol)
                            ReportCol(ClearIndex) = ""
                        Next

                        ' numberofparameter, from 1 to 5, decides how many label and value pairs
                        ' each detail line shows.
                        PParaVar = PcSaleItemParamRecSet.Fields("numberofparameter").Value
                        ' Detail rows are matched by item, voucher, vchtype and the report's date
                        ' range, not by line. Every line of this item in the voucher therefore
                        ' lists the same detail rows. munit is the name of the item's unit.
                        Dim PcSaleItemDetailTableStr As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RecSet.Fields("mastercode1").Value() & ")) as munit from itemparameterdetails where itemcode=" & RecSet.Fields("mastercode1").Value() & ""
                        PcSaleItemDetailTableStr &= " and vchcode=" & RecSet.Fields("Vchcode").Value() & " and vchtype=" & 26 & " "
                        PcSaleItemDetailTableStr &= " and dated >= " & FormatDBDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(2)), 0, False) & " "
                        Dim PcSaleItemDetailRec As New ADODB.Recordset
                        PcSaleItemDetailRec = RunSqlQueryReturn(PcSaleItemDetailTableStr, 1)
                        ' A heading row is added only when there is at least one detail row.
                        If PcSaleItemDetailRec.RecordCount > 0 Then
                            ' The heading sits in the Item Name column, and the cells before it
                            ' are laid out as for a continuation line.
                            ReportCol(0) = ""
                            ReportCol(1) = ""
                            ReportCol(2) = ""
                            colmncnt = 3
                            If ReportFilters(7) = "Y" Then
                                ReportCol(colmncnt) = " "
                                colmncnt = colmncnt + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ReportCol(colmncnt) = " "
                                colmncnt = colmncnt + 1
                            End If
                            ReportCol(colmncnt) = "***** Parameters wise details *****"
                            colmncnt = colmncnt + 1
                            ReportCol(colmncnt) = ""
                            colmncnt = colmncnt + 1
                            ReportCol(colmncnt) = ""
                            colmncnt = colmncnt + 1
                            If ReportFilters(6) = "Y" Then
                                ReportCol(colmncnt) = ""
                                colmncnt = colmncnt + 1
                                ReportCol(colmncnt) = ""
                            End If
                            LI = New ListViewItem(ReportCol)
                            ' Green marks the heading; the detail rows below use chocolate.
                            LI.ForeColor = Drawing.Color.Green
                            MastList.Items.Add(LI)
                            ' One row per detail record, each starting from the same cell layout
                            ' as the heading.
                            Do While Not PcSaleItemDetailRec.EOF
                                ReportCol(0) = ""
                                ReportCol(1) = ""
                                ReportCol(2) = ""
                                colmncnt = 3
                                If ReportFilters(7) = "Y" Then
                                    ReportCol(colmncnt) = " "
                                    colmncnt = colmncnt + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    ReportCol(colmncnt) = " "
                                    colmncnt = colmncnt + 1
                                End If
                                ' Negative detail quantities are printed as positive, as on the
                                ' item rows. With two parameters labelled Size and Colour, a line
                                ' reads "P1(Size) : L , P2(Colour) : Red , Qty : 5.00(Pcs)".
                                ' Detail quantities are not added to the footer totals.
                                If PcSaleItemDetailRec.Fields("mainqty").Value >= 0 Then
                                    ' A parameter count outside 1 to 5 matches no branch, so
                                    ' nothing is written to this cell. Each parameter value is
                                    ' converted to its name by MasterParameterCode2Name, and the
                                    ' label in brackets comes from the configuration row.
                                    If PParaVar = 1 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 2 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 3 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 4 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , P4(" & PcSaleItemParamRecSet.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para4").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 5 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , P4(" & PcSaleItemParamRecSet.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para4").Value())) & " , P5(" & PcSaleItemParamRecSet.Fields("p5").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para5").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    End If
                                Else
                                    If PParaVar = 1 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value * -1, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 2 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value * -1, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 3 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value * -1, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 4 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , P4(" & PcSaleItemParamRecSet.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para4").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value * -1, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    ElseIf PParaVar = 5 Then
                                        ReportCol(colmncnt) = "P1(" & PcSaleItemParamRecSet.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para1").Value())) & " , P2(" & PcSaleItemParamRecSet.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para2").Value())) & " , P3(" & PcSaleItemParamRecSet.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para3").Value())) & " , P4(" & PcSaleItemParamRecSet.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para4").Value())) & " , P5(" & PcSaleItemParamRecSet.Fields("p5").Value & ")" & " : " & MasterParameterCode2Name(CStr(PcSaleItemDetailRec.Fields("para5").Value())) & " , Qty : " & FormatNumeric(PcSaleItemDetailRec.Fields("mainqty").Value * -1, 2) & "(" & PcSaleItemDetailRec.Fields("munit").Value & ")"
                                        colmncnt = colmncnt + 1
                                    End If
                                End If
                                ' Padding for the Qty and Unit cells, then for Price and Amount
                                ' when filter 6 is on.
                                ReportCol(colmncnt) = ""
                                colmncnt = colmncnt + 1
                                ReportCol(colmncnt) = ""
                                colmncnt = colmncnt + 1
                                If ReportFilters(6) = "Y" Then
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                End If

                                ' Blank optional-field cells when filter 10 is on.
                                If ReportFilters(10) = "Y" Then
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1

                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                    ReportCol(colmncnt) = ""
                                    colmncnt = colmncnt + 1
                                End If
                                LI = New ListViewItem(ReportCol)
                                LI.ForeColor = Drawing.Color.Chocolate
                                MastList.Items.Add(LI)
                                PcSaleItemDetailRec.MoveNext()
                            Loop
                        End If
                        ' The next configuration row, if any, repeats the detail block for the
                        ' same item.
                        PcSaleItemParamRecSet.MoveNext()
                    Loop
                End If
            Else
                ' Cancelled rows appear only when filter 9 is on. They show the date, voucher
                ' number and "Cancelled" in the party column, are drawn in chocolate, and add
                ' nothing to vchcnt, the totals or the first-line tracking.
                If ReportFilters(9) = "Y" Then
                    If Comp_CompanyDateType = paramCompanyDateTypeENG Then
                        ReportCol(0) = FormatApplicationDateEng(RecSet.Fields("dated").Value())
                    Else
                        ReportCol(0) = Format$(RecSet.Fields("dated").Value(), "dd-MM-yyyy")
                    End If
                    ReportCol(1) = Trim(RecSet.Fields("vchno").Value())
                    ReportCol(2) = "Cancelled"
                    ' The remaining cells are blanked from the tax column onward. The array was
                    ' already cleared at the top of the loop, so these writes only keep the layout
                    ' explicit.
                    colmncnt = 3
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    ReportCol(colmncnt) = ""
                    colmncnt = colmncnt + 1
                    If ReportFilters(6) = "Y" Then
                        ReportCol(colmncnt) = ""
                        colmncnt = colmncnt + 1
                        ReportCol(colmncnt) = ""
                    End If
                    LI = New ListViewItem(ReportCol)
                    LI.ForeColor = Drawing.Color.Chocolate
                    MastList.Items.Add(LI)
                End If
            End If
            ' Advances to the next source row. Every path through the loop body reaches this call
            ' unless reportAbort ends the run.
            RecSet.MoveNext()
        Loop
        ' Completion: both shared flags are set True and the bar is hidden. DoEvents lets the form
        ' repaint before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
