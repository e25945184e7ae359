' Fills the report ListView with one row per voucher and tax rate from the gstsummary table, using
' the caller's filters: date range in ReportFilters(0) and (1), tax rate in (2), "Purchase" or
' "Sale" in (3), and a tax type label in (4). The same call also builds the columns and header
' text, and adds each row's amounts into Throw_Total_Footer cells 4 to 6 as formatted strings.
' ReportReload and the RefreshReport box decide whether a call reloads at all.
' AppGlobals.reportAbort is checked on every row, so other code can stop the load part way.
Imports ADODB

Partial Public Class VATReportModule
    Public Sub LoadVATSummaries_VATSummaryOnEnter(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const DateAD As String = CompanyDateTypeAD
        Dim RowIndex As Long

        ' When the refresh box is checked and a load has already run, only the end-of-load flags
        ' are set and the list is left as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.TmpEnterCnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Marks the report as loaded, so a later call with the refresh box checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "VAT Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call HeadingFooterButtons_Details(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim GrssAmt As Double = 0
        MastList.Columns.Add("Dated", 100, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, Windows.Forms.HorizontalAlignment.Center)
        MastList.Columns.Add("Account", 350, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Bill Amt.", 130, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Purchase Amt.", 130, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amt.", 130, Windows.Forms.HorizontalAlignment.Right)
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call Gload_List("VATSummaries_VATSummaryOnEnter", MastList)
        Dim lLabels(50) As String
        Dim ldata As Windows.Forms.ListViewItem
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' AD company dates, unless DateSettingRomanout is set, go through ConvertDisplayDate;
        ' every other case prints dd-MM-yyyy. The row dates below use the same rule.
        If AppGlobals.Comp_CompanyDateType = DateAD And Not AppGlobals.DateSettingRomanout = True Then
            Lbl_Header5.Text = "From : " & ConvertDisplayDate(ReportFilters(0)) & " To : " & ConvertDisplayDate(ReportFilters(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' The test is on the tax rate filter, but the header shows the tax type text from index 4.
        If ReportFilters(2) <> "" Then Lbl_Header4.Text = "Tax Type :  " & ReportFilters(4)

        ' Rows are grouped by voucher and tax rate, while billAmt sums all tran1 amounts of the
        ' voucher. A voucher with two tax rates therefore repeats the same bill amount on both
        ' rows.
        Dim Sql As String = " select dated,vchno,vchcode,vchtype,seriescode,taxrate,"
        Sql &= " (select name from master1 where code = gstsummary.partycode) as party ,"
        Sql &= " (select sum(Amount)  from tran1 where vchcode=gstsummary.vchcode) as billAmt,"
        Sql &= " sum(taxamt) as taxAmt1, sum(cgstamt) as cgstAmt1,sum(sgstamt) as sgstAmt1,sum(igstamt) as igstAmt1  "
        Sql &= " from gstsummary where "

        ' Purchase maps to voucher types 2 and 10, and Sale maps to 3 and 9.
        If ReportFilters(3) = "Purchase" Then
            Sql &= " vchtype in (2,10)"
        ElseIf ReportFilters(3) = "Sale" Then
            Sql &= " vchtype in (3,9)"
        End If

        If ReportFilters(2) = "" Then
            Sql &= " "
        Else
            ' Val, Str and Trim turn the filter into bare numeric text; for example "13%" becomes
            ' 13, then " 13", then "13".
            Sql &= " and taxrate=" & Trim(Str(Val(ReportFilters(2)))) & ""
        End If

        ' Both ends of the date range are inclusive.
        Sql &= " and dated >= " & ConvertDateToSqlString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & ConvertDateToSqlString(CDate(ReportFilters(1)), 0, False)

        Sql &= " group by dated,vchno,vchcode,vchtype,seriescode,taxrate,partycode"

        Dim rsRegn As New Recordset
        rsRegn = AppGlobals.RunSqlQueryReturn(Sql, 1)

        RowIndex = 1
        Dim BillAmt As Double = 0
        Dim AmountSeperator As Double = 0
        Dim CgstAmt As Double = 0
        Dim SgstAmt As Double = 0
        Dim IgstAmt As Double = 0
        Dim ItmVatAmt As Double = 0

        Do While Not rsRegn.EOF
            ' An abort closes the recordset and leaves at once, so the rows already added stay and
            ' the progress bar stays visible.
            If AppGlobals.reportAbort = True Then
                rsRegn.Close()
                Exit Sub
            End If
            ' RowIndex starts at 1 before it is used, so with 4 records the bar reads 25, 50, 75
            ' and then 100 on the last row.
            PrgressBar.Value = (RowIndex / rsRegn.RecordCount) * 100
            RowIndex += 1
            lLabels(0) = ""
            lLabels(1) = ""
            lLabels(2) = ""
            lLabels(3) = ""
            lLabels(4) = "" 'Bill amt
            lLabels(5) = "" 'Purchase amt
            lLabels(6) = "" 'Vat amt


            BillAmt = 0
            AmountSeperator = 0
            CgstAmt = 0
            SgstAmt = 0
            IgstAmt = 0
            ItmVatAmt = 0

            ' A NULL sum, such as a voucher with no tran1 lines, counts as 0.
            If Not IsDBNull(rsRegn.Fields("billAmt").Value) Then BillAmt = rsRegn.Fields("billAmt").Value
            If Not IsDBNull(rsRegn.Fields("taxAmt1").Value) Then AmountSeperator = rsRegn.Fields("taxAmt1").Value
            If Not IsDBNull(rsRegn.Fields("cgstAmt1").Value) Then CgstAmt = rsRegn.Fields("cgstAmt1").Value
            If Not IsDBNull(rsRegn.Fields("sgstAmt1").Value) Then SgstAmt = rsRegn.Fields("sgstAmt1").Value
            If Not IsDBNull(rsRegn.Fields("igstAmt1").Value) Then IgstAmt = rsRegn.Fields("igstAmt1").Value

            ' The VAT column is the sum of the three split taxes, while the Purchase Amt column
            ' takes the summed taxamt.
            ItmVatAmt = CgstAmt + SgstAmt + IgstAmt

            If AppGlobals.Comp_CompanyDateType = DateAD And Not AppGlobals.DateSettingRomanout = True Then
                lLabels(0) = ConvertDisplayDate(rsRegn.Fields("dated").Value)
            Else
                lLabels(0) = Format(rsRegn.Fields("dated").Value, "dd-MM-yyyy")
            End If
            lLabels(1) = Trim(rsRegn.Fields("vchno").Value)
            lLabels(2) = rsRegn.Fields("party").Value
            lLabels(3) = AppGlobals.Vchtype2ShortName(rsRegn.Fields("vchtype").Value)
            ' Bill amount is positive for types 2 and 9 and negated for 3 and 10; a type 3 bill of
            ' 500 shows -500. Any other type leaves the cell blank and adds nothing to the total.
            If rsRegn.Fields("vchtype").Value = 2 Or rsRegn.Fields("vchtype").Value = 9 Then
                lLabels(4) = FormatAmount(BillAmt, 2) ' amt 
                ' A blank footer cell counts as 0. The running total is stored back as formatted
                ' text and converted again on the next add, so it carries across rows.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + BillAmt, 2)
            ElseIf rsRegn.Fields("vchtype").Value = 3 Or rsRegn.Fields("vchtype").Value = 10 Then
                lLabels(4) = FormatAmount(BillAmt * -1, 2) ' amt 
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + (BillAmt * -1), 2)
            End If
            ' Purchase and VAT amounts use a different pairing from the bill column: positive for
            ' types 2 and 10, and negated for 3 and 9.
            If rsRegn.Fields("vchtype").Value = 2 Or rsRegn.Fields("vchtype").Value = 10 Then
                lLabels(5) = FormatAmount(AmountSeperator, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (AmountSeperator), 2)

                lLabels(6) = FormatAmount(ItmVatAmt, 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + (ItmVatAmt), 2)
            ElseIf rsRegn.Fields("vchtype").Value = 9 Or rsRegn.Fields("vchtype").Value = 3 Then
                lLabels(5) = FormatAmount((AmountSeperator) * -1, 2) ' amt 
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + (AmountSeperator * -1), 2)

                lLabels(6) = FormatAmount((ItmVatAmt * -1), 2) ' amt 
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatAmount(Throw_Total_Footer(6) + (ItmVatAmt * -1), 2)
            End If

            ldata = New Windows.Forms.ListViewItem(lLabels)
            ' The tag packs vchcode, vchtype and seriescode, each followed by a semicolon.
            ldata.Tag = rsRegn.Fields("vchcode").Value & ";" & rsRegn.Fields("vchtype").Value & ";" & rsRegn.Fields("seriescode").Value & ";"
            MastList.Items.Add(ldata)
            rsRegn.MoveNext()
        Loop
        rsRegn.Close()
        ' These flags match the ones set on the early exit at the top of the method.
        AppGlobals.TmpEnterCnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
        Exit Sub
    End Sub
End Class
