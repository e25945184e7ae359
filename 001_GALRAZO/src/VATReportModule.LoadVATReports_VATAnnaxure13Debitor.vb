' Builds a debtor annexure in a ListView from GST summary sales of voucher types 3 and 9 between
' ReportFilters(0) and ReportFilters(1). One query lists each party with sales in that range. For
' each party, further queries split its sales into service and goods by tax category and read
' opening and closing balances from master1 and tran2. Parties whose sale total or either balance
' magnitude exceeds 100,000 get their own row and add to the footer totals in Throw_Total_Footer.
' The rest are folded into one trailing summary row, and AppGlobals.reportAbort is polled in every
' loop so that setting it ends the load part-way.
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports GALRAZO.CommonModule
Imports GALRAZO.CustomThemes
Partial Public Class VATReportModule

    ''' <summary>
    ''' ReportReload and Throw_Total_Footer are ByRef because the caller reads them back afterwards.
    ''' ReportReload is set True on every full run, and Throw_Total_Footer collects the column
    ''' totals of the rows that are listed one by one.
    ''' </summary>
    Public Sub LoadVATReports_VATAnnaxure13Debitor(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Once a full run has set ReportReload, any later call made while RefreshReport is checked
        ' only raises the abort flags and hides the progress bar, so the rows already shown stay
        ' in the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else
            ReportReload = True
            LableHading.Text = "Debitor Annaxure"
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

            SetCustomHeader_FooterLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim TOTCUST As Double = 0
            MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Opening Bal.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Service Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal.", 160, HorizontalAlignment.Right)

            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' The display settings are set again after MustMode, because MustMode receives the
            ' list itself.
            MustMode("VATReports_VATAnnaxure13", MastList)

            ' The array has 51 slots, but only indexes 0 to 6 match the seven columns added above.
            Dim ReportData(50) As String
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

            ' The range heading uses Format_DMY only for DateTypeAll with DateSettingRomanout off;
            ' every other setting falls back to the fixed dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = DateTypeAll And AppGlobals.DateSettingRomanout = False Then
                Lbl_Header2.Text = "From : " & Format_DMY(CDate(ReportFilters(0))) & " To : " & Format_DMY(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            Dim sSql As String
            ' This query returns one row per party that has voucher type 3 or 9 entries in the
            ' range. saleamt is the negated sum of TaxAmt for that party over the same range, and
            ' pan comes from master1.T12.
            sSql = "select Partycode,(select T12 from Master1 where code = GSTSummary.PartyCode) as pan"

            sSql += " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 "
            sSql += " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9) and g1.dated >= " & Format_Date(CDate(ReportFilters(0)), 0, False) & " and g1.dated <= " & Format_Date(CDate(ReportFilters(1)), 0, False) & " )  as saleamt"
            sSql += " from GSTSummary where VchType in (3,9)   and dated >= " & Format_Date(CDate(ReportFilters(0)), 0, False) & "   and dated <=  " & Format_Date(CDate(ReportFilters(1)), 0, False) & "     group by PartyCode"

            Dim Rs1 As ADODB.Recordset = New ADODB.Recordset
            Rs1 = QueryExecutor.RunSqlQueryReturn(sSql, 1)


            Dim tsale As Double = 0
            Dim tGsale As Double = 0
            Dim tSSSale As Double = 0
            Dim topn2 As Double = 0

            Dim totalSBelowSale As Double = 0
            Dim totalGBelowSale As Double = 0
            Dim totalSSBelowSale As Double = 0
            Dim totalTBelowSale As Double = 0
            Dim totalOBelowSale As Double = 0
            Dim totalCBelowSale As Double = 0

            Dim i As Integer = 0

            Dim OnEnterpartycode As String = "" : Dim dbsign As String = ""
            Dim OnEntercnt As Boolean = False

            Dim SaleAmount As Double = 0
            Dim TAxAmount As Double = 0

            Dim Rs5 As ADODB.Recordset = New ADODB.Recordset

            Dim tmpentercnt As Long = 1
            Do While Rs1.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub
                ' Progress is the running count divided by the party count, so with 4 parties the
                ' bar reads 25, 50, 75, then 100.
                PrgressBar.Value = tmpentercnt / Rs1.RecordCount * 100 : tmpentercnt = tmpentercnt + 1
                ReportData(0) = "" : ReportData(1) = "" : ReportData(2) = "" : ReportData(3) = ""
                ReportData(4) = "" : ReportData(5) = "" : ReportData(6) = ""
                ReportData(7) = "" : ReportData(8) = "" : ReportData(9) = "" : ReportData(10) = ""
                ReportData(11) = "" : ReportData(12) = ""
                ' The per-party figures are reset on each pass, while the below-threshold totals,
                ' the summary code list and i carry over from one party to the next.
                TOTCUST = 0 : totalOBelowSale = 0 : totalCBelowSale = 0 : tSSSale = 0 : tGsale = 0 : tsale = 0
                TAxAmount = 0 : OnEntercnt = False : SaleAmount = 0


                ' Each row here is one (TaxCat, STPTCode, VchType, VchCode) group for the current
                ' party. Its saleamt subquery matches on VchCode rather than on date, so it sums
                ' the whole voucher for that tax category and code.
                sSql = "select TaxCat,VchType,(select v1 from master1 where code=GSTSummary.TaxCat) as taxcattype,STPTCode"
                sSql += " ,(select B8 from master1 where code=GSTSummary.STPTCode) as Captype"
                sSql += " ,PartyCode"
                sSql += " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 "
                sSql += " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9) and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode  )  as saleamt"
                sSql = sSql & " from GSTSummary where VchType in (9,3) and PartyCode = " & Rs1.Fields("Partycode").Value & "  and dated >=  " & Format_Date(CDate(ReportFilters(0)), 0, False) & "   and dated <=  " & Format_Date(CDate(ReportFilters(1)), 0, False)
                sSql += " group by TaxCat,STPTCode,PartyCode,VchType,VchCode "
                Rs5 = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                Do While Rs5.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    SaleAmount = 0
                    If IsDBNull(Rs5.Fields("saleamt").Value) = False Then
                        SaleAmount = Rs5.Fields("saleamt").Value
                    End If
                    If Rs5.Fields("vchtype").Value = 9 Or Rs5.Fields("vchtype").Value = 3 Then
                        ' A taxcattype (master1.v1) of 1 counts as service sales and 0 counts as
                        ' goods sales. Rows with any other value are read but add to neither
                        ' total.
                        If Rs5.Fields("taxcattype").Value = 1 Then
                            tSSSale = tSSSale + SaleAmount
                        ElseIf Rs5.Fields("taxcattype").Value = 0 Then
                            tGsale = tGsale + SaleAmount
                        End If
                    End If
                    Rs5.MoveNext()
                Loop

                Dim sSql2 As String
                ' The opening balance is the party's master1.v12 plus every tran2.v8 entry dated
                ' strictly before the start date. The query returns a single aggregate row, so the
                ' loop below just takes that value.
                sSql2 = "select sum(v12) as opn from (select v12 from master1 where code=" & Rs1.Fields("Partycode").Value & " union all select v8 from tran2 where mastercode1=" & Rs1.Fields("Partycode").Value & " "
                sSql2 += " and dated < " & Format_Date(CDate(ReportFilters(0)), 0, False) & ""
                sSql2 += "   ) as v"

                Dim Rs2 As ADODB.Recordset = New ADODB.Recordset
                Rs2 = QueryExecutor.RunSqlQueryReturn(sSql2, 1)
                Do While Rs2.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    totalOBelowSale = Rs2.Fields("opn").Value
                    Rs2.MoveNext()
                Loop

                Dim sSql3 As String
                ' The closing balance is built the same way as the opening balance, but it
                ' includes entries up to and including the end date.
                sSql3 = "select sum(v12) as opn from (select v12 from master1 where code=" & Rs1.Fields("Partycode").Value & " union all select v8 from tran2 where mastercode1=" & Rs1.Fields("Partycode").Value & " "
                sSql3 += " and dated <= " & Format_Date(CDate(ReportFilters(1)), 0, False) & ""
                sSql3 += "   ) as v"

                Dim Rs3 As ADODB.Recordset = New ADODB.Recordset
                Rs3 = QueryExecutor.RunSqlQueryReturn(sSql3, 1)
                Do While Rs3.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    totalCBelowSale = Rs3.Fields("opn").Value
                    Rs3.MoveNext()
                Loop

                ' Sales and the opening balance are reported as magnitudes. The closing balance
                ' keeps its direction as a suffix: a negative sum becomes positive with " Dr", and
                ' zero or positive gets " Cr".
                If tSSSale < 0 Then tSSSale = tSSSale * -1
                If tGsale < 0 Then tGsale = tGsale * -1
                If tsale < 0 Then tsale = tsale * -1

                If totalOBelowSale < 0 Then totalOBelowSale = totalOBelowSale * -1

                If totalCBelowSale < 0 Then
                    totalCBelowSale = totalCBelowSale * -1 : dbsign = " Dr"
                Else
                    dbsign = " Cr"
                End If

                ' tsale is the sum of the two magnitudes computed above, so service 3,000 plus
                ' goods 7,000 shows 10,000 under Total Sales.
                tsale = tSSSale + tGsale


                ''CHECK SALE OR OPENNING
                If IsDBNull(Rs1.Fields("saleamt").Value) = False Then
                    TAxAmount = Rs1.Fields("saleamt").Value
                End If
                ' The sale total is compared with its sign as summed, while both balances are
                ' compared as magnitudes. For example, sales of 80,000, an opening of 20,000 and a
                ' closing of -150,000 qualify through the closing balance, which is shown as
                ' 150,000 with " Dr".
                If TAxAmount > 100000 Or totalOBelowSale > 100000 Or totalCBelowSale > 100000 Then OnEntercnt = True
                ''PRINT ON ENTER

                If OnEntercnt = True Then
                    If IsDBNull(Rs1.Fields("pan").Value) = False Then ReportData(0) = Rs1.Fields("pan").Value
                    ReportData(1) = MasterData.MasterCode2Name(Rs1.Fields("Partycode").Value)
                    ReportData(2) = Format_C((totalOBelowSale), 2)
                    ' A blank footer cell starts at 0. Each addition then converts the previously
                    ' formatted Format_C text back to a number before adding this party's amount
                    ' and reformatting it.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = Format_C(Throw_Total_Footer(2) + totalOBelowSale, 2)


                    ReportData(3) = Format_C((tSSSale), 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = Format_C(Throw_Total_Footer(3) + tSSSale, 2)

                    ReportData(4) = Format_C(tGsale, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = Format_C(Throw_Total_Footer(4) + tGsale, 2)

                    ReportData(5) = Format_C(tsale, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = Format_C(Throw_Total_Footer(5) + tsale, 2)

                    ' The footer total for this column adds the closing magnitude without its
                    ' Dr/Cr direction, so debit and credit balances add together.
                    ReportData(6) = Format_C(totalCBelowSale, 2) & dbsign
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = Format_C(Throw_Total_Footer(6) + totalCBelowSale, 2)

                    Dim ItemX As New ListViewItem(ReportData)
                    ' The tag is a semicolon-separated record with the marker Annaxure13_OnEnter1,
                    ' the party code, and the first three filter values.
                    ItemX.Tag = "Annaxure13_OnEnter1" & ";" & Rs1.Fields("partycode").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";"

                    MastList.Items.Add(ItemX)
                Else

                    ''NORMAL SUMMARY
                    totalSBelowSale = totalSBelowSale + totalOBelowSale
                    If i = 0 Then
                        ' i counts the parties summarised so far, so only the first code is added
                        ' without a leading comma, giving a list such as "12,15,40".
                        OnEnterpartycode = Rs1.Fields("partycode").Value
                    Else
                        OnEnterpartycode = OnEnterpartycode & "," & Rs1.Fields("partycode").Value
                    End If
                    ' Despite their names, totalGBelowSale collects service sales and
                    ' totalSSBelowSale collects goods sales. The summary row places them under
                    ' Service Sales and Goods Sales to match the individual rows.
                    totalGBelowSale = totalGBelowSale + tSSSale
                    totalSSBelowSale = totalSSBelowSale + tGsale
                    totalTBelowSale = totalTBelowSale + tsale
                    topn2 = topn2 + totalCBelowSale

                    i = i + 1
                End If

                Rs1.MoveNext()
            Loop

            ' The summary row is added even when no party falls under the threshold; it then shows
            ' zeros and carries an empty code list. Its amounts are not added to the footer
            ' totals, and its closing balance has no Dr/Cr suffix.
            ReportData(0) = "" : ReportData(1) = "Party Sales and Balances Under " & Format_C(100000, 2) : ReportData(2) = Format_C(totalSBelowSale, 2)
            ReportData(3) = Format_C(totalGBelowSale, 2) : ReportData(4) = Format_C(totalSSBelowSale, 2) : ReportData(5) = Format_C(totalTBelowSale, 2)
            ReportData(6) = Format_C(topn2, 2)

            Dim Item As New ListViewItem(ReportData)
            ' The summary row is tagged with Annaxure13_OnEnter2 and carries the comma-separated
            ' codes of the summarised parties instead of a single party code.
            Item.Tag = "Annaxure13_OnEnter2" & ";" & OnEnterpartycode & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";"
            MastList.Items.Add(Item)

            ' The same flags are raised here as on the early-exit path at the top, so after a
            ' completed load the polling checks read reportAbort as set.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
