' Builds a creditor annexure in a ListView from purchase-type entries (VchType 2 and 10) in
' GSTSummary for the date range held in ReportFilters(0) and ReportFilters(1). For each party, a
' second query splits its tax amounts into service/goods and capital/other buckets. Two balance
' queries over master1 and tran2 then give its opening and closing balances. A party gets its own
' row only when its period purchase amount, opening balance or closing balance exceeds 100000, and
' its figures are added to the caller's Throw_Total_Footer strings. All other parties are summed
' into one final summary row whose Tag carries their comma-separated party codes.
Partial Public Class VATReportModule

    Public Sub LoadVATReports_VATAnnaxure13creditor(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Long

        ' When the refresh box is ticked and ReportReload is already True, the method only sets
        ' the finish flags and returns without rebuilding. Otherwise it sets ReportReload so the
        ' next refreshed call takes this early-exit path.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Creditor Annaxure"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        CreateHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Tax As Double = 0
        ' The nine columns take indices 0 to 8, and SubItem(0) to SubItem(8) fill them in the same
        ' order.
        MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Bal.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Service Purchase Others", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Service Purchase Capital", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Goods Purchase Others", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Goods Purchase Capital", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Purchase", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Bal.", 160, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        VATReportHeaders("VATReports_VATAnnaxure13creator", MastList)

        Dim SubItem(50) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The period header uses ShowDate only for AD-English companies without the roman-out
        ' setting; every other case gets a fixed dd-MM-yyyy format.
        If AppGlobals.Comp_CompanyDateType = ADEnglish And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & ShowDate(CDate(ReportFilters(0))) & " To : " & ShowDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format$(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format$(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Dim Item As ListViewItem

        ' The outer query returns one row per PartyCode that has type 2 or 10 entries in range,
        ' with the PAN from Master1.T12 and puchamt as that party's summed TaxAmt over the same
        ' filter.
        Dim sqlqry As String = "select Partycode,(select T12 from Master1 where code = GSTSummary.PartyCode) as pan,(select sum(TaxAmt) from GSTSummary as g1 "
        sqlqry = sqlqry & " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) and g1.dated >= " & SqlDate(CDate(ReportFilters(0)), 0, False) & " and g1.dated <= " & SqlDate(CDate(ReportFilters(1)), 0, False) & " )  as puchamt"
        sqlqry = sqlqry & " from GSTSummary where VchType in (2,10)   and dated >= " & SqlDate(CDate(ReportFilters(0)), 0, False) & "   and dated <=  " & SqlDate(CDate(ReportFilters(1)), 0, False) & "     group by PartyCode"

        Dim rs As New ADODB.Recordset

        rs = QueryExecutor.RunSqlQueryReturn(sqlqry, 1)

        Dim PurchasesOpeningValue As Double = 0
        Dim PurchasesVATAddTaxRCM As Double = 0
        Dim ClsngBalance As Double = 0
        Dim serpurch As Double = 0
        Dim PurchasesFromCompoVatAddTax As Double = 0
        Dim PurchasesFromUnregVatAddTax As Double = 0
        Dim PurchasesFromUnregValue As Double = 0
        Dim PurchasesFromCompoValue As Double = 0
        Dim PurchasesFromOthersVatAddTax As Double = 0
        Dim PurchasesFromOthers As Double = 0
        Dim TotalPurchasesAmount As Double = 0
        Dim PurchasesVATValueRCM As Double = 0
        Dim PurchasesReturnValue As Double = 0
        Dim PurchasesReturnVatAddTax As Double = 0
        Dim VatCategory As Integer = 0
        Dim PurchasesReturnList As String = ""
        Dim amtsign As String = ""
        Dim WrtDirectly As Boolean = False
        Dim puchsamt As Double = 0
        Dim RowPuchAmt As Double = 0
        Dim SqlQuery As String
        Dim LastPartyCode As Long = -1
        Dim rs1 As New ADODB.Recordset

        ' Progress is ReportRowNo / RecordCount * 100 taken before the increment, so with 4
        ' parties the bar reads 25, 50, 75 and then 100.
        ReportRowNo = 1
        While rs.EOF <> True
            ' An abort here leaves the loop at once, with no summary row added and the progress
            ' bar left as it is.
            If AppGlobals.reportAbort = True Then Exit Sub

            PrgressBar.Value = ReportRowNo / rs.RecordCount * 100
            ReportRowNo = ReportRowNo + 1

            ' Only the four bucket sums and the per-row fields are cleared per party; the balance
            ' values are overwritten by their own queries further down.
            SubItem(0) = ""
            SubItem(1) = ""
            SubItem(2) = ""
            SubItem(3) = ""
            SubItem(4) = ""
            SubItem(5) = ""
            SubItem(6) = ""
            SubItem(7) = ""
            SubItem(8) = ""
            SubItem(9) = ""
            SubItem(10) = ""
            Tax = 0
            PurchasesFromUnregVatAddTax = 0
            PurchasesFromCompoValue = 0
            PurchasesFromOthersVatAddTax = 0
            RowPuchAmt = 0
            serpurch = 0
            WrtDirectly = False

            ' The per-party query groups by TaxCat, STPTCode, VchType and VchCode, so each row is
            ' one voucher's amount for one tax category and item combination. taxcattype comes
            ' from master1.v1 of the TaxCat, and Captype comes from master1.B8 of the STPTCode.
            SqlQuery = "select TaxCat,VchType,(select v1 from master1 where code=GSTSummary.TaxCat) as taxcattype,STPTCode"
            SqlQuery = SqlQuery & " ,(select B8 from master1 where code=GSTSummary.STPTCode) as Captype"
            SqlQuery = SqlQuery & " ,PartyCode ,(select sum(TaxAmt) from GSTSummary as g1 "
            SqlQuery = SqlQuery & " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode )  as puchamt"
            SqlQuery = SqlQuery & " from GSTSummary where VchType in (2,10) and PartyCode = " & rs.Fields("Partycode").Value & "  and dated >=  " & SqlDate(CDate(ReportFilters(0)), 0, False) & "   and dated <=  " & SqlDate(CDate(ReportFilters(1)), 0, False)
            SqlQuery = SqlQuery & " group by TaxCat,STPTCode,PartyCode,VchType,VchCode "

            rs1 = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)

            While rs1.EOF <> True
                If AppGlobals.reportAbort = True Then Exit Sub
                RowPuchAmt = 0

                ' A Null sum counts as 0 rather than being added.
                If IsDBNull(rs1.Fields("puchamt").Value) = False Then
                    RowPuchAmt = rs1.Fields("puchamt").Value
                End If

                If rs1.Fields("vchtype").Value = 2 Or rs1.Fields("vchtype").Value = 10 Then
                    ' A nonzero Captype marks capital. taxcattype 1 is service and 0 is goods, and
                    ' any other value is left out of every bucket. The buckets map as: serpurch to
                    ' column 4, PurchasesFromUnregVatAddTax to column 6, PurchasesFromCompoValue
                    ' to column 3, and PurchasesFromOthersVatAddTax to column 5.
                    If rs1.Fields("Captype").Value <> 0 Then
                        If rs1.Fields("taxcattype").Value = 1 Then 'Service Capital Goods Purchase Values From Customers
                            serpurch = serpurch + RowPuchAmt

                        ElseIf rs1.Fields("taxcattype").Value = 0 Then 'Goods Capital Goods Purchase Values From Customers
                            PurchasesFromUnregVatAddTax = PurchasesFromUnregVatAddTax + RowPuchAmt
                        End If
                    Else
                        If rs1.Fields("taxcattype").Value = 1 Then 'Service Goods Purchase Values From Customers
                            PurchasesFromCompoValue = PurchasesFromCompoValue + RowPuchAmt

                        ElseIf rs1.Fields("taxcattype").Value = 0 Then 'GOODS Goods Purchase Values From Customers
                            PurchasesFromOthersVatAddTax = PurchasesFromOthersVatAddTax + RowPuchAmt
                        End If

                    End If
                End If

                rs1.MoveNext()
            End While

            ' The opening balance adds the party's master1.v12 to its tran2.v8 entries dated
            ' before the start date. UNION ALL keeps equal amounts from both sources instead of
            ' merging them.
            SqlQuery = "select sum(v12) as opn from (select v12 from master1 where code="
            SqlQuery = SqlQuery & rs.Fields("Partycode").Value & " union all select v8 from tran2 where mastercode1="
            SqlQuery = SqlQuery & rs.Fields("Partycode").Value & " "
            SqlQuery = SqlQuery & " and dated < " & SqlDate(CDate(ReportFilters(0)), 0, False)
            SqlQuery = SqlQuery & "   ) as v"

            Dim rs11 As New ADODB.Recordset
            rs11 = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
            ' The aggregate query returns a single row, so this loop reads one value.
            While rs11.EOF <> True
                If AppGlobals.reportAbort = True Then Exit Sub

                PurchasesOpeningValue = rs11.Fields("opn").Value
                rs11.MoveNext()
            End While

            ' The closing balance uses the same sum but includes tran2 entries up to and including
            ' the end date. It is held in PurchasesVATAddTaxRCM.
            SqlQuery = "select sum(v12) as opn from (select v12 from master1 where code="
            SqlQuery = SqlQuery & rs.Fields("Partycode").Value & " union all select v8 from tran2 where mastercode1="
            SqlQuery = SqlQuery & rs.Fields("Partycode").Value & " "
            SqlQuery = SqlQuery & " and dated <= " & SqlDate(CDate(ReportFilters(1)), 0, False)
            SqlQuery = SqlQuery & "   ) as v"

            Dim rs12 As New ADODB.Recordset
            rs12 = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
            While rs12.EOF <> True
                If AppGlobals.reportAbort = True Then Exit Sub

                PurchasesVATAddTaxRCM = rs12.Fields("opn").Value
                rs12.MoveNext()
            End While

            ' The opening balance loses its sign entirely. The closing balance becomes its
            ' magnitude with " Dr" if it was negative and " Cr" otherwise, so zero shows as Cr;
            ' for example, -2500 is shown as 2500 with " Dr".
            If PurchasesOpeningValue < 0 Then PurchasesOpeningValue = PurchasesOpeningValue * -1
            If PurchasesVATAddTaxRCM < 0 Then
                PurchasesVATAddTaxRCM = PurchasesVATAddTaxRCM * -1
                amtsign = " Dr"
            Else
                amtsign = " Cr"
            End If

            If IsDBNull(rs.Fields("puchamt").Value) = False Then
                puchsamt = rs.Fields("puchamt").Value
            End If

            ' The tests use strictly greater-than on magnitudes. A closing balance of -150000
            ' therefore earns its own row, while a party at exactly 100000 on every measure goes
            ' to the summary.
            If puchsamt > 100000 Or PurchasesOpeningValue > 100000 Or PurchasesVATAddTaxRCM > 100000 Then
                WrtDirectly = True
            End If

            If WrtDirectly = True Then
                If IsDBNull(rs.Fields("pan").Value) = False Then SubItem(0) = rs.Fields("pan").Value
                SubItem(1) = MasterData.MasterCode2Name(rs.Fields("Partycode").Value)
                SubItem(2) = FormatAmount(PurchasesOpeningValue, 2)
                ' A blank footer slot is seeded with 0. Each new amount is then added to the
                ' string already stored, which the addition converts back to a number, and the sum
                ' is reformatted into the slot.
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + CDbl(PurchasesOpeningValue), 2)

                SubItem(3) = FormatAmount(PurchasesFromCompoValue, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(PurchasesFromCompoValue), 2)

                SubItem(4) = FormatAmount(serpurch, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(serpurch), 2)

                SubItem(5) = FormatAmount(PurchasesFromOthersVatAddTax, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + CDbl(PurchasesFromOthersVatAddTax), 2)

                SubItem(6) = FormatAmount(PurchasesFromUnregVatAddTax, 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + CDbl(PurchasesFromUnregVatAddTax), 2)
                ' Total Purchase is the four bucket sums only, with no balances; for example,
                ' 50000 + 0 + 70000 + 0 gives 120000.
                TotalPurchasesAmount = PurchasesFromCompoValue + serpurch + PurchasesFromOthersVatAddTax + PurchasesFromUnregVatAddTax
                SubItem(7) = FormatAmount(TotalPurchasesAmount, 2)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                Throw_Total_Footer(7) = FormatAmount(Throw_Total_Footer(7) + CDbl(TotalPurchasesAmount), 2)
                ' The closing column shows the Dr/Cr suffix, but its footer total goes into slot
                ' 11 and adds magnitudes regardless of side.
                SubItem(8) = FormatAmount(PurchasesVATAddTaxRCM, 2) & amtsign

                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                Throw_Total_Footer(11) = FormatAmount(Throw_Total_Footer(11) + CDbl(PurchasesVATAddTaxRCM), 2)

                Item = New ListViewItem(SubItem)

                ' The Tag is a semicolon-separated string with a trailing semicolon: marker, party
                ' code, from date, to date and ReportFilters(2). It therefore needs a third filter
                ' entry.
                Item.Tag = ("Annaxure13_OnEnter1" & ";" & rs("partycode").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";")
                MastList.Items.Add(Item)
            Else
                ' VatCategory counts the parties folded into the summary, so only the first one
                ' starts the list without a comma, giving for example "12,15,20".
                PurchasesReturnValue = PurchasesReturnValue + PurchasesOpeningValue
                If VatCategory = 0 Then
                    PurchasesReturnList = rs.Fields("partycode").Value
                Else
                    PurchasesReturnList = PurchasesReturnList & "," & rs.Fields("partycode").Value
                End If

                ' The summary keeps the same column mapping as a direct row:
                ' PurchasesReturnVatAddTax holds column 3, PurchasesFromCompoVatAddTax column 4,
                ' PurchasesFromOthers column 5, PurchasesFromUnregValue column 6 and
                ' PurchasesVATValueRCM column 7.
                TotalPurchasesAmount = PurchasesFromCompoValue + serpurch + PurchasesFromOthersVatAddTax + PurchasesFromUnregVatAddTax
                PurchasesReturnVatAddTax = PurchasesReturnVatAddTax + PurchasesFromCompoValue
                PurchasesFromCompoVatAddTax = PurchasesFromCompoVatAddTax + serpurch
                PurchasesFromOthers = PurchasesFromOthers + PurchasesFromOthersVatAddTax
                PurchasesFromUnregValue = PurchasesFromUnregValue + PurchasesFromUnregVatAddTax
                PurchasesVATValueRCM = PurchasesVATValueRCM + TotalPurchasesAmount
                ' Closing balances are summed as magnitudes, so Dr and Cr parties both increase
                ' the summary figure.
                ClsngBalance = ClsngBalance + PurchasesVATAddTaxRCM
                VatCategory = VatCategory + 1
            End If
            rs.MoveNext()
        End While

        ' Final total line
        SubItem(0) = ""
        ' The summary row is always added, even when no party fell under the limit, in which case
        ' it shows zeros and an empty code list. Its amounts are not added to Throw_Total_Footer.
        SubItem(1) = "Party Purchase and Balances Under " & FormatAmount(100000, 2)
        SubItem(2) = FormatAmount(PurchasesReturnValue, 2)
        SubItem(3) = FormatAmount(PurchasesReturnVatAddTax, 2)
        SubItem(4) = FormatAmount(PurchasesFromCompoVatAddTax, 2)
        SubItem(5) = FormatAmount(PurchasesFromOthers, 2)
        SubItem(6) = FormatAmount(PurchasesFromUnregValue, 2)
        SubItem(7) = FormatAmount(PurchasesVATValueRCM, 2)
        SubItem(8) = FormatAmount(ClsngBalance, 2)

        Item = New ListViewItem(SubItem)
        ' The summary Tag has the same layout as a party Tag, with the comma list of folded party
        ' codes in place of the single code.
        Item.Tag = ("Annaxure13_OnEnter2" & ";" & PurchasesReturnList & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";")
        MastList.Items.Add(Item)
        ' These are the same finish flags that the early-exit path sets, and they close the report
        ' after the final row is in place.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
