' Builds a VAT summary report in a ListView for the date range held in ReportFilters(0) and
' ReportFilters(1). It sets up seven amount columns and writes an opening-VAT row. It then runs
' five purchase queries and five sale queries against GSTSummary, one per tax rate, and each
' appends at most one row. Per-rate figures are kept in locals that outlive their own loop, so the
' purchase Total and the sale Total only work because the loops run in this fixed order. The
' sale-minus-purchase differences are added into the caller's Throw_Total_Footer array. The shared
' AppGlobals.reportAbort and tmpentercnt flags, together with the ByRef ReportReload flag, control
' whether a run starts, stops early or is marked finished.
Partial Public Class VATReportModule

    ''' <summary>
    ''' Rebuilds MastList from scratch unless the guard below skips the run. ReportFilters(0) and
    ''' ReportFilters(1) must convert with CDate, or the call throws once the columns are already
    ''' built. AppGlobals.reportAbort must be False on entry, or the first loop that checks it exits
    ''' at its first row and leaves only empty columns and the header label. The controls themselves
    ''' are only read and written through their properties.
    ''' </summary>
    Sub LoadVATSummaries_VATSummary1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcntr As Long
        Dim RSSUM As ADODB.Recordset
        Dim I As Integer
        Dim Strsql As String
        Dim ListItm As ListViewItem
        ' One buffer of 21 strings is reused for every row. Each row clears indexes 0 to 15 and
        ' then fills 0 to 6 to match the seven columns. A value not cleared or overwritten carries
        ' into the next ListViewItem, which is why the spacer row below blanks columns 1 to 6 by
        ' hand.
        Dim ItmArr(20) As String
        ' When Refresh is ticked and an earlier call has already set ReportReload, nothing is
        ' rebuilt. The same closing steps as the normal end still run, so the progress bar is
        ' hidden and both globals read True.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the hidden progress bar repaint before control goes back to the caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, and because the flag is ByRef the caller's variable changes
        ' too. A later call with RefreshReport ticked therefore takes the early exit above.
        ReportReload = True
        LableHading.Text = "Vat Summary"
        ' Old rows and columns are removed first, so every run rebuilds the whole grid, including
        ' the column set.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' HideHeader is handed the footer array as well as the labels. Footer entries 1 to 6 are
        ' later added to rather than overwritten, so whatever this call leaves in them is the
        ' starting value of each footer total.
        HideHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Column order fixes the meaning of ItmArr: 0 holds the label, then taxable amount, VAT,
        ' return amount, return VAT, net amount and net VAT.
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
        ' HideMasterFields runs after the columns exist and is given this report's key. The view,
        ' grid and full-row settings are applied again right after it, so they end up as set here
        ' whatever that call changed.
        HideMasterFields("VATSummaries_VATSummary", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        '-------------- total colums -------------------
        Dim Print_Sl As Integer
        ' TotalOAmt is the opening VAT. Apart from its own row, it feeds only footer column 6.
        Dim TotalOAmt As Double
        Dim TotalPamt As Double
        Dim Totalpvat As Double
        Dim TotalPRamt As Double
        Dim TotalPRvat As Double
        Dim TotalNetamt As Double
        Dim TotalNetvamt As Double
        '1.1 vat5
        Dim Pamt1_5 As Double
        Dim Pvamt1_5 As Double
        Dim PRamt1_5 As Double
        Dim PRvamt1_5 As Double
        Dim Netamt1_5 As Double
        Dim Netvamt1_5 As Double
        '1.2 vat vat/exempt Out Scope %
        Dim Pamt1_8 As Double
        Dim Pvamt1_8 As Double
        Dim PRamt1_8 As Double
        Dim PRvamt1_8 As Double
        Dim Netamt1_8 As Double
        Dim Netvamt1_8 As Double
        '1.3 vat vat13 %
        Dim Pamt1_13 As Double
        Dim Pvamt1_13 As Double
        Dim PRamt1_13 As Double
        Dim PRvamt1_13 As Double
        Dim Netamt1_13 As Double
        Dim Netvamt1_13 As Double
        'vatvat12 %
        Dim Pamt1_12 As Double
        Dim Pvamt1_12 As Double
        Dim PRamt1_12 As Double
        Dim PRvamt1_12 As Double
        Dim Netamt1_12 As Double
        Dim Netvamt1_12 As Double
        '1.5 vat18
        Dim Pamt1_18 As Double
        Dim Pvamt1_18 As Double
        Dim PRamt1_18 As Double
        Dim PRvamt1_18 As Double
        Dim Netamt1_18 As Double
        Dim Netvamt1_18 As Double
        'sale vat 5
        Dim samt1_5 As Double
        Dim svamt1_5 As Double
        Dim SRamt1_5_1 As Double
        Dim SRvamt1_5_1 As Double
        Dim netamt1_5_1 As Double
        Dim netvamt1_5_1 As Double
        Dim STotalPamt As Double
        Dim STotalpvat As Double
        Dim STotalPRamt As Double
        Dim STotalPRvat As Double
        Dim STotalNetamt As Double
        Dim STotalNetvamt As Double
        'sale vat/exempt Out Scope %
        Dim samt1_6 As Double
        Dim svamt1_6 As Double
        Dim SRamt1_6_1 As Double
        Dim SRvamt1_6_1 As Double
        Dim netamt1_6_1 As Double
        Dim netvamt1_6_1 As Double
        'sale vat 13
        Dim samt1_7 As Double
        Dim svamt1_7 As Double
        Dim SRamt1_7_1 As Double
        Dim SRvamt1_7_1 As Double
        Dim netamt1_7_1 As Double
        Dim netvamt1_7_1 As Double
        'sale vat12
        Dim samt1_8 As Double
        Dim svamt1_8 As Double
        Dim SRamt1_8_1 As Double
        Dim SRvamt1_8_1 As Double
        Dim netamt1_8_1 As Double
        Dim netvamt1_8_1 As Double
        'sale vat 18
        Dim samt1_9 As Double
        Dim svamt1_9 As Double
        Dim SRamt1_9_1 As Double
        Dim SRvamt1_9_1 As Double
        Dim netamt1_9_1 As Double
        Dim netvamt1_9_1 As Double


        ' An English company date type without the Roman-out setting uses FormatEnglishDate. Every
        ' other combination falls back to a fixed dd-MM-yyyy pattern.
        If AppGlobals.Comp_CompanyDateType = Date_English And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header5.Text = "From : " & FormatEnglishDate(CDate(ReportFilters(0))) & " To : " & FormatEnglishDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If


        ' For each tax rate, the inner subquery sums taxamt over rows dated on or after the from
        ' date, of any voucher type. The outer sum adds the per-rate sums into a single value.
        ' Because the outer select is an aggregate with no group by, it yields exactly one row
        ' even when GSTSummary is empty, and OAmt1 is then null.
        Strsql = "   select sum(OAmt) as OAmt1 from(" & _
               "select (select sum(taxamt) from GSTSummary as g where g.taxrate=GSTSummary.taxrate and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & " ) as OAmt from GSTSummary group by taxrate ) as v "

        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            ' Progress is a percentage of rows read. With the single row here, 1 / 1 * 100 gives
            ' 100.
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            TotalOAmt = 0
            ' A null sum leaves the opening figure at 0. Otherwise the sign is flipped, so a
            ' stored sum of -350 is shown as 350.
            If Not IsDBNull(RSSUM.Fields("OAmt1").Value) Then TotalOAmt = (RSSUM.Fields("OAmt1").Value * -1)
            ' The opening row puts zeros in columns 1 to 5 and shows its figure only under Net
            ' Vat.
            ItmArr(0) = " Opening VAT"
            ItmArr(1) = 0
            ItmArr(2) = 0
            ItmArr(3) = 0
            ItmArr(4) = 0
            ItmArr(5) = 0
            ItmArr(6) = funcRoundWill(TotalOAmt, 2)
            ListItm = New ListViewItem(ItmArr)
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'vat5 Purchase-----------------
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as pamt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Pvat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(5)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' The query built above takes purchase amounts from vchtype 2 and purchase returns from
        ' vchtype 10, and sums VAT as igstamt + cgstamt + sgstamt, all within the from/to range.
        ' The outer where clause keeps only rate 5 and groups by taxrate, so at most one row comes
        ' back. With no matching row, the loop body is skipped and no 5% line is added. The new
        ' Recordset created here is replaced at once by the one the query returns.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            ' An abort leaves the sub at once. The list stays partly filled and the progress bar
            ' stays visible, because the closing steps at the end are skipped.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading so that a null column shows as 0 rather than a value left over
            ' from earlier.
            Pamt1_5 = 0 : Pvamt1_5 = 0 : PRamt1_5 = 0 : PRvamt1_5 = 0 : Netamt1_5 = 0 : Netvamt1_5 = 0
            If Not IsDBNull(RSSUM.Fields("pamt").Value) Then Pamt1_5 = RSSUM.Fields("pamt").Value
            If Not IsDBNull(RSSUM.Fields("Pvat").Value) Then Pvamt1_5 = RSSUM.Fields("Pvat").Value
            ' Return sums are negated before use. A stored purchase-return sum of -200 becomes
            ' 200, and with purchases of 1000 the net below is 1000 - 200 = 800.
            If Not IsDBNull(RSSUM.Fields("PRamt").Value) Then PRamt1_5 = RSSUM.Fields("PRamt").Value * -1
            If Not IsDBNull(RSSUM.Fields("PRvat").Value) Then PRvamt1_5 = RSSUM.Fields("PRvat").Value * -1

            Netamt1_5 = Pamt1_5 - PRamt1_5
            Netvamt1_5 = Pvamt1_5 - PRvamt1_5
            ' The "1. Purchase" heading is added inside this loop, so it appears only when the 5%
            ' purchase query returns a row. It uses the freshly cleared buffer, so columns 1 to 6
            ' are blank.
            ItmArr(0) = "1. Purchase"
            ListItm = New ListViewItem(ItmArr)
            ListItm.ForeColor = Color.Blue
            MastList.Items.Add(ListItm)
            ItmArr(0) = " 1.1 VAT 5 %"
            ItmArr(1) = funcRoundWill(Pamt1_5, 2)
            ItmArr(2) = funcRoundWill(Pvamt1_5, 2)
            ItmArr(3) = funcRoundWill(PRamt1_5, 2)
            ItmArr(4) = funcRoundWill(PRvamt1_5, 2)
            ItmArr(5) = funcRoundWill(Netamt1_5, 2)
            ItmArr(6) = funcRoundWill(Netvamt1_5, 2)
            ListItm = New ListViewItem(ItmArr)
            ' The Tag is a semicolon-separated string: the report key, the from and to filter
            ' values, the flags Y, N and N, and a trailing semicolon. Purchase rate rows and the
            ' purchase Total carry the PurchaseBillWise key and sale rate rows carry SaleBillWise.
            ' Headings, the spacer, the opening row and the sale Total get no Tag.
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'vat vat/exempt Out Scope %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as pamt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Pvat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(0)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Same query shape as the 5% block, restricted to rate 0. This row is labelled as the
        ' exempt line.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        ' Unlike the 5% loop, this loop neither checks reportAbort nor moves the progress bar.
        Do While RSSUM.EOF = False
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Same reset as the 5% block, so a null column shows as 0 and not as an earlier value.
            Pamt1_8 = 0 : Pvamt1_8 = 0 : PRamt1_8 = 0 : PRvamt1_8 = 0 : Netamt1_8 = 0 : Netvamt1_8 = 0
            If Not IsDBNull(RSSUM.Fields("pamt").Value) Then Pamt1_8 = RSSUM.Fields("pamt").Value
            If Not IsDBNull(RSSUM.Fields("Pvat").Value) Then Pvamt1_8 = RSSUM.Fields("Pvat").Value
            ' Same sign handling as the 5% block: the return sums are negated before the nets are
            ' taken.
            If Not IsDBNull(RSSUM.Fields("PRamt").Value) Then PRamt1_8 = RSSUM.Fields("PRamt").Value * -1
            If Not IsDBNull(RSSUM.Fields("PRvat").Value) Then PRvamt1_8 = RSSUM.Fields("PRvat").Value * -1
            ' The net is purchases minus the negated returns. For example, 400 - 50 gives 350.
            Netamt1_8 = Pamt1_8 - PRamt1_8
            Netvamt1_8 = Pvamt1_8 - PRvamt1_8
            ' This row is placed under the purchase heading and carries the purchase drill-down
            ' Tag.
            ItmArr(0) = " 1.2 VAT/Exempt %"
            ItmArr(1) = funcRoundWill(Pamt1_8, 2)
            ItmArr(2) = funcRoundWill(Pvamt1_8, 2)
            ItmArr(3) = funcRoundWill(PRamt1_8, 2)
            ItmArr(4) = funcRoundWill(PRvamt1_8, 2)
            ItmArr(5) = funcRoundWill(Netamt1_8, 2)
            ItmArr(6) = funcRoundWill(Netvamt1_8, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop
        'vat vat13 %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as pamt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Pvat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(13)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 13 purchase block, which uses the same query and sign rules as the 5% block.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        ' No abort check or progress update in this loop either.
        Do While RSSUM.EOF = False
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset so that a missing rate-13 row leaves all six figures at 0 for the purchase
            ' Total.
            Pamt1_13 = 0 : Pvamt1_13 = 0 : PRamt1_13 = 0 : PRvamt1_13 = 0 : Netamt1_13 = 0 : Netvamt1_13 = 0
            If Not IsDBNull(RSSUM.Fields("pamt").Value) Then Pamt1_13 = RSSUM.Fields("pamt").Value
            If Not IsDBNull(RSSUM.Fields("Pvat").Value) Then Pvamt1_13 = RSSUM.Fields("Pvat").Value
            ' The return amount is negated, so a stored -120 is shown and subtracted as 120.
            If Not IsDBNull(RSSUM.Fields("PRamt").Value) Then PRamt1_13 = RSSUM.Fields("PRamt").Value * -1
            If Not IsDBNull(RSSUM.Fields("PRvat").Value) Then PRvamt1_13 = RSSUM.Fields("PRvat").Value * -1
            ' Net amount and net VAT follow the same subtraction as the other purchase rates.
            Netamt1_13 = Pamt1_13 - PRamt1_13
            Netvamt1_13 = Pvamt1_13 - PRvamt1_13
            ' The label is the only thing that tells this row apart from the other purchase rates.
            ItmArr(0) = " 1.3 VAT 13 %"
            ItmArr(1) = funcRoundWill(Pamt1_13, 2)
            ItmArr(2) = funcRoundWill(Pvamt1_13, 2)
            ItmArr(3) = funcRoundWill(PRamt1_13, 2)
            ItmArr(4) = funcRoundWill(PRvamt1_13, 2)
            ItmArr(5) = funcRoundWill(Netamt1_13, 2)
            ItmArr(6) = funcRoundWill(Netvamt1_13, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop


        'vat vat12 %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as pamt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Pvat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(12)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 12 purchase block, which uses the same query and sign rules as the 5% block.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        ' No abort check or progress update in this loop.
        Do While RSSUM.EOF = False
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sums of this rate.
            Pamt1_12 = 0 : Pvamt1_12 = 0 : PRamt1_12 = 0 : PRvamt1_12 = 0 : Netamt1_12 = 0 : Netvamt1_12 = 0
            If Not IsDBNull(RSSUM.Fields("pamt").Value) Then Pamt1_12 = RSSUM.Fields("pamt").Value
            If Not IsDBNull(RSSUM.Fields("Pvat").Value) Then Pvamt1_12 = RSSUM.Fields("Pvat").Value
            ' The negation of the returns matches the other purchase rates, which keeps the Total
            ' consistent.
            If Not IsDBNull(RSSUM.Fields("PRamt").Value) Then PRamt1_12 = RSSUM.Fields("PRamt").Value * -1
            If Not IsDBNull(RSSUM.Fields("PRvat").Value) Then PRvamt1_12 = RSSUM.Fields("PRvat").Value * -1
            ' Net figures for rate 12 feed TotalNetamt and TotalNetvamt in the sale 5% loop.
            Netamt1_12 = Pamt1_12 - PRamt1_12
            Netvamt1_12 = Pvamt1_12 - PRvamt1_12
            ' The label text is set by hand for each block.
            ItmArr(0) = " 1.4 VAT 12 %"
            ItmArr(1) = funcRoundWill(Pamt1_12, 2)
            ItmArr(2) = funcRoundWill(Pvamt1_12, 2)
            ItmArr(3) = funcRoundWill(PRamt1_12, 2)
            ItmArr(4) = funcRoundWill(PRvamt1_12, 2)
            ItmArr(5) = funcRoundWill(Netamt1_12, 2)
            ItmArr(6) = funcRoundWill(Netvamt1_12, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'vat 18% puchase
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as pamt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=2  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Pvat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=10  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as PRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(18)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 18 purchase block, which is the last purchase query. Its locals are the final
        ' inputs to the purchase Total.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        ' No abort check or progress update in this loop.
        Do While RSSUM.EOF = False
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sums of this rate.
            Pamt1_18 = 0 : Pvamt1_18 = 0 : PRamt1_18 = 0 : PRvamt1_18 = 0 : Netamt1_18 = 0 : Netvamt1_18 = 0
            If Not IsDBNull(RSSUM.Fields("pamt").Value) Then Pamt1_18 = RSSUM.Fields("pamt").Value
            If Not IsDBNull(RSSUM.Fields("Pvat").Value) Then Pvamt1_18 = RSSUM.Fields("Pvat").Value
            ' Returns are negated as in the other purchase blocks.
            If Not IsDBNull(RSSUM.Fields("PRamt").Value) Then PRamt1_18 = RSSUM.Fields("PRamt").Value * -1
            If Not IsDBNull(RSSUM.Fields("PRvat").Value) Then PRvamt1_18 = RSSUM.Fields("PRvat").Value * -1
            ' For example, purchases of 2000 and stored returns of -300 give 2000 - 300 = 1700.
            Netamt1_18 = Pamt1_18 - PRamt1_18
            Netvamt1_18 = Pvamt1_18 - PRvamt1_18
            ' The label text is set by hand for each block.
            ItmArr(0) = " 1.4 VAT 18 %"
            ItmArr(1) = funcRoundWill(Pamt1_18, 2)
            ItmArr(2) = funcRoundWill(Pvamt1_18, 2)
            ItmArr(3) = funcRoundWill(PRamt1_18, 2)
            ItmArr(4) = funcRoundWill(PRvamt1_18, 2)
            ItmArr(5) = funcRoundWill(Netamt1_18, 2)
            ItmArr(6) = funcRoundWill(Netvamt1_18, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        '---------------------sale part
        'sale vat 5%
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as samt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Svat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(5)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' The sale query has the same shape as the purchase queries, but it takes sales from
        ' vchtype 9 and sale returns from vchtype 3, with the aliases samt, SRamt, Svat and SRvat.
        ' It is limited to rate 5.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            ' This and every later sale loop check reportAbort and update the progress bar.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            samt1_5 = 0 : svamt1_5 = 0 : SRamt1_5_1 = 0 : SRvamt1_5_1 = 0 : netamt1_5_1 = 0 : netvamt1_5_1 = 0
            ' For sales the sign handling is the reverse of purchases: sale sums are negated and
            ' return sums are used as stored. A stored sale sum of -5000 becomes 5000, and with
            ' returns of 300 the net is 5000 - 300 = 4700.
            If Not IsDBNull(RSSUM.Fields("samt").Value) Then samt1_5 = (RSSUM.Fields("samt").Value * -1)
            If Not IsDBNull(RSSUM.Fields("Svat").Value) Then svamt1_5 = (RSSUM.Fields("Svat").Value * -1)
            If Not IsDBNull(RSSUM.Fields("SRamt").Value) Then SRamt1_5_1 = RSSUM.Fields("SRamt").Value
            If Not IsDBNull(RSSUM.Fields("SRvat").Value) Then SRvamt1_5_1 = RSSUM.Fields("SRvat").Value
            netamt1_5_1 = (samt1_5 - SRamt1_5_1)
            netvamt1_5_1 = (svamt1_5 - SRvamt1_5_1)

            ' The purchase totals are summed here, inside the sale 5% loop, from the locals left
            ' by the five purchase loops. The purchase Total, the spacer and the "2. Sale" heading
            ' are therefore added only when the 5% sale query returns a row.
            TotalPamt = Pamt1_5 + Pamt1_8 + Pamt1_13 + Pamt1_12 + Pamt1_18
            Totalpvat = Pvamt1_5 + Pvamt1_8 + Pvamt1_13 + Pvamt1_12 + Pvamt1_18
            TotalPRamt = PRamt1_5 + PRamt1_8 + PRamt1_13 + PRamt1_12 + PRamt1_18
            TotalPRvat = PRvamt1_5 + PRvamt1_8 + PRvamt1_13 + PRvamt1_12 + PRvamt1_18
            TotalNetamt = Netamt1_5 + Netamt1_8 + Netamt1_13 + Netamt1_12 + Netamt1_18
            TotalNetvamt = Netvamt1_5 + Netvamt1_8 + Netvamt1_13 + Netvamt1_12 + Netvamt1_18

            ' The purchase Total row is brown and carries the purchase drill-down Tag, like the
            ' purchase rate rows.
            ItmArr(0) = " Total "
            ItmArr(1) = funcRoundWill(TotalPamt, 2)
            ItmArr(2) = funcRoundWill(Totalpvat, 2)
            ItmArr(3) = funcRoundWill(TotalPRamt, 2)
            ItmArr(4) = funcRoundWill(TotalPRvat, 2)
            ItmArr(5) = funcRoundWill(TotalNetamt, 2)
            ItmArr(6) = funcRoundWill(TotalNetvamt, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.ForeColor = Color.Brown
            ListItm.Tag = "VATRegister_PurchaseBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            ' Columns 1 to 6 are blanked by hand because the buffer still holds the totals just
            ' written.
            ItmArr(0) = " "
            ItmArr(1) = ""
            ItmArr(2) = ""
            ItmArr(3) = ""
            ItmArr(4) = ""
            ItmArr(5) = ""
            ItmArr(6) = ""
            ListItm = New ListViewItem(ItmArr)
            MastList.Items.Add(ListItm)
            ' The sale heading reuses the blank buffer and takes only a new label.
            ItmArr(0) = "2. Sale"
            ListItm = New ListViewItem(ItmArr)
            ListItm.ForeColor = Color.Blue
            MastList.Items.Add(ListItm)
            ' The 5% sale row follows its heading directly and carries the SaleBillWise Tag.
            ItmArr(0) = " 1.1 VAT 5 %"
            ItmArr(1) = funcRoundWill(samt1_5, 2)
            ItmArr(2) = funcRoundWill(svamt1_5, 2)
            ItmArr(3) = funcRoundWill(SRamt1_5_1, 2)
            ItmArr(4) = funcRoundWill(SRvamt1_5_1, 2)
            ItmArr(5) = funcRoundWill(netamt1_5_1, 2)
            ItmArr(6) = funcRoundWill(netvamt1_5_1, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_SaleBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'sale vat vat/exempt Out Scope %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as samt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Svat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(0)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 0 sale block, with the same query shape and sign rules as the 5% sale block.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sale sums of this rate.
            samt1_6 = 0 : svamt1_6 = 0 : SRamt1_6_1 = 0 : SRvamt1_6_1 = 0 : netamt1_6_1 = 0 : netvamt1_6_1 = 0
            ' Sale sums are negated and returns are taken as stored, as in the 5% sale block.
            If Not IsDBNull(RSSUM.Fields("samt").Value) Then samt1_6 = (RSSUM.Fields("samt").Value) * -1
            If Not IsDBNull(RSSUM.Fields("Svat").Value) Then svamt1_6 = (RSSUM.Fields("Svat").Value) * -1
            If Not IsDBNull(RSSUM.Fields("SRamt").Value) Then SRamt1_6_1 = (RSSUM.Fields("SRamt").Value)
            If Not IsDBNull(RSSUM.Fields("SRvat").Value) Then SRvamt1_6_1 = (RSSUM.Fields("SRvat").Value)

            ' The net is negated sales minus returns.
            netamt1_6_1 = (samt1_6 - SRamt1_6_1)
            netvamt1_6_1 = (svamt1_6 - SRvamt1_6_1)

            ' This label starts with one more leading space than the other rate rows.
            ItmArr(0) = "  1.2 VAT/Exempt %"
            ItmArr(1) = funcRoundWill(samt1_6, 2)
            ItmArr(2) = funcRoundWill(svamt1_6, 2)
            ItmArr(3) = funcRoundWill(SRamt1_6_1, 2)
            ItmArr(4) = funcRoundWill(SRvamt1_6_1, 2)
            ItmArr(5) = funcRoundWill(netamt1_6_1, 2)
            ItmArr(6) = funcRoundWill(netvamt1_6_1, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_SaleBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'sale vat 13  %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as samt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Svat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(13)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 13 sale block, with the same query shape and sign rules as the 5% sale block.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sale sums of this rate.
            samt1_7 = 0 : svamt1_7 = 0 : SRamt1_7_1 = 0 : SRvamt1_7_1 = 0 : netamt1_7_1 = 0 : netvamt1_7_1 = 0
            ' Sale sums are negated and returns are taken as stored.
            If Not IsDBNull(RSSUM.Fields("samt").Value) Then samt1_7 = (RSSUM.Fields("samt").Value) * -1
            If Not IsDBNull(RSSUM.Fields("Svat").Value) Then svamt1_7 = (RSSUM.Fields("Svat").Value) * -1
            If Not IsDBNull(RSSUM.Fields("SRamt").Value) Then SRamt1_7_1 = (RSSUM.Fields("SRamt").Value)
            If Not IsDBNull(RSSUM.Fields("SRvat").Value) Then SRvamt1_7_1 = (RSSUM.Fields("SRvat").Value)

            ' For example, sales of 3000 and returns of 100 give a net of 2900.
            netamt1_7_1 = (samt1_7 - SRamt1_7_1)
            netvamt1_7_1 = (svamt1_7 - SRvamt1_7_1)

            ItmArr(0) = " 1.3 VAT 13 %"
            ItmArr(1) = funcRoundWill(samt1_7, 2)
            ItmArr(2) = funcRoundWill(svamt1_7, 2)
            ItmArr(3) = funcRoundWill(SRamt1_7_1, 2)
            ItmArr(4) = funcRoundWill(SRvamt1_7_1, 2)
            ItmArr(5) = funcRoundWill(netamt1_7_1, 2)
            ItmArr(6) = funcRoundWill(netvamt1_7_1, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_SaleBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop


        'sale vat12  %
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as samt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Svat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(12)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 12 sale block. Its loop also builds the sale Total and updates the footer.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sale sums of this rate.
            samt1_8 = 0 : svamt1_8 = 0 : SRamt1_8_1 = 0 : SRvamt1_8_1 = 0 : netamt1_8_1 = 0 : netvamt1_8_1 = 0
            ' Sale sums are negated and returns are taken as stored.
            If Not IsDBNull(RSSUM.Fields("samt").Value) Then samt1_8 = (RSSUM.Fields("samt").Value) * -1
            If Not IsDBNull(RSSUM.Fields("Svat").Value) Then svamt1_8 = (RSSUM.Fields("Svat").Value) * -1
            If Not IsDBNull(RSSUM.Fields("SRamt").Value) Then SRamt1_8_1 = (RSSUM.Fields("SRamt").Value)
            If Not IsDBNull(RSSUM.Fields("SRvat").Value) Then SRvamt1_8_1 = (RSSUM.Fields("SRvat").Value)
            ' Net amount and net VAT for rate 12 go into the sale totals just below.
            netamt1_8_1 = (samt1_8 - SRamt1_8_1)
            netvamt1_8_1 = (svamt1_8 - SRvamt1_8_1)
            ItmArr(0) = " 1.4 VAT 12 %"
            ItmArr(1) = funcRoundWill(samt1_8, 2)
            ItmArr(2) = funcRoundWill(svamt1_8, 2)
            ItmArr(3) = funcRoundWill(SRamt1_8_1, 2)
            ItmArr(4) = funcRoundWill(SRvamt1_8_1, 2)
            ItmArr(5) = funcRoundWill(netamt1_8_1, 2)
            ItmArr(6) = funcRoundWill(netvamt1_8_1, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_SaleBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            '---sale total
            STotalPamt = samt1_5 + samt1_6 + samt1_7 + samt1_8 + samt1_9
            STotalpvat = svamt1_5 + svamt1_6 + svamt1_7 + svamt1_8 + svamt1_9
            STotalPRamt = SRamt1_5_1 + SRamt1_6_1 + SRamt1_7_1 + SRamt1_8_1 + SRamt1_9_1
            STotalPRvat = SRvamt1_5_1 + SRvamt1_6_1 + SRvamt1_7_1 + SRvamt1_8_1 + SRvamt1_9_1
            STotalNetamt = netamt1_5_1 + netamt1_6_1 + netamt1_7_1 + netamt1_8_1 + netamt1_9_1
            STotalNetvamt = netvamt1_5_1 + netvamt1_6_1 + netvamt1_7_1 + netvamt1_8_1 + netvamt1_9_1

            ItmArr(0) = " Total "
            ItmArr(1) = funcRoundWill(STotalPamt, 2)
            ' A blank or whitespace-only footer entry is set to 0 first, so CDbl, which throws on
            ' an empty string, always gets a number.
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            ' Footer columns 1 to 5 each add (purchase total - sale total) * -1, which is sale
            ' minus purchase, to the value already present. For example, purchases of 10000 and
            ' sales of 15000 add 5000.
            Throw_Total_Footer(1) = funcRoundWill(CDbl(Throw_Total_Footer(1)) + ((TotalPamt - STotalPamt) * -1), 2)
            ItmArr(2) = funcRoundWill(STotalpvat, 2)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            ' Footer column 2 applies the same rule to VAT. Purchase VAT of 1300 and sale VAT of
            ' 1950 add 650.
            Throw_Total_Footer(2) = funcRoundWill(CDbl(Throw_Total_Footer(2)) + ((Totalpvat - STotalpvat) * -1), 2)
            ItmArr(3) = funcRoundWill(STotalPRamt, 2)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
            ' Footer column 3 applies the same rule to the return amounts.
            Throw_Total_Footer(3) = funcRoundWill(CDbl(Throw_Total_Footer(3)) + ((TotalPRamt - STotalPRamt) * -1), 2)
            ItmArr(4) = funcRoundWill(STotalPRvat, 2)
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            ' Footer column 4 applies the same rule to the return VAT.
            Throw_Total_Footer(4) = funcRoundWill(CDbl(Throw_Total_Footer(4)) + ((TotalPRvat - STotalPRvat) * -1), 2)
            ItmArr(5) = funcRoundWill(STotalNetamt, 2)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            ' Footer column 5 applies the same rule to the net amounts.
            Throw_Total_Footer(5) = funcRoundWill(CDbl(Throw_Total_Footer(5)) + ((TotalNetamt - STotalNetamt) * -1), 2)
            ItmArr(6) = funcRoundWill(STotalNetvamt, 2)
            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
            ' Column 6 uses a different rule: it adds opening VAT plus purchase net VAT minus sale
            ' net VAT. For example, opening 200, purchase net VAT 1300 and sale net VAT 1950 add
            ' 200 + 1300 - 1950 = -450.
            Throw_Total_Footer(6) = funcRoundWill(CDbl(Throw_Total_Footer(6)) + ((TotalOAmt + TotalNetvamt) - STotalNetvamt), 2)
            ListItm = New ListViewItem(ItmArr)
            ' The sale Total row is brown and has no Tag.
            ListItm.ForeColor = Color.Brown
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop

        'sale 18% vat
        Strsql = "     Select taxrate" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as samt" & _
                "  ,(select sum(taxamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRamt" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=9  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as Svat" & _
                "  ,(select sum(igstamt+cgstamt+sgstamt) from gstsummary as g where g.taxrate=gstsummary.taxrate and g.vchtype=3  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & ") as SRvat" & _
                "  from GSTSummary where vchtype in(2,9,3,10) and taxrate in(18)  and dated >= " & funcDBDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcDBDateString(CDate(ReportFilters(1)), 0, False) & " group by taxrate"

        ' Rate 18 sale block. It runs after the sale Total row and the footer update above, so its
        ' row is listed below that Total.
        RSSUM = New ADODB.Recordset
        RSSUM = QueryExecutor.RunSqlQueryReturn(Strsql, 1)
        tmpcntr = 1
        Do While RSSUM.EOF = False
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (tmpcntr / RSSUM.RecordCount) * 100
            tmpcntr = tmpcntr + 1
            For I = 0 To 15
                ItmArr(I) = ""
            Next
            Print_Sl = 0
            ' Reset before reading the nullable sale sums of this rate.
            samt1_9 = 0 : svamt1_9 = 0 : SRamt1_9_1 = 0 : SRvamt1_9_1 = 0 : netamt1_9_1 = 0 : netvamt1_9_1 = 0
            ' Sale sums are negated and returns are taken as stored, as in the other sale blocks.
            If Not IsDBNull(RSSUM.Fields("samt").Value) Then samt1_9 = (RSSUM.Fields("samt").Value) * -1
            If Not IsDBNull(RSSUM.Fields("Svat").Value) Then svamt1_9 = (RSSUM.Fields("Svat").Value) * -1
            If Not IsDBNull(RSSUM.Fields("SRamt").Value) Then SRamt1_9_1 = (RSSUM.Fields("SRamt").Value)
            If Not IsDBNull(RSSUM.Fields("SRvat").Value) Then SRvamt1_9_1 = (RSSUM.Fields("SRvat").Value)
            ' For example, sales of 800 and returns of 50 give a net of 750.
            netamt1_9_1 = (samt1_9 - SRamt1_9_1)
            netvamt1_9_1 = (svamt1_9 - SRvamt1_9_1)
            ' This row carries the SaleBillWise Tag like the other sale rate rows.
            ItmArr(0) = " 1.4 VAT 18 %"
            ItmArr(1) = funcRoundWill(samt1_9, 2)
            ItmArr(2) = funcRoundWill(svamt1_9, 2)
            ItmArr(3) = funcRoundWill(SRamt1_9_1, 2)
            ItmArr(4) = funcRoundWill(SRvamt1_9_1, 2)
            ItmArr(5) = funcRoundWill(netamt1_9_1, 2)
            ItmArr(6) = funcRoundWill(netvamt1_9_1, 2)
            ListItm = New ListViewItem(ItmArr)
            ListItm.Tag = "VATRegister_SaleBillWise;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & "Y" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItm)
            RSSUM.MoveNext()
        Loop
        ' The normal finish repeats the steps of the early exit. It leaves reportAbort True, so
        ' the caller must clear that flag before the next build, or every loop that checks it
        ' exits on its first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
