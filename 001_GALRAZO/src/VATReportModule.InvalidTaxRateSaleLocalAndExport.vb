' Builds two ListView reports of sale voucher lines whose tax rate disagrees with a reference
' rate: one for lines flagged localinterstate 0 and one for lines flagged 1. Each method first
' guards against a repeat load. It then resets MastList to eight columns, writes the date range
' into Lbl_Header2 and queries GSTSummary for voucher types 9 and 3 in that range. It adds a row
' for each mismatching record while summing the amount and tax columns into Throw_Total_Footer.
' Both methods share AppGlobals.reportAbort as a stop signal, checked on each record and set true
' when done, and ReportReload, which the caller keeps between calls.
Imports GALRAZO.CommonModule
Imports ADODB
Partial Public Class VATReportModule

    ''' <summary>
    ''' Fills MastList with lines flagged localinterstate 0 whose item-linked rate differs from the
    ''' rate stored on the line. ReportFilters(0) and ReportFilters(1) must hold the start and end
    ''' dates, and Throw_Total_Footer slots 6 and 7 end up holding the running sale and tax totals.
    ''' </summary>
    Public Sub LoadVATReports_InvalidTaxRateSaleLocal(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Entries As Long


        ' When refresh is ticked and a load has already happened, this only signals any running
        ' loop to stop through reportAbort, hides the progress bar and returns, so the rows
        ' already shown stay in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before loading so the next refresh-ticked call takes the early exit above; the
        ' parameter is ByRef, so the caller keeps the flag.
        ReportReload = True


        LableHading.Text = "Invalid Tax Rate In Sale"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The totals below are added onto whatever Throw_Total_Footer holds after this call.
        ShowReportInitializeHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim FieldCnt As Double = 0
        ' Column order matches SFields indexes 0 to 7 filled for each row, and indexes 6 and 7 are
        ' also the footer total slots.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)

        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Rate", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Vch. Sale Amount", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Amount", 160, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FormatFields("VATReports_InvalidTaxRateSaleLocal", MastList)


        Dim SSQL As String
        Dim SFields() As String = New String(50) {}

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Miladi company dates with Roman output off go through DateToString; every other setting
        ' uses fixed dd-MM-yyyy, and each row's date follows the same rule.
        If AppGlobals.Comp_CompanyDateType = MiladiDate And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & DateToString(CDate(ReportFilters(0))) & " To : " & DateToString(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' Reads every line of voucher types 9 and 3 in the inclusive date range, sorted by date.
        ' The type and item names come from master1 lookups, and Itemtax_rate is column v3 of the
        ' master1 row named by the item's v40. The rate comparison happens in the loop, not in
        ' SQL.
        SSQL = " select dated,vchno,vchcode,vchtype,seriescode,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,localinterstate,"
        SSQL = SSQL & " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate,"
        SSQL = SSQL & " (select v3 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Itemtax_rate from GSTSummary where vchtype in(9,3)"
        SSQL = SSQL & " and dated >= " & SQLConvertDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQLConvertDate(CDate(ReportFilters(1)), 0, False)
        SSQL = SSQL & " order  by dated"
        Dim ADORec As New Recordset
        ADORec = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
        Entries = 1
        ' reportAbort is not cleared here, so the caller must reset it before calling or the loop
        ' stops at the first record; setting it during DoEvents halts the load midway.
        Do While Not ADORec.EOF
            If AppGlobals.reportAbort = True Then Exit Sub
            ' Progress is the share of records read so far; for example, the 3rd of 12 records
            ' gives 25.
            PrgressBar.Value = (Entries / ADORec.RecordCount) * 100
            Entries = Entries + 1
            ' Only slots 0 to 16 are blanked, and a row fills 0 to 7.
            SFields(0) = ""
            SFields(1) = ""
            SFields(2) = ""
            SFields(3) = ""
            SFields(4) = ""
            SFields(5) = ""
            SFields(6) = ""
            SFields(7) = ""
            SFields(8) = ""
            SFields(9) = ""
            SFields(10) = ""
            SFields(11) = ""
            SFields(12) = ""
            SFields(13) = ""
            SFields(14) = ""
            SFields(15) = ""
            SFields(16) = ""
            FieldCnt = 0
            Dim ItemTaxRate As Double = 0
            ' A null item rate counts as 0, so a line with no linked rate and a voucher rate of 5
            ' is still listed as a mismatch.
            If Not IsDBNull(ADORec.Fields("Itemtax_rate").Value) Then ItemTaxRate = ADORec.Fields("Itemtax_rate").Value
            ' Only localinterstate 0 lines with differing rates become rows; every other record
            ' just advances the cursor.
            If ItemTaxRate <> ADORec.Fields("taxrate").Value And ADORec.Fields("localinterstate").Value = 0 Then

                If AppGlobals.Comp_CompanyDateType = MiladiDate And AppGlobals.DateSettingRomanout = False Then
                    SFields(FieldCnt) = DateToString(CDate(ADORec.Fields("dated").Value))
                Else
                    SFields(FieldCnt) = Format(CDate(ADORec.Fields("dated").Value), "dd-MM-yyyy")
                End If
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = MasterData.Vchtype2LongName(ADORec.Fields("vchtype").Value)
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = Trim(ADORec.Fields("vchno").Value)
                FieldCnt = FieldCnt + 1

                SFields(FieldCnt) = (ADORec.Fields("item_name").Value)
                FieldCnt = FieldCnt + 1


                SFields(FieldCnt) = GetAmountDecimalString(ItemTaxRate, 2)
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("taxrate").Value, 2)
                FieldCnt = FieldCnt + 1
                ' Amounts are sign-flipped for display and totals, so a stored -250 shows and adds
                ' as 250.00.
                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("ActualAmt").Value * (-1), 2)
                ' A blank footer slot is seeded with 0 so CDbl gets a number. For example, ""
                ' becomes 0, then 0 + 250 gives "250.00", and a later 100 gives "350.00".
                If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = 0
                Throw_Total_Footer(FieldCnt) = GetAmountDecimalString(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(ADORec.Fields("ActualAmt").Value * (-1)), 2)
                FieldCnt = FieldCnt + 1

                ' The tax column is built the same way and totalled in slot 7.
                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("CGSTAmt").Value * (-1), 2)
                If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = 0
                Throw_Total_Footer(FieldCnt) = GetAmountDecimalString(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(ADORec.Fields("CGSTAmt").Value * (-1)), 2)
                FieldCnt = FieldCnt + 1


                ' The item takes the whole SFields array, so the first eight slots fill the eight
                ' columns in order.
                Dim SLItem As New ListViewItem(SFields)


                ' Tag holds "vchcode;vchtype;seriescode;" with a trailing semicolon, for example
                ' "1042;9;3;", so the voucher key travels with the row.
                SLItem.Tag = ADORec.Fields("Vchcode").Value & ";" & ADORec.Fields("Vchtype").Value & ";" & ADORec.Fields("seriescode").Value & ";"

                MastList.Items.Add(SLItem)

            End If
            ' MoveNext runs for every record, listed or not, so skipped rows still advance the
            ' loop and the progress count.
            ADORec.MoveNext()
        Loop
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Marking the run finished through reportAbort means a later call made without resetting
        ' it stops at its first record.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Same layout and flow as the local report, but it selects lines flagged localinterstate 1 and
    ''' compares the line's Cgstper to taxrate. The item-linked rate, read from column v2 here, is
    ''' only displayed.
    ''' </summary>
    Public Sub LoadVATReports_InvalidTaxRateSaleExport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Entries As Long

        ' Same repeat-load guard as the local report.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True


        LableHading.Text = "Invalid Tax Rate In Sale"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ShowReportInitializeHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim FieldCnt As Double = 0
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)

        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Tax Rate", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Rate", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Vch. Sale Amount", 160, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. Tax Amount", 160, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Uses its own report key, so this report's field formatting is looked up separately from
        ' the local one.
        FormatFields("VATReports_InvalidTaxRateSaleExport", MastList)

        Dim SSQL As String
        Dim SFields() As String = New String(50) {}

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        If AppGlobals.Comp_CompanyDateType = MiladiDate And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & DateToString(CDate(ReportFilters(0))) & " To : " & DateToString(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' Adds Cgstper to the selected columns, because the row test below uses it.
        SSQL = " select Cgstper,dated,vchno,vchcode,vchtype,seriescode,(select name from master1 as m where m.code=GSTSummary.vchtype) as nametype,localinterstate,"
        SSQL = SSQL & " ActualAmt, CGSTAmt,(select name from master1 as m where m.code=GSTSummary.itemcode ) as item_name,taxrate,"
        SSQL = SSQL & " (select v2 from master1 where code in(select v40 from master1 where code=GSTSummary.itemcode)) as Itemtax_rate from GSTSummary where vchtype in(9,3)"
        SSQL = SSQL & " and dated >= " & SQLConvertDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQLConvertDate(CDate(ReportFilters(1)), 0, False)
        SSQL = SSQL & " order  by dated"
        Dim ADORec As New Recordset
        ADORec = QueryExecutor.RunSqlQueryReturn(SSQL, 1)
        Entries = 1
        Do While Not ADORec.EOF
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (Entries / ADORec.RecordCount) * 100
            Entries = Entries + 1
            SFields(0) = ""
            SFields(1) = ""
            SFields(2) = ""
            SFields(3) = ""
            SFields(4) = ""
            SFields(5) = ""
            SFields(6) = ""
            SFields(7) = ""
            SFields(8) = ""
            SFields(9) = ""
            SFields(10) = ""
            SFields(11) = ""
            SFields(12) = ""
            SFields(13) = ""
            SFields(14) = ""
            SFields(15) = ""
            SFields(16) = ""
            FieldCnt = 0
            ' Here Itemtax_rate never decides inclusion; a line is listed only when Cgstper and
            ' taxrate differ on a localinterstate 1 line.
            If ADORec.Fields("Cgstper").Value <> ADORec.Fields("taxrate").Value And ADORec.Fields("localinterstate").Value = 1 Then

                If AppGlobals.Comp_CompanyDateType = MiladiDate And AppGlobals.DateSettingRomanout = False Then
                    SFields(FieldCnt) = DateToString(CDate(ADORec.Fields("dated").Value))
                Else
                    SFields(FieldCnt) = Format(CDate(ADORec.Fields("dated").Value), "dd-MM-yyyy")
                End If
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = MasterData.Vchtype2LongName(ADORec.Fields("vchtype").Value)
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = Trim(ADORec.Fields("vchno").Value)
                FieldCnt = FieldCnt + 1

                SFields(FieldCnt) = (ADORec.Fields("item_name").Value)
                FieldCnt = FieldCnt + 1


                ' A null item rate is shown as 0.00 rather than passed on as DBNull.
                SFields(FieldCnt) = GetAmountDecimalString(If(IsDBNull(ADORec.Fields("Itemtax_rate").Value), 0, ADORec.Fields("Itemtax_rate").Value), 2)
                FieldCnt = FieldCnt + 1
                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("taxrate").Value, 2)
                FieldCnt = FieldCnt + 1
                ' Same sign flip and footer totals in slots 6 and 7 as the local report.
                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("ActualAmt").Value * (-1), 2)
                If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = 0
                Throw_Total_Footer(FieldCnt) = GetAmountDecimalString(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(ADORec.Fields("ActualAmt").Value * (-1)), 2)
                FieldCnt = FieldCnt + 1

                SFields(FieldCnt) = GetAmountDecimalString(ADORec.Fields("CGSTAmt").Value * (-1), 2)
                If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = 0
                Throw_Total_Footer(FieldCnt) = GetAmountDecimalString(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(ADORec.Fields("CGSTAmt").Value * (-1)), 2)
                FieldCnt = FieldCnt + 1


                Dim SLItem As New ListViewItem(SFields)


                ' Same "vchcode;vchtype;seriescode;" tag format as the local report.
                SLItem.Tag = ADORec.Fields("Vchcode").Value & ";" & ADORec.Fields("Vchtype").Value & ";" & ADORec.Fields("seriescode").Value & ";"

                MastList.Items.Add(SLItem)

            End If
            ADORec.MoveNext()
        Loop
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Same completion state as the local report: reportAbort is set true and the progress bar
        ' is hidden.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
