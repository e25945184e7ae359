' Fills a ListView with two VAT reports read through ADODB from the GSTSummary table: a purchase
' summary grouped by STPTCode, tax rate and localinterstate, and a per-voucher sale listing for
' one localinterstate value and rate. Both loaders follow the same path: return early when a
' refresh is pending, clear the list and reset the header and footer labels, add columns, write
' the date range header, run one SQL query, and turn each record into a row. Each numeric column
' is also summed into Throw_Total_Footer, using the column index as the slot. The shared
' reportAbort flag can stop a fill early, and both loaders finish by setting reportAbort and
' tmpentercnt and hiding the progress bar.
Imports ADODB

Partial Public Class VATReportModule

    ''' <summary>
    ''' Builds the Purchase VAT Summary with one row per STPTCode, rate and localinterstate. Each
    ''' row has a label, purchase and tax, purchase return and tax, and net columns.
    ''' ReportFilters(0) and ReportFilters(1) give the date range, and both ends are included in the
    ''' SQL.
    ''' </summary>
    Public Sub LoadVATSummaries_PurchaseVATSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' ReportReload is ByRef and is set True on every run that gets past this check. With the
        ' refresh box ticked, a second call therefore only ends the report state and returns,
        ' keeping the rows already shown.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        Dim rs As Recordset
        Dim tmpsql As String

        LableHading.Text = "Purchase VAT Summary"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Runs before any total is added, because each later step adds onto whatever
        ' Throw_Total_Footer already holds in that column's slot.
        Call ResetPrevious(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim ColCnt As Double = 0

        MastList.Columns.Add("Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Purchase", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Purchase Return", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett Purchase", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett Tax", 160, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call ProcessToolBarVisibility("VATSummaries_PurchaseVATSummary", MastList)

        ' The array has 51 slots but only seven columns exist. The ListViewItem built from it
        ' carries the extra blank slots as subitems that have no column to show in.
        Dim MasterArr(50) As String

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        If Comp_CompanyDateType = DateSettingEnglish And DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " + MDATE(CDate(ReportFilters(0))) + " To : " + MDATE(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' VchType 2 fills the Purchase columns and VchType 10 fills the Purchase Return columns.
        ' Each total is the type's at the row's rate within the range.
        Dim RateInRange As String = " and m.taxrate=GSTSummary.taxrate and m.dated >= " & SqlDate(CDate(ReportFilters(0)), 0, False) & " and m.dated <= " & SqlDate(CDate(ReportFilters(1)), 0, False)
        ' Each amount is a correlated subquery on the same table, matched to the outer row's
        ' STPTCode and rate and limited to the same date range. The outer GROUP BY therefore only
        ' decides which rows appear.
        tmpsql = " select STPTCode,taxrate,taxrate,localinterstate,"
        tmpsql = tmpsql + " (select name from Master1 where Master1.Code=GSTSummary.STPTCode) as name,"
        tmpsql = tmpsql + " (select SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=2" & RateInRange & ") as sale_amt,"
        tmpsql = tmpsql + " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=2" & RateInRange & ")  as tax_amt,"
        tmpsql = tmpsql + " (select  SUM(taxamt) from GSTSummary as m where m.STPTCode =GSTSummary.STPTCode and VchType=10" & RateInRange & ") as salereturn_amt,"
        tmpsql = tmpsql + " (select SUM(igstamt+cgstamt+sgstamt) from GSTSummary as m where m.STPTCode=GSTSummary.STPTCode and VchType=10" & RateInRange & ")  as salereturntax_amt "
        tmpsql = tmpsql + " from GSTSummary where vchtype in(2,10) "

        ' SqlDate turns the two filter dates into SQL literals, and the range is inclusive at both
        ' ends.
        tmpsql = tmpsql + " and dated >= " & SqlDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(1)), 0, False) & ""


        ' There is one row per STPTCode, rate and local/import combination.
        tmpsql = tmpsql + " group by STPTCode,taxrate,localinterstate order by STPTCode  "


        rs = New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)

        RecCnt = 1
        While Not rs.EOF
            ' reportAbort is checked once per record. If it is set elsewhere, the method returns
            ' with only the rows added so far in the list.
            If reportAbort = True Then Exit Sub
            ' The bar shows the share of records processed so far. For example, the 3rd of 12
            ' records gives 3 / 12 * 100 = 25.
            PrgressBar.Value = (RecCnt / rs.RecordCount) * 100
            RecCnt = RecCnt + 1

            ' Slots 0 to 10 are blanked for each record. A NULL amount then leaves its cell empty
            ' instead of showing the previous row's value.
            MasterArr(0) = ""
            MasterArr(1) = ""
            MasterArr(2) = ""
            MasterArr(3) = ""
            MasterArr(4) = ""
            MasterArr(5) = ""
            MasterArr(6) = ""
            MasterArr(7) = ""
            MasterArr(8) = ""
            MasterArr(9) = ""
            MasterArr(10) = ""
            ColCnt = 0

            ' These hold the raw sums for the net columns and are reset to 0 for each row, so a
            ' NULL field counts as zero in the net totals.
            Dim SaleShareAmt, TaxShareAmt, SalereturnAmt, SalereturntaxAmt As Double

            SalereturnAmt = 0

            SaleShareAmt = 0

            TaxShareAmt = 0

            SalereturntaxAmt = 0

            ' localinterstate 0 gives a label such as "Local-5%" for rate 5, and any other value
            ' gives "Import-5%".
            If rs!localinterstate = 0 Then
                MasterArr(ColCnt) = "Local" & "-" & rs!taxrate & "" & "%"
            Else
                MasterArr(ColCnt) = "Import" & "-" & rs!taxrate & "" & "%"
            End If

            ColCnt = ColCnt + 1

            If IsDBNull(rs!sale_amt.Value) = False Then
                MasterArr(ColCnt) = RoundWithTax(rs!sale_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                SaleShareAmt = rs!sale_amt
                ' A blank footer slot is set to 0 first so that CDbl does not fail on an empty
                ' string. The running sum then goes through RoundWithTax with 2 places, while
                ' cells use CurrencyDecimalPlace.
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!sale_amt), 2)

            End If
            ColCnt = ColCnt + 1


            If IsDBNull(rs!tax_amt.Value) = False Then
                MasterArr(ColCnt) = RoundWithTax(rs!tax_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                TaxShareAmt = rs!tax_amt
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!tax_amt), 2)
            End If
            ColCnt = ColCnt + 1

            If IsDBNull(rs!salereturn_amt.Value) = False Then
                ' Return cells show the sum negated, but SalereturnAmt keeps the raw sum for the
                ' net column.
                MasterArr(ColCnt) = RoundWithTax(rs!salereturn_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!salereturn_amt * -1), 2)
                SalereturnAmt = rs!salereturn_amt
            End If
            ColCnt = ColCnt + 1

            If IsDBNull(rs!salereturntax_amt.Value) = False Then
                MasterArr(ColCnt) = RoundWithTax(rs!salereturntax_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                SalereturntaxAmt = rs!salereturntax_amt
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!salereturntax_amt * -1), 2)
            End If
            ColCnt = ColCnt + 1

            'Calculation of Sale Total
            Dim SaleTotal As Double = SaleShareAmt + SalereturnAmt
            ' Net adds the raw return sum, not the negated cell value. With a purchase sum of 1000
            ' and a return sum of -200, the return cell shows 200 and net purchase is 800.
            MasterArr(ColCnt) = RoundWithTax(SaleTotal, DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
            Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + SaleTotal, 2)
            ColCnt = ColCnt + 1

            'Calculation of Tax Total
            Dim TaxTotal As Double = TaxShareAmt + SalereturntaxAmt
            MasterArr(ColCnt) = RoundWithTax(TaxTotal, DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
            Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + TaxTotal, 2)
            ColCnt = ColCnt + 1
            ' Every slot of MasterArr is copied into the item in column order, so ColCnt must
            ' advance in step with the columns added above.
            Dim ListItems As New ListViewItem(MasterArr)
            ' After the prefix, the Tag holds from-date, to-date, localinterstate and rate. This
            ' is the same order the sale loader reads as ReportFilters(0) to ReportFilters(3).
            ListItems.Tag = "VATSummaries_Purchase;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & rs.Fields("localinterstate").Value & ";" & rs.Fields("taxrate").Value & ";"
            MastList.Items.Add(ListItems)
            rs.MoveNext()
        End While

        ' Setting reportAbort here leaves the flag raised after a normal finish as well as after
        ' an abort.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

        Exit Sub


    End Sub

    ''' <summary>
    ''' Lists sale vouchers of VchType 9 and 3 for one localinterstate value and one rate within a
    ''' date range. ReportFilters(0) and ReportFilters(1) are the dates, ReportFilters(2) is the
    ''' localinterstate value and ReportFilters(3) is the rate.
    ''' </summary>
    Public Sub LoadVATSummaries_Sales(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' This has the same pending-refresh guard as the purchase loader: it returns without
        ' querying when ReportReload is already True and the box is ticked.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        Dim ColCnt As Double

        Dim rs As Recordset
        Dim tmpsql As String

        LableHading.Text = "Sale"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        Call ResetPrevious(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ColCnt = 0

        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchNo.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party", 120, HorizontalAlignment.Left)

        MastList.Columns.Add("Sale Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax Amount", 120, HorizontalAlignment.Right)

        MastList.Columns.Add("Material Center", 160, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call ProcessToolBarVisibility("VATSummaries_Sales", MastList)

        Dim MasterArr(50) As String


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        If Comp_CompanyDateType = DateSettingEnglish And DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " + MDATE(CDate(ReportFilters(0))) + " To : " + MDATE(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If


        tmpsql = " select vchcode , vchno,dated,seriescode,vchtype,"
        tmpsql = tmpsql + " (select name from Master1 as m where Code=gstsummary.PartyCode) as Account_name,"
        ' The material center name is looked up through the v2 codes in tran1 for the same voucher
        ' code.
        tmpsql = tmpsql + " (select name from master1 where code in(select v2 from tran1 where tran1.vchcode=gstsummary.VchCode)) as material_center,"
        tmpsql = tmpsql + "    SUM(actualamt) as sale_amt,SUM(cgstamt+sgstamt+igstamt) as taxamt"

        ' The localinterstate value and the rate are concatenated into the SQL text just as they
        ' sit in ReportFilters.
        tmpsql = tmpsql + "     from GSTSummary where  vchtype in(9,3) and localinterstate=" & ReportFilters(2) & " and taxrate =" & ReportFilters(3) & ""

        tmpsql = tmpsql + " and dated >= " & SqlDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(1)), 0, False) & ""

        ' Grouping also by STPTCode and itemCode gives one row per voucher for each such pair. A
        ' voucher with several pairs therefore shows on several rows, each with its own partial
        ' sums.
        tmpsql = tmpsql + "  group by VchCode,VchNo,Dated,SeriesCode,vchtype,PartyCode,STPTCode,itemCode order by dated "

        rs = New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)

        RecCnt = 1
        While Not rs.EOF
            If reportAbort = True Then Exit Sub
            ' Progress uses the same record-count ratio as the purchase loader, so 6 of 24 records
            ' gives 25.
            PrgressBar.Value = (RecCnt / rs.RecordCount) * 100
            RecCnt = RecCnt + 1

            MasterArr(0) = ""
            MasterArr(1) = ""
            MasterArr(2) = ""
            MasterArr(3) = ""
            MasterArr(4) = ""
            MasterArr(5) = ""
            MasterArr(6) = ""
            MasterArr(7) = ""
            MasterArr(8) = ""
            MasterArr(9) = ""
            MasterArr(10) = ""
            ColCnt = 0


            If Comp_CompanyDateType = DateSettingEnglish And DateSettingRomanout = False Then
                ' Row dates follow the same date-setting choice as the header range.
                MasterArr(ColCnt) = MDATE(CDate(rs!Dated))
            Else
                MasterArr(ColCnt) = Format(CDate(rs!Dated), "dd-MM-yyyy")
            End If

            ColCnt = ColCnt + 1


            MasterArr(ColCnt) = Trim(rs.Fields("vchno").Value)
            ColCnt = ColCnt + 1
            If IsDBNull(rs!Account_name.Value) = False Then MasterArr(ColCnt) = rs!Account_name.Value
            ColCnt = ColCnt + 1

            If IsDBNull(rs!sale_amt) = False Then
                ' Sale and tax sums are shown negated and are added negated to the footer totals.
                ' For example, a stored sum of -500 displays as 500.
                MasterArr(ColCnt) = RoundWithTax(rs!sale_amt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!sale_amt * -1), 2)
            End If
            ColCnt = ColCnt + 1

            If IsDBNull(rs!taxamt) = False Then
                MasterArr(ColCnt) = RoundWithTax(rs!taxamt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                Throw_Total_Footer(ColCnt) = RoundWithTax(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rs!taxamt * -1), 2)
            End If
            ColCnt = ColCnt + 1


            If IsDBNull(rs!material_center.Value) = False Then MasterArr(ColCnt) = rs!material_center.Value
            ColCnt = ColCnt + 1

            Dim ListItems As New ListViewItem(MasterArr)
            ' The Tag holds vchcode, seriescode and vchtype separated by semicolons, with a
            ' trailing semicolon.
            ListItems.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("seriescode").Value & ";" & rs.Fields("vchtype").Value & ";"
            MastList.Items.Add(ListItems)
            rs.MoveNext()
        End While


        ' The loader ends the same way as the purchase loader: the flags are raised and the bar is
        ' hidden, even when no records matched.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


        Exit Sub


    End Sub


End Class
