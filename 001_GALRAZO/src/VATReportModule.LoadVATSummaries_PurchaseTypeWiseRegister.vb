' Builds a purchase register in a ListView, one row per voucher of types 2 and 10 from GSTSummary,
' within the date range in ReportFilters(0) and ReportFilters(1). When ReportFilters(2) is "ONE",
' it is narrowed to the purchase type named in ReportFilters(3). Each amount column is also added
' into the caller's Throw_Total_Footer array by column index, so the caller reads the totals from
' there. The ReportReload argument and the shared reportAbort and tmpentercnt flags control
' whether a call rebuilds the list or returns early, and whether a running load stops.
Partial Public Class VATReportModule

    Public Sub LoadVATSummaries_PurchaseTypeWiseRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                                                                        ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                                                        ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Long

        ' If the refresh box is checked and ReportReload is already True, nothing is rebuilt: the
        ' flags are set and the progress bar is hidden. Otherwise ReportReload is set to True, so
        ' the next call made with the box checked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
            LableHading.Text = "Purchase Type Wise Register"

            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            ShowHideListviewFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim I As Double = 0
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("VchNo.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Account", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amount", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Purchase Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Amount", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Other Amount", 160, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The details view, grid lines and full-row select are set again after this call, so
            ' the list ends in those modes whatever the call changes.
            Call LoadMRUClaSubClaDesigns("VATSummaries_PurchaseTypeWiseRegister", MastList) : Dim STR(50) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            If ReportFilters.Item(2) = "ONE" Then
                Lbl_Header2.Text = "Purchase Type : " & ReportFilters.Item(3)
            Else
                Lbl_Header2.Text = "Purchase Type : All"
            End If
            ' Dates in the header and in each row use ConvDateForDisplay only under this company
            ' setting; otherwise they are printed as dd-MM-yyyy.
            If Comp_CompanyDateType = newFY And DateSettingRomanout = False Then
                Lbl_Header3.Text = "From : " & ConvDateForDisplay(CDate(ReportFilters.Item(0))) & " To : " & ConvDateForDisplay(CDate(ReportFilters.Item(1)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")

            End If
            Dim DebitCreditSeparatly As ListViewItem
            ' Each grouped row is one voucher. Account and type names come from Master1. total_amt
            ' sums Tran1 amounts for the voucher, taxable_amt sums the taxamt column, and taxamt
            ' sums the CGST, SGST and IGST amounts.
            Dim TmpSql As String = " select vchcode , vchno,dated,seriescode,vchtype,"
            TmpSql = TmpSql & " (select name from Master1 as m where Code=gstsummary.PartyCode) as Account_name,"
            TmpSql = TmpSql & "  (select name from Master1 as m where Code= GSTSummary.STPTCode) as type,"
            TmpSql = TmpSql & " (select SUM(amount) from Tran1 where tran1.vchcode=GSTSummary.VchCode) as total_amt, "
            TmpSql = TmpSql & " SUM(actualamt) as sale_amt,SUM(taxamt) as taxable_amt,SUM(cgstamt+sgstamt+igstamt) as taxamt"
            TmpSql = TmpSql & " from GSTSummary where  vchtype in(2,10) "
            ' Both ends of the date range are inclusive.
            TmpSql = TmpSql & " and dated >= " & FormatDateForDatabase(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatDateForDatabase(CDate(ReportFilters.Item(1)), 0, False) & ""

            ' Only "ONE" adds a condition. "All" and any other value leave the query unfiltered by
            ' type.
            If ReportFilters.Item(2) = "All" Then
                TmpSql = TmpSql & " "
            ElseIf ReportFilters.Item(2) = "ONE" Then
                TmpSql = TmpSql & " and STPTCode in (" & MasterData.MasterName2Code(ReportFilters.Item(3), 14, 0) & ")"
            End If
            ' PartyCode and STPTCode are in the GROUP BY so the per-row Master1 lookups can refer
            ' to them.
            TmpSql = TmpSql & " group by VchCode,VchNo,Dated,SeriesCode,vchtype,PartyCode,STPTCode "
            Dim EXrs As ADODB.Recordset = New ADODB.Recordset
            EXrs = QueryExecutor.RunSqlQueryReturn(TmpSql, 1)
            tmpcnt = 1
            While Not EXrs.EOF

                ' The flag is checked before each row. When it is set, the recordset is closed and
                ' the method returns with only the rows added so far, leaving the progress bar
                ' visible.
                If reportAbort = True Then
                    EXrs.Close()
                    Exit Sub
                End If
                ' tmpcnt starts at 1, so the bar shows the record being handled. For example, the
                ' 3rd of 12 records gives (3/12)*100 = 25.
                PrgressBar.Value = (tmpcnt / EXrs.RecordCount) * 100
                ' Only slots 0 to 10 are cleared. The row uses slots 0 to 8.
                tmpcnt = tmpcnt + 1 : STR(0) = "" : STR(1) = "" : STR(2) = "" : STR(3) = "" : STR(4) = "" : STR(5) = "" : STR(6) = "" : STR(7) = "" : STR(8) = "" : STR(9) = "" : STR(10) = ""
                I = 0 : Dim TaxableAmt As Double = 0 : Dim TaxAmout As Double = 0 : Dim OtherAmt As Double = 0
                Dim MinusTaxableAmt As Double = 0 : Dim MinusTaxAmt As Double = 0
                If Comp_CompanyDateType = newFY And DateSettingRomanout = False Then
                    STR(I) = ConvDateForDisplay(CDate(EXrs.Fields("dated").Value))
                Else
                    STR(I) = Format(CDate(EXrs.Fields("dated").Value), "dd-MM-yyyy")
                End If
                I = I + 1 : STR(I) = Trim(EXrs.Fields("vchno").Value)
                I = I + 1 : STR(I) = EXrs.Fields("Account_name").Value
                I = I + 1 : STR(I) = EXrs.Fields("type").Value
                I = I + 1
                ' A null amount leaves its cell blank and adds nothing to the footer. A blank
                ' footer slot starts at 0. The running total is rounded to 2 decimals, while the
                ' cell uses the company's decimal places.
                If IsDBNull(EXrs.Fields("total_amt").Value) = False Then
                    STR(I) = CurrencyFormat(EXrs.Fields("total_amt").Value, objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + CDbl(EXrs.Fields("total_amt").Value), 2)
                End If
                I = I + 1
                If IsDBNull(EXrs.Fields("sale_amt").Value) = False Then
                    STR(I) = CurrencyFormat(EXrs.Fields("sale_amt").Value, objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + CDbl(EXrs.Fields("sale_amt").Value), 2)
                End If
                I = I + 1
                If IsDBNull(EXrs.Fields("taxable_amt").Value) = False Then
                    STR(I) = CurrencyFormat(EXrs.Fields("taxable_amt").Value, objCompanySettings.CurrencyDecimalPlace)
                    ' The rounded values, and their negatives, are kept for the Other Amount
                    ' calculation below.
                    TaxableAmt = CurrencyFormat(EXrs.Fields("taxable_amt").Value, objCompanySettings.CurrencyDecimalPlace)
                    MinusTaxableAmt = CurrencyFormat(EXrs.Fields("taxable_amt").Value * (-1), objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + CDbl(EXrs.Fields("taxable_amt").Value), 2)
                End If
                I = I + 1
                If IsDBNull(EXrs.Fields("taxamt").Value) = False Then
                    STR(I) = CurrencyFormat(EXrs.Fields("taxamt").Value, objCompanySettings.CurrencyDecimalPlace)
                    TaxAmout = CurrencyFormat(EXrs.Fields("taxamt").Value, objCompanySettings.CurrencyDecimalPlace)
                    MinusTaxAmt = CurrencyFormat(EXrs.Fields("taxamt").Value * (-1), objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + CDbl(EXrs.Fields("taxamt").Value), 2)
                End If
                I = I + 1
                ' For type 2, Other Amount is total minus (taxable + tax); for example, 1180 -
                ' (1000 + 180) = 0. For every other type (here type 10), the negated figures are
                ' subtracted, which adds them: 500 - (-1000 + -180) = 1680. A null total counts as
                ' 0 here, although its own cell was left blank.
                If EXrs.Fields("vchtype").Value = 2 Then
                    OtherAmt = IIf(IsDBNull(EXrs.Fields("total_amt").Value), 0, EXrs.Fields("total_amt").Value) - (TaxableAmt + TaxAmout)
                    STR(I) = CurrencyFormat(OtherAmt, objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + OtherAmt, 2)
                    I = I + 1
                Else
                    OtherAmt = IIf(IsDBNull(EXrs.Fields("total_amt").Value), 0, EXrs.Fields("total_amt").Value) - (MinusTaxableAmt + MinusTaxAmt)
                    STR(I) = CurrencyFormat(OtherAmt, objCompanySettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = CurrencyFormat(Throw_Total_Footer(I) + OtherAmt, 2)
                    I = I + 1
                End If

                ' The whole STR array becomes the item. The first element is the item text and the
                ' rest become subitems, but only the first nine have columns.
                DebitCreditSeparatly = New ListViewItem(STR)
                ' The Tag holds voucher code, series code and voucher type, each followed by a
                ' semicolon, for example "15;3;2;".
                DebitCreditSeparatly.Tag = EXrs.Fields("Vchcode").Value & ";" & EXrs.Fields("seriescode").Value & ";" & EXrs.Fields("vchtype").Value & ";"
                MastList.Items.Add(DebitCreditSeparatly)
                EXrs.MoveNext()
            End While
            EXrs.Close()

            ' Both flags are left True after a full load, as on the early-exit path.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub

End Class
