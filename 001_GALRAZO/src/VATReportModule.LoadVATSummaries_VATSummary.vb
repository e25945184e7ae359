' Builds the VAT summary report into a ListView. It resets the grid and header labels, works out
' an opening VAT balance, and then lists purchase rows and sale rows grouped by tax rate and
' zero-tax type, each group ending in a brown total row. The data comes from three SQL queries run
' through QueryExecutor.RunSqlQueryReturn: the first reads master1 and tran2, the other two read
' gstsummary, and all are bounded by the dates in ReportFilters items 0 and 1. One reused string
' array carries each row's cells into a new ListViewItem. Throw_Total_Footer(6) builds up across
' all three parts, and ReportReload together with the RefreshReport checkbox decides whether any
' work runs.
Imports System.Management
Imports System.Drawing.Printing
Imports System.Data.OleDb
Partial Public Class VATReportModule


    ''' <summary>
    ''' All arguments are ByRef. The method writes through MastList, the labels, Throw_Total_Footer
    ''' and ReportReload, and reads ReportFilters items 0 and 1 as dates; SelectedMaster is not read
    ''' here.
    ''' </summary>
    Public Sub LoadVATSummaries_VATSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long
        ' If the refresh box is ticked and a load has already happened (ReportReload True),
        ' nothing is rebuilt. The same completion flags as at the end are set, the progress bar is
        ' hidden and the existing list is left as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work is done, so a second call with RefreshReport ticked takes the early
        ' exit above until the caller sets ReportReload back to False.
        ReportReload = True
        LableHading.Text = "Vat Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Common_Header_Settings receives Throw_Total_Footer, and slot 6 is checked for blank
        ' after the opening query.
        Call Common_Header_Settings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Tax Type", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amt", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Return Amt", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Return VAT Amt", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Net Amt", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Net Vat", 140, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The alignment keyed by the report name is applied only after all seven columns exist.
        Call ListViewColumnAlign("VATSummaries_VATSummary", MastList)
        ' One 21-cell buffer is reused for every row. Only cells 0 to 6 reach the seven columns;
        ' arr(7) and arr(8) are cleared but never shown.
        Dim arr(20) As String
        Dim lvi As ListViewItem
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        'part1 opening
        Dim count1 As Integer = 0

        Dim ssql As String
        Dim ssql2 As String
        Dim ssql3 As String
        Dim rsEntry2 As ADODB.Recordset
        Dim rsEntry3 As ADODB.Recordset
        Dim TaxRate, TaxAmt, rTaxAmt, VatAmt, rVatAmt, NetTaxAmt, NetVatAmt As Double
        Dim Tot_TaxAmt, Tot_VatAmt, Tot_rTaxAmt, Tot_rVatAmt, Tot_NetTaxAmt, Tot_NetVatAmt As Double
        Dim STax_TaxAmt, STax_VatAmt, STax_rTaxAmt, STax_rVatAmt, STax_NetTaxAmt, STax_NetVatAmt As Double
        Dim STax_Tot_TaxAmt, STax_Tot_VatAmt, STax_Tot_rTaxAmt, STax_Tot_rVatAmt, STax_Tot_NetTaxAmt, STax_Tot_NetVatAmt As Double


        ' The period line uses FormatCompanyDate only when the company date type is
        ' gbEnglishMonthStart and DateSettingRomanout is off. Otherwise both bounds are shown as
        ' dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = gbEnglishMonthStart And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(ReportFilters.Item(0)) & " To : " & FormatCompanyDate(ReportFilters.Item(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        ' Opening balance query. For each master1 row matching the fixed ParentGrp, mastertype and
        ' v25 filters, it takes v12 plus the sum of tran2.v8 posted to that code strictly before
        ' the from date, then totals both columns. The outer aggregate gives one row, and both
        ' totals are null when no master row matches.
        ssql = "   select sum(v12) as mopn,sum(tranv) as topn from ("
        ssql = ssql & "  select code,v12,(select sum(v8) from tran2 where mastercode1=master1.code and dated < " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & ") as tranv"
        ssql = ssql & "  from master1 where ParentGrp =118 and mastertype=2 and v25=15) as m"
        Dim rsEntry As New ADODB.Recordset
        rsEntry = QueryExecutor.RunSqlQueryReturn(ssql, 1)
        cnt = 1
        Dim gsto As Double
        gsto = 0
        Do While Not rsEntry.EOF
            ' An abort request closes the recordset and leaves the grid with only its columns and
            ' headers; no opening row is added.
            If AppGlobals.reportAbort = True Then
                rsEntry.Close()
                Exit Sub
            End If
            ' Progress is the share of rows read so far, times 100. With the single aggregate row,
            ' cnt 1 over a count of 1 gives 100.
            PrgressBar.Value = (cnt / rsEntry.RecordCount) * 100
            cnt = cnt + 1
            arr(0) = ""
            arr(1) = ""
            arr(2) = ""
            arr(3) = ""
            arr(4) = ""
            arr(5) = ""
            arr(6) = ""
            arr(7) = ""
            arr(8) = ""
            count1 = 0
            ' Null totals are skipped, so gsto stays 0 when nothing matches. For example, mopn 500
            ' and topn -120 give gsto 380.
            If Not IsDBNull(rsEntry.Fields("mopn").Value) Then
                gsto = gsto + rsEntry.Fields("mopn").Value
            End If
            If Not IsDBNull(rsEntry.Fields("topn").Value) Then
                gsto = gsto + rsEntry.Fields("topn").Value
            End If
            rsEntry.MoveNext()
        Loop
        rsEntry.Close()

        'part1
        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
            ' A blank footer slot is set to 0 so that the additions below start from zero rather
            ' than from an empty string.
            Throw_Total_Footer(6) = 0
        End If
        arr(0) = " Opening VAT"
        arr(1) = 0
        arr(2) = 0
        arr(3) = 0
        arr(4) = 0
        arr(5) = 0
        ' The opening balance is shown with its sign flipped: a gsto of 380 appears as -380 in the
        ' Net Vat column, and the other amount columns show 0.
        arr(6) = gRoundNew((gsto * -1), 2)
        ' Starts the running VAT footer with the same flipped value. The purchase and sale net VAT
        ' are added to it later, so all three parts share this one figure.
        Throw_Total_Footer(6) = gRoundNew(Throw_Total_Footer(6) + (gsto * -1), 2)
        lvi = New ListViewItem(arr)
        MastList.Items.Add(lvi)

        arr(0) = ""
        arr(1) = ""
        arr(2) = ""
        arr(3) = ""
        arr(4) = ""
        arr(5) = ""
        arr(6) = ""
        lvi = New ListViewItem(arr)
        MastList.Items.Add(lvi)


        ' Heading row for the purchase block; one line per tax rate and zero-tax type follows it.
        arr(0) = "1. Purchase"
        arr(1) = ""
        arr(2) = ""
        arr(3) = ""
        arr(4) = ""
        arr(5) = ""
        arr(6) = ""
        lvi = New ListViewItem(arr)
        MastList.Items.Add(lvi)


        'part2
        ssql2 = "       select taxrate,ZeroTaxType ,sum(Ptaxamt) as purAmt,sum(Prtaxamt) as PurRAmt,sum(PVatamt) as PurVat,Sum(PRVatamt) as PurRvat"
        ' Purchase query. The inner select gives one row per taxrate and ZeroTaxType found on
        ' vouchers of type 2 or 10 at any date. Correlated subqueries then sum taxamt and the
        ' three VAT parts separately for type 2 and type 10 within the date range. Because the
        ' date limit sits only in the subqueries, a pair used only outside the range still gives a
        ' row, and its null sums are shown as 0.
        ssql2 = ssql2 & "  from ( "
        ssql2 = ssql2 & "  select taxrate,ZeroTaxType"
        ssql2 = ssql2 & "  ,(select sum(taxamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType"
        ssql2 = ssql2 & "    and g1.VchType=2 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as Ptaxamt"
        ssql2 = ssql2 & "    ,(select sum(taxamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType"
        ssql2 = ssql2 & "    and g1.VchType=10 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as Prtaxamt"
        ssql2 = ssql2 & "     ,(select sum(igstamt)+sum(Cgstamt)+sum(Sgstamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType"
        ssql2 = ssql2 & "   and g1.VchType=2 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as PVatamt"
        ssql2 = ssql2 & "   ,(select sum(igstamt)+sum(Cgstamt)+sum(Sgstamt)  from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType"
        ssql2 = ssql2 & "    and g1.VchType=10 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ")  as PRVatamt"
        ssql2 = ssql2 & "     from gstsummary where vchtype in (2,10)"
        ssql2 = ssql2 & "    group by taxrate,ZeroTaxType"
        ssql2 = ssql2 & "   ) as v group by taxrate,ZeroTaxType order by taxrate"


        rsEntry2 = New ADODB.Recordset
        rsEntry2 = QueryExecutor.RunSqlQueryReturn(ssql2, 1)
        cnt = 1
        Do While Not rsEntry2.EOF
            arr(0) = ""
            arr(1) = ""
            arr(2) = ""
            arr(3) = ""
            arr(4) = ""
            arr(5) = ""
            arr(6) = ""
            arr(7) = ""
            arr(8) = ""
            TaxAmt = 0
            rTaxAmt = 0
            VatAmt = 0
            rVatAmt = 0
            NetTaxAmt = 0
            NetVatAmt = 0

            TaxRate = 0
            ' Each null field falls back to 0, so a missing return sum leaves the net equal to the
            ' main sum.
            If Not IsDBNull(rsEntry2.Fields("taxrate").Value) Then
                TaxRate = rsEntry2.Fields("taxrate").Value
            End If
            If Not IsDBNull(rsEntry2.Fields("purAmt").Value) Then
                TaxAmt = rsEntry2.Fields("purAmt").Value
            End If
            If Not IsDBNull(rsEntry2.Fields("PurVat").Value) Then
                VatAmt = rsEntry2.Fields("PurVat").Value
            End If
            If Not IsDBNull(rsEntry2.Fields("PurRAmt").Value) Then
                rTaxAmt = rsEntry2.Fields("PurRAmt").Value
            End If
            If Not IsDBNull(rsEntry2.Fields("PurRvat").Value) Then
                rVatAmt = rsEntry2.Fields("PurRvat").Value
            End If

            ' Net is the plain sum of the type 2 and type 10 figures, while the Return columns
            ' show the type 10 figure negated. For purAmt 1000 and PurRAmt -200, Return Amt shows
            ' 200 and Net Amt shows 800.
            NetTaxAmt = TaxAmt + rTaxAmt
            NetVatAmt = VatAmt + rVatAmt

            ' Label choice: any nonzero rate shows as VAT plus the rate, such as VAT 5%. For rate
            ' 0, ZeroTaxType 0 gives Exempt, 1 gives Nill Rate, 2 gives Zero Rate and anything
            ' above 2 gives Non VAT. A negative type matches none of these and leaves the label
            ' blank.
            If TaxRate <> 0 Then
                arr(0) = "VAT " & rsEntry2.Fields("taxrate").Value & "%"
            Else
                If rsEntry2.Fields("ZeroTaxType").Value = 0 Then
                    arr(0) = "Exempt"
                Else
                    If rsEntry2.Fields("ZeroTaxType").Value = 1 Then
                        arr(0) = "Nill Rate"
                    End If
                    If rsEntry2.Fields("ZeroTaxType").Value = 2 Then
                        arr(0) = "Zero Rate"
                    End If
                    If rsEntry2.Fields("ZeroTaxType").Value > 2 Then
                        arr(0) = "Non VAT"
                    End If
                End If
            End If
            arr(1) = gRoundNew(TaxAmt, 2)
            arr(2) = gRoundNew(VatAmt, 2)
            arr(3) = gRoundNew(rTaxAmt * -1, 2)
            arr(4) = gRoundNew(rVatAmt * -1, 2)
            arr(5) = gRoundNew(NetTaxAmt, 2)
            arr(6) = gRoundNew(NetVatAmt, 2)

            ' Purchase net VAT is added to the footer unchanged, on top of the flipped opening
            ' value.
            Throw_Total_Footer(6) = gRoundNew(Throw_Total_Footer(6) + NetVatAmt, 2)
            lvi = New ListViewItem(arr)
            ' The tag is a semicolon list: report key, from date, to date, raw taxrate, section
            ' name and row label, ending in a trailing semicolon.
            lvi.Tag = "VATSummaries_VATSummaryOnEnter;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & rsEntry2.Fields("taxrate").Value & ";Purchase;" & arr(0) & ";"
            MastList.Items.Add(lvi)

            ' Section totals add the unrounded values, so a total row can differ by a cent from
            ' the sum of the rounded lines above it.
            Tot_TaxAmt = Tot_TaxAmt + TaxAmt
            Tot_VatAmt = Tot_VatAmt + VatAmt
            Tot_rTaxAmt = Tot_rTaxAmt + rTaxAmt
            Tot_rVatAmt = Tot_rVatAmt + rVatAmt
            Tot_NetTaxAmt = Tot_NetTaxAmt + NetTaxAmt
            Tot_NetVatAmt = Tot_NetVatAmt + NetVatAmt

            rsEntry2.MoveNext()

        Loop
        rsEntry2.Close()

        arr(0) = " Total "
        arr(1) = gRoundNew(Tot_TaxAmt, 2)
        arr(2) = gRoundNew(Tot_VatAmt, 2)
        arr(3) = gRoundNew(Tot_rTaxAmt * -1, 2)
        arr(4) = gRoundNew(Tot_rVatAmt * -1, 2)
        arr(5) = gRoundNew(Tot_NetTaxAmt, 2)
        arr(6) = gRoundNew(Tot_NetVatAmt, 2)
        lvi = New ListViewItem(arr)
        lvi.ForeColor = Color.Brown
        ' Total rows keep the same tag layout but leave the rate field empty, which puts two
        ' semicolons in a row after the to date.
        lvi.Tag = "VATSummaries_VATSummaryOnEnter;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ";Purchase;" & arr(0) & ";"
        MastList.Items.Add(lvi)

        ' A blank spacer row, followed by the heading row for the sale block.
        arr(0) = ""
        arr(1) = ""
        arr(2) = ""
        arr(3) = ""
        arr(4) = ""
        arr(5) = ""
        arr(6) = ""
        lvi = New ListViewItem(arr)
        MastList.Items.Add(lvi)
        arr(0) = "2. Sale"
        arr(1) = ""
        arr(2) = ""
        arr(3) = ""
        arr(4) = ""
        arr(5) = ""
        arr(6) = ""
        lvi = New ListViewItem(arr)
        MastList.Items.Add(lvi)

        'part3
        ssql3 = "       select taxrate,Zero ,sum(Staxamt) as SaleAmt,sum(Srtaxamt) as SaleRAmt,sum(SVatamt) as SaleVat,Sum(SRVatamt) as SaleRvat "
        ' Sale query. It has the same shape as the purchase query but reads vouchers of type 9 for
        ' the main columns and type 3 for the return columns. The correlated subqueries still
        ' match on the real ZeroTaxType, so each inner row carries its own sums before the outer
        ' grouping adds them together.
        ssql3 = ssql3 & "   from ( "
        ' Every nonzero rate is mapped to zero type 4, so the outer query puts all sale entries of
        ' one rate in a single row whatever their zerotaxtype. Only rate 0 is split by zerotaxtype.
        ssql3 = ssql3 & "   select taxrate  , iif(taxrate<>0 , 4,zerotaxtype) as zero "
        ssql3 = ssql3 & "   ,(select sum(taxamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType "
        ssql3 = ssql3 & "   and g1.VchType=9 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as Staxamt"
        ssql3 = ssql3 & "    ,(select sum(taxamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType"
        ssql3 = ssql3 & "    and g1.VchType=3 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as Srtaxamt"
        ssql3 = ssql3 & "     ,(select sum(igstamt)+sum(Cgstamt)+sum(Sgstamt) from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType "
        ssql3 = ssql3 & "    and g1.VchType=9 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ") as SVatamt"
        ssql3 = ssql3 & "     ,(select sum(igstamt)+sum(Cgstamt)+sum(Sgstamt)  from gstsummary as g1 where g1.taxrate=gstsummary.taxrate and g1.ZeroTaxType= gstsummary.ZeroTaxType "
        ssql3 = ssql3 & "    and g1.VchType=3 and dated >= " & Cdate_voucher(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & Cdate_voucher(CDate(ReportFilters.Item(1)), 0, False) & ")  as SRVatamt"
        ssql3 = ssql3 & "     from gstsummary where vchtype in (9,3)"
        ssql3 = ssql3 & "   group by taxrate, zerotaxtype "
        ssql3 = ssql3 & "   ) as v group by taxrate,Zero order by taxrate"

        rsEntry3 = New ADODB.Recordset
        rsEntry3 = QueryExecutor.RunSqlQueryReturn(ssql3, 1)
        cnt = 1
        Do While Not rsEntry3.EOF
            arr(0) = ""
            arr(1) = ""
            arr(2) = ""
            arr(3) = ""
            arr(4) = ""
            arr(5) = ""
            arr(6) = ""
            arr(7) = ""
            arr(8) = ""

            ' Every sale amount and buffer cell is reset for each row, so a null field cannot
            ' carry over the previous rate's value.
            STax_TaxAmt = 0
            STax_rTaxAmt = 0
            STax_VatAmt = 0
            STax_rVatAmt = 0
            STax_NetTaxAmt = 0
            STax_NetVatAmt = 0

            TaxRate = 0
            If Not IsDBNull(rsEntry3.Fields("taxrate").Value) Then
                TaxRate = rsEntry3.Fields("taxrate").Value
            End If

            If Not IsDBNull(rsEntry3.Fields("SaleAmt").Value) Then
                STax_TaxAmt = rsEntry3.Fields("SaleAmt").Value
            End If

            If Not IsDBNull(rsEntry3.Fields("SaleVat").Value) Then
                STax_VatAmt = rsEntry3.Fields("SaleVat").Value
            End If

            If Not IsDBNull(rsEntry3.Fields("SaleRAmt").Value) Then
                STax_rTaxAmt = rsEntry3.Fields("SaleRAmt").Value
            End If
            If Not IsDBNull(rsEntry3.Fields("SaleRvat").Value) Then
                STax_rVatAmt = rsEntry3.Fields("SaleRvat").Value
            End If

            ' Net is again the plain sum of the main and return figures.
            STax_NetTaxAmt = STax_TaxAmt + STax_rTaxAmt
            STax_NetVatAmt = STax_VatAmt + STax_rVatAmt

            If TaxRate <> 0 Then
                arr(0) = "VAT " & rsEntry3.Fields("taxrate").Value & "%"
            Else
                ' Sale labels come from the derived Zero column, which holds the real zerotaxtype
                ' only when the rate is 0.
                If rsEntry3.Fields("Zero").Value = 0 Then
                    arr(0) = "Exempt"
                Else
                    If rsEntry3.Fields("Zero").Value = 1 Then
                        arr(0) = "Nill Rate"
                    End If
                    If rsEntry3.Fields("Zero").Value = 2 Then
                        arr(0) = "Zero Rate"
                    End If
                    If rsEntry3.Fields("Zero").Value > 2 Then
                        arr(0) = "Non VAT"
                    End If
                End If
            End If


            ' Signs are the reverse of the purchase block: the main, VAT and net columns are
            ' negated, while the return columns are shown as read. For SaleAmt 1000 and SaleRAmt
            ' -200, the row shows -1000, -200 and a net of -800.
            arr(1) = gRoundNew(STax_TaxAmt * -1, 2)
            arr(2) = gRoundNew(STax_VatAmt * -1, 2)
            arr(3) = gRoundNew(STax_rTaxAmt, 2)
            arr(4) = gRoundNew(STax_rVatAmt, 2)
            arr(5) = gRoundNew(STax_NetTaxAmt * -1, 2)
            arr(6) = gRoundNew(STax_NetVatAmt * -1, 2)

            ' The footer takes the sale net VAT as read, not negated as the row shows it. With an
            ' opening gsto of 380, purchase net VAT of 90 and sale net VAT of 150,
            ' Throw_Total_Footer(6) ends at -380 + 90 + 150 = -140.
            Throw_Total_Footer(6) = gRoundNew(Throw_Total_Footer(6) + STax_NetVatAmt, 2)

            lvi = New ListViewItem(arr)
            lvi.Tag = "VATSummaries_VATSummaryOnEnter;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & rsEntry3.Fields("taxrate").Value & ";Sale;" & arr(0) & ";"
            MastList.Items.Add(lvi)


            STax_Tot_TaxAmt = STax_Tot_TaxAmt + STax_TaxAmt
            STax_Tot_VatAmt = STax_Tot_VatAmt + STax_VatAmt
            STax_Tot_rTaxAmt = STax_Tot_rTaxAmt + STax_rTaxAmt
            STax_Tot_rVatAmt = STax_Tot_rVatAmt + STax_rVatAmt
            STax_Tot_NetTaxAmt = STax_Tot_NetTaxAmt + STax_NetTaxAmt
            STax_Tot_NetVatAmt = STax_Tot_NetVatAmt + STax_NetVatAmt

            rsEntry3.MoveNext()

        Loop
        rsEntry3.Close()

        ' The sale total row applies the same sign rules to the unrounded section sums.
        arr(0) = " Total "
        arr(1) = gRoundNew(STax_Tot_TaxAmt * -1, 2)
        arr(2) = gRoundNew(STax_Tot_VatAmt * -1, 2)
        arr(3) = gRoundNew(STax_Tot_rTaxAmt, 2)
        arr(4) = gRoundNew(STax_Tot_rVatAmt, 2)
        arr(5) = gRoundNew(STax_Tot_NetTaxAmt * -1, 2)
        arr(6) = gRoundNew(STax_Tot_NetVatAmt * -1, 2)

        lvi = New ListViewItem(arr)
        lvi.ForeColor = Color.Brown
        ' Same tag layout as the purchase total, with an empty rate field and the section name
        ' Sale.
        lvi.Tag = "VATSummaries_VATSummaryOnEnter;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ";Sale;" & arr(0) & ";"
        MastList.Items.Add(lvi)


        ' The completion flags match the early exit path. reportAbort ends as True here, and the
        ' abort check in the opening loop reads that flag.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


End Class
