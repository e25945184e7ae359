' Builds the "invalid tax rate" VAT reports, which list voucher lines whose recorded tax rate
' disagrees with a rate looked up for the item, into a caller-supplied ListView. The purchase
' loader does the whole job itself, reading GSTSummary through QueryExecutor for one of three
' filter modes ("Local", "Import", "Combined") and adding matching rows and running footer totals.
' The sale loader only applies the same reload guard and hands off to a separate loader per mode.
' Both work through ByRef UI controls and shared state in AppGlobals: reportAbort stops a running
' loop, and ReportReload together with the refresh checkbox blocks a repeat load.
Partial Public Class VATReportModule

    ''' <summary>
    ''' Fills MastList with purchase or sale-return lines (vchtype 2 or 10) between ReportFilters(0)
    ''' and ReportFilters(1), both inclusive, and picks the comparison rule from ReportFilters(2).
    ''' Each shown line adds its amount and CGST amount to Throw_Total_Footer(6) and (7), which the
    ''' caller reads for the footer. SelectedMaster is not read here.
    ''' </summary>
    Public Sub LoadVATReports_InvalidTaxRatePurchase(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim advcnt As Long

        Dim advc_total As Double
        Dim tot_row() As String
        Dim bm_item As ListViewItem

        ' With the refresh box ticked and a load already done, the call returns without touching
        ' the grid, leaving reportAbort True and the progress bar hidden, just as a finished load
        ' leaves them.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If
        ' Set before loading, so the next call with the refresh box ticked is skipped even if this
        ' load is aborted part way.
        ReportReload = True

        LableHading.Text = "Invalid Tax Rate In Purchase"                            'Report Heading 
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The totals below add onto whatever Throw_Total_Footer holds once this call returns;
        ' nothing else in this method clears it.
        Call Paint_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        advc_total = 0

        ' Column order matches tot_row indexes 0 to 7, so footer index 6 lines up with the amount
        ' column and index 7 with the tax amount column.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Sale Amount", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Amount", 160, HorizontalAlignment.Right)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        Call GridWidthAdjustment("VATReports_InvalidTaxRatePurchase", MastList)

        ' tot_row has 51 slots. Each row resets only 0 to 16 and fills only 0 to 7, so only the
        ' first eight values appear under the eight columns.
        ReDim tot_row(0 To 50)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        Dim SaleAmount As Double
        Dim TaxAmount As Double
        Dim ItemTaxRate As Double

        SaleAmount = 0 : TaxAmount = 0 : ItemTaxRate = 0

        ' The header shows the filter range in the same date style used for each row's Date
        ' column.
        If AppGlobals.Comp_CompanyDateType = ADBS And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & ConvertADToBS(CType(ReportFilters.Item(0), Date)) & " To : " & ConvertADToBS(CType(ReportFilters.Item(1), Date))
        Else
            Lbl_Header2.Text = "From : " & Format(CType(ReportFilters.Item(0), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters.Item(1), Date), "dd-MM-yyyy")
        End If

        Dim qry As String
        Dim Rs_Bil As ADODB.Recordset

        ' The three mode blocks are separate Ifs keyed on the same string, so at most one runs.
        ' Any other value leaves the grid with its columns but no rows.
        If ReportFilters.Item(2) = "Local" Then
            ' Itemtax_rate is read from column v3 of the master1 row that the item's own v40
            ' points to. Rows come back sorted by date, so the grid is in date order.
            qry = " select dated,vchno,vchcode,vchtype,seriescode,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,localinterstate,"
            qry = qry & " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate,"
            qry = qry & " (select v3 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Itemtax_rate from GSTSummary where vchtype in(2,10)"
            qry = qry & " and dated >= " & DateField(CType(ReportFilters.Item(0), Date), 0, False) & "  and dated <= " & DateField(CType(ReportFilters.Item(1), Date), 0, False) & ""
            qry = qry & " order  by dated"
            Rs_Bil = New ADODB.Recordset
            Rs_Bil = QueryExecutor.RunSqlQueryReturn(qry, 1)

            advcnt = 1

            Do Until Rs_Bil.EOF()
                ' reportAbort is checked before each record, so it has to be False when the loop
                ' starts, or the first record ends the method with the recordset closed and the
                ' progress bar left visible.
                If AppGlobals.reportAbort = True Then Rs_Bil.Close() : Exit Sub
                ' advcnt starts at 1, so the bar reaches 100 on the last record. With 4 records
                ' the values are 25, 50, 75 and 100.
                PrgressBar.Value = CInt((advcnt / Rs_Bil.RecordCount) * 100)
                advcnt = advcnt + 1
                ' advc_total is reset here and then used as the column cursor, moving up by one
                ' after each cell.
                tot_row(0) = "" : tot_row(1) = "" : tot_row(2) = "" : tot_row(3) = "" : tot_row(4) = ""
                tot_row(5) = "" : tot_row(6) = "" : tot_row(7) = "" : tot_row(8) = "" : tot_row(9) = ""
                tot_row(10) = "" : tot_row(11) = "" : tot_row(12) = "" : tot_row(13) = "" : tot_row(14) = ""
                tot_row(15) = "" : tot_row(16) = "" : advc_total = 0

                ItemTaxRate = 0
                ' A missing rate record counts as 0, so such an item is listed whenever the
                ' voucher's taxrate is not 0.
                If Not IsDBNull(Rs_Bil.Fields("Itemtax_rate").Value) Then ItemTaxRate = Rs_Bil.Fields("Itemtax_rate").Value
                ' Only lines with localinterstate 0 are checked. For example, an item rate of 13
                ' against a voucher taxrate of 0 is listed, while 13 against 13 is skipped.
                If ItemTaxRate <> Rs_Bil.Fields("taxrate").Value And Rs_Bil.Fields("localinterstate").Value = 0 Then
                    If AppGlobals.Comp_CompanyDateType = ADBS And AppGlobals.DateSettingRomanout = False Then
                        tot_row(advc_total) = ConvertADToBS(CType(Rs_Bil.Fields("dated").Value, Date))
                    Else
                        tot_row(advc_total) = Format(CType(Rs_Bil.Fields("dated").Value, Date), "dd-MM-yyyy")
                    End If

                    advc_total = advc_total + 1
                    tot_row(advc_total) = VoucherInfo.Vchtype2LongName(Rs_Bil.Fields("vchtype").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = Trim(Rs_Bil.Fields("vchno").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = CType(Rs_Bil.Fields("item_name").Value, String)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(ItemTaxRate, 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("taxrate").Value, Double), 2)
                    advc_total = advc_total + 1

                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    ' An empty footer slot is seeded with 0 before adding. The sum is stored as
                    ' formatted text and parsed back on the next row: after 100 and 250.5 the slot
                    ' holds AmountFormat(350.5, 2).
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    bm_item = New ListViewItem(tot_row)
                    ' The Tag holds "vchcode;vchtype;seriescode;" with a trailing semicolon, so
                    ' the voucher behind a row can be found from the row alone.
                    bm_item.Tag = Rs_Bil.Fields("Vchcode").Value & ";" & Rs_Bil.Fields("Vchtype").Value & ";" & Rs_Bil.Fields("seriescode").Value & ";"
                    MastList.Items.Add(bm_item)

                End If
                ' The move sits outside the If, so skipped rows still advance and still count
                ' toward the progress bar.
                Rs_Bil.MoveNext()
            Loop
            Rs_Bil.Close()

        End If

        If ReportFilters.Item(2) = "Import" Then

            ' Like the Local query, but this one also selects Cgstper and reads the item rate from
            ' v2 instead of v3.
            qry = " select Cgstper,dated,vchno,vchcode,vchtype,seriescode,localinterstate,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,"
            qry = qry & " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate,"
            qry = qry & " (select v2 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Itemtax_rate from GSTSummary where vchtype in(2,10)"
            qry = qry & " and dated >= " & DateField(CType(ReportFilters.Item(0), Date), 0, False) & "  and dated <= " & DateField(CType(ReportFilters.Item(1), Date), 0, False) & ""
            qry = qry & " order  by dated"
            Rs_Bil = New ADODB.Recordset
            Rs_Bil = QueryExecutor.RunSqlQueryReturn(qry, 1)

            advcnt = 1

            Do Until Rs_Bil.EOF()
                If AppGlobals.reportAbort = True Then Rs_Bil.Close() : Exit Sub
                PrgressBar.Value = CInt((advcnt / Rs_Bil.RecordCount) * 100)
                advcnt = advcnt + 1
                tot_row(0) = "" : tot_row(1) = "" : tot_row(2) = "" : tot_row(3) = "" : tot_row(4) = ""
                tot_row(5) = "" : tot_row(6) = "" : tot_row(7) = "" : tot_row(8) = "" : tot_row(9) = ""
                tot_row(10) = "" : tot_row(11) = "" : tot_row(12) = "" : tot_row(13) = "" : tot_row(14) = ""
                tot_row(15) = "" : tot_row(16) = "" : advc_total = 0

                ' Only lines with localinterstate 1 are checked, and the test is Cgstper against
                ' taxrate. The v2 item rate is shown in the Item Tax Rate column (null shows as
                ' 0.00) but takes no part in the test.
                If Rs_Bil.Fields("Cgstper").Value <> Rs_Bil.Fields("taxrate").Value And Rs_Bil.Fields("localinterstate").Value = 1 Then
                    If AppGlobals.Comp_CompanyDateType = ADBS And AppGlobals.DateSettingRomanout = False Then
                        tot_row(advc_total) = ConvertADToBS(CType(Rs_Bil.Fields("dated").Value, Date))
                    Else
                        tot_row(advc_total) = Format(CType(Rs_Bil.Fields("dated").Value, Date), "dd-MM-yyyy")
                    End If
                    advc_total = advc_total + 1
                    tot_row(advc_total) = VoucherInfo.Vchtype2LongName(Rs_Bil.Fields("vchtype").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = Trim(Rs_Bil.Fields("vchno").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = CType(Rs_Bil.Fields("item_name").Value, String)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(If(IsDBNull(Rs_Bil.Fields("Itemtax_rate").Value), 0, Rs_Bil.Fields("Itemtax_rate").Value), 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("taxrate").Value, Double), 2)
                    advc_total = advc_total + 1

                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    bm_item = New ListViewItem(tot_row)
                    bm_item.Tag = Rs_Bil.Fields("Vchcode").Value & ";" & Rs_Bil.Fields("Vchtype").Value & ";" & Rs_Bil.Fields("seriescode").Value & ";"
                    MastList.Items.Add(bm_item)

                End If
                Rs_Bil.MoveNext()
            Loop
            Rs_Bil.Close()
        End If
        'Combined
        If ReportFilters.Item(2) = "Combined" Then

            ' The inner select is wrapped as derived table v only so it can be sorted by date. It
            ' returns both the v2 and the v3 item rate and no localinterstate column, so this mode
            ' checks local and interstate lines alike.
            qry = " select * from (select dated,vchno,vchcode,vchtype,seriescode,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,"
            qry = qry & " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate , cgstper,"
            qry = qry & " (select v2 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Exportrate,"
            qry = qry & " (select v3 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Localrate "
            qry = qry & " from GSTSummary  where vchtype in(2,10) "
            qry = qry & " and dated >= " & DateField(CType(ReportFilters.Item(0), Date), 0, False) & "  and dated <= " & DateField(CType(ReportFilters.Item(1), Date), 0, False) & ""
            qry = qry & " )  as v  order  by dated "

            Rs_Bil = New ADODB.Recordset
            Rs_Bil = QueryExecutor.RunSqlQueryReturn(qry, 1)

            advcnt = 1
            Dim locttaxrt As Double
            Dim ItemTaxRate1 As Double
            Dim Cgstpert As Double
            Do Until Rs_Bil.EOF()
                If AppGlobals.reportAbort = True Then Rs_Bil.Close() : Exit Sub
                PrgressBar.Value = CInt((advcnt / Rs_Bil.RecordCount) * 100)
                advcnt = advcnt + 1
                tot_row(0) = "" : tot_row(1) = "" : tot_row(2) = "" : tot_row(3) = "" : tot_row(4) = ""
                tot_row(5) = "" : tot_row(6) = "" : tot_row(7) = "" : tot_row(8) = "" : tot_row(9) = ""
                tot_row(10) = "" : tot_row(11) = "" : tot_row(12) = "" : tot_row(13) = "" : tot_row(14) = ""
                tot_row(15) = "" : tot_row(16) = "" : advc_total = 0
                ' These are reset on every row, so a null field in this record reads as 0 and no
                ' value carries over from the previous record.
                Cgstpert = 0 : ItemTaxRate1 = 0 : locttaxrt = 0
                If Not IsDBNull(Rs_Bil.Fields("Cgstper").Value) Then Cgstpert = Rs_Bil.Fields("Cgstper").Value
                If Not IsDBNull(Rs_Bil.Fields("taxrate").Value) Then ItemTaxRate1 = Rs_Bil.Fields("taxrate").Value
                If Not IsDBNull(Rs_Bil.Fields("Localrate").Value) Then locttaxrt = Rs_Bil.Fields("Localrate").Value
                ' A line is listed if either test fails. For example, Cgstper 13, taxrate 13 and
                ' Localrate 0 is listed because the local rate differs, even though the CGST
                ' percentage matches.
                If Cgstpert <> ItemTaxRate1 Or locttaxrt <> ItemTaxRate1 Then

                    If AppGlobals.Comp_CompanyDateType = ADBS And AppGlobals.DateSettingRomanout = False Then
                        tot_row(advc_total) = ConvertADToBS(CType(Rs_Bil.Fields("dated").Value, Date))
                    Else
                        tot_row(advc_total) = Format(CType(Rs_Bil.Fields("dated").Value, Date), "dd-MM-yyyy")
                    End If
                    advc_total = advc_total + 1
                    tot_row(advc_total) = VoucherInfo.Vchtype2LongName(Rs_Bil.Fields("vchtype").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = Trim(Rs_Bil.Fields("vchno").Value)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = CType(Rs_Bil.Fields("item_name").Value, String)
                    advc_total = advc_total + 1
                    ' In this mode the Item Tax Rate column shows the v3 local rate, and the Vch.
                    ' Tax Rate column shows taxrate.
                    tot_row(advc_total) = AmountFormat(locttaxrt, 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(ItemTaxRate1, Double), 2)
                    advc_total = advc_total + 1

                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("ActualAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    tot_row(advc_total) = AmountFormat(CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    If Len(Trim(Throw_Total_Footer(advc_total))) = 0 Then
                        Throw_Total_Footer(advc_total) = 0
                    End If
                    Throw_Total_Footer(advc_total) = AmountFormat(CType(Throw_Total_Footer(advc_total), Double) + CType(Rs_Bil.Fields("CGSTAmt").Value, Double), 2)
                    advc_total = advc_total + 1
                    bm_item = New ListViewItem(tot_row)
                    bm_item.Tag = Rs_Bil.Fields("Vchcode").Value & ";" & Rs_Bil.Fields("Vchtype").Value & ";" & Rs_Bil.Fields("seriescode").Value & ";"
                    MastList.Items.Add(bm_item)


                End If
                Rs_Bil.MoveNext()
            Loop
            Rs_Bil.Close()
        End If

        ' A normal finish leaves reportAbort True and hides the progress bar, the same end state
        ' as the guard at the top. An abort inside a loop exits before this line runs.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Applies the same refresh guard as the purchase loader, then passes every argument unchanged
    ''' to the loader for the selected mode. Heading, columns, rows and totals are all left to that
    ''' loader.
    ''' </summary>
    Public Sub LoadVATReports_InvalidTaxRateSale(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If

        ' The "Import" filter value goes to the loader named Export. Any value other than these
        ' three loads nothing.
        If ReportFilters.Item(2) = "Local" Then
            LoadVATReports_InvalidTaxRateSaleLocal(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters.Item(2) = "Import" Then
            LoadVATReports_InvalidTaxRateSaleExport(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters.Item(2) = "Combined" Then
            LoadVATReports_InvalidTaxRateSalecombined(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If

        ' Unlike the purchase loader, the flag is set only after the chosen loader returns. It is
        ' set even when no mode matched, so the next call with the refresh box ticked is skipped.
        ReportReload = True

    End Sub


End Class
