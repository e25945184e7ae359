Imports DenReport
Partial Public Class MixReport
    Public Sub loadGSTSummary_old1(ByRef LableHading As Windows.Forms.Label, ByRef LBL11 As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, _
                              ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, _
                              ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, _
                            ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, _
                            ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' The active model name is read once here. Each of the six ledger balance queries below
        ' tests it against "Acc_Model" to choose between IIf expressions and CASE expressions for
        ' its computed columns.
        Dim DatabaseModel As String = DatabaseHandles.ActiveModel
        ' A Long counter shared by the four headline loops. Each loop resets it to 1, and the
        ' progress bar shows it as a share of that recordset's RecordCount.
        Dim ReportProgressCount As Long

        ' With RefreshReport checked, a call made after ReportReload has already been set to True
        ' builds nothing. It jumps straight to ReportEnd, which hides the progress bar and sets
        ' the two flags. Any other call clears the list and rebuilds it.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        Else
            ' ReportReload is ByRef, so the caller's variable becomes True here. The next call
            ' with RefreshReport checked then takes the early exit above until the caller resets
            ' it.
            ReportReload = True
        End If
        LableHading.Text = "GST Summary"
        ' Items and columns are both cleared, so a rebuild never shows rows or columns left over
        ' from an earlier run in the same ListView.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        'Clear Footers
        MastList.Refresh()
        ' Runs before any column is added. From here on, slots 1 to 5 of Throw_Total_Footer are
        ' summed by the headline loops, one slot per numeric column. A slot that holds only blanks
        ' is treated as zero the first time it is added to.
        Call SetSearchGridHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Six columns are added, and their order fixes the meaning of values(0) to values(5) in
        ' every row below: details, taxable amount, IGST, CGST, SGST or UTSGST, and total tax.
        MastList.Columns.Add("Details ", 360, HorizontalAlignment.Left)
        MastList.Columns.Add("Taxable Amt ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
        ' The fifth caption depends on AppGlobals.Comp_UTState. The "Tax Calculation" caption row
        ' further down makes the same choice, so both headers agree.
        If AppGlobals.Comp_UTState = True Then
            MastList.Columns.Add("UTSGST", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("SGST", 150, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Total Tax ", 150, HorizontalAlignment.Right)
        ' Details view, grid lines and full-row selection are set once the six columns exist.
        ' Every row added later is then drawn across all of them.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Eleven slots, indexes 0 to 10. Rows fill slots 0 to 5, blank rows also clear slot 6, and
        ' slots 7 to 10 are never assigned. The array is reused for every row. This works because
        ' each ListViewItem takes the strings present when it is constructed, so later writes to
        ' values leave rows already added unchanged.
        Dim values(10) As String

        ' Called once all six columns exist, passing the key "GSTSummary" and the list.
        Call fillColoumnSetting("GSTSummary", MastList)

        Dim WhereQry As Object
        Dim WhereQry1 As Object

        ' Two date filters are prepared. WhereQry always filters gstsummary on its own dated
        ' column and serves the input and Dr/Cr note input sections. WhereQry1 serves the output,
        ' Dr/Cr note output and RCM sections. When ReportFilters(3) is "V", WhereQry1 is the same
        ' dated filter; otherwise it keeps only vouchers whose tran1 row has PurcBillDate inside
        ' the range.
        If ReportFilters(3) = "V" Then
            WhereQry = " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and  dated <= " & FormatDate(ReportFilters(1), 0, False) & "" & ""
            WhereQry1 = " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and  dated <= " & FormatDate(ReportFilters(1), 0, False) & "" & ""
        Else
            WhereQry = " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and  dated <= " & FormatDate(ReportFilters(1), 0, False) & "" & ""
            ' In the non-"V" case the string is built in three parts: an open IN subquery on tran1
            ' aliased g, the two inclusive PurcBillDate bounds, and the closing parenthesis added
            ' two lines down. The result reads as " and vchcode in (select vchcode from tran1 as g
            ' where g.PurcBillDate >= from and g.PurcBillDate <= to)", with both dates passed
            ' through the same FormatDate call as the dated filter.
            WhereQry1 = " and vchcode in (select vchcode from tran1 as g where"
            WhereQry1 = WhereQry1 & "  g.PurcBillDate >= " & FormatDate(ReportFilters(0), 0, False) & " and  g.PurcBillDate <= " & FormatDate(ReportFilters(1), 0, False) & ""
            WhereQry1 = WhereQry1 & ")"
        End If

        ' Input GST headline. It takes gstsummary rows that match any of three conditions: vchtype
        ' is 2; the vchcode has a tran1 row with vchtype 16 and one of three expense labels in t1;
        ' or the vchcode has a tran1 row with vchtype 19 and t1 'Registered Expense (B2B)'. With
        ' no GROUP BY the query always yields exactly one row. If nothing matches, every sum is
        ' NULL. totaltax adds three sums, so it is NULL whenever any one of them is.
        Dim SqlString As String = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19)))" & WhereQry
        Dim Source As New ADODB.Recordset
        Source = QueryExecutor.RunSqlQueryReturn(SqlString, 1)
        ' These four locals outlive the loop and feed the "Input GST", "GST Payable" and payment
        ' rows further down. They start at 0. An early exit through the abort check jumps past
        ' every later use, so those rows are never built from partial values.
        Dim PurchTaxableAmt As Double
        Dim PurchIGSTAmt As Double
        Dim PurchCGSTAmt As Double
        Dim PurchSGSTAmt As Double
        ' Reset before the first headline loop so the bar starts from the first row of this
        ' recordset.
        ReportProgressCount = 1
        Do While Not Source.EOF
            ' Polled once per row. If reportAbort is True, the method jumps to ReportEnd and every
            ' later section is skipped. ReportEnd itself leaves the flag True, so the caller must
            ' clear it before each run; otherwise this first loop leaves on its first row.
            If AppGlobals.reportAbort = True Then GoTo ReportEnd
            ' Progress is the share of rows read so far. The aggregate query returns one row, so
            ' the first pass gives 1 / 1 * 100 = 100. With four rows the bar would step through
            ' 25, 50, 75 and 100. The Double result is converted to the bar's integer Value on
            ' assignment.
            PrgressBar.Value = ((ReportProgressCount / Source.RecordCount) * 100)
            ReportProgressCount = ReportProgressCount + 1
            ' Slots 0 to 6 are blanked before each headline row, so no text from the previous row
            ' survives in a column this row leaves empty.
            values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
            values(0) = "Input GST"
            ' A NULL sum, as when no rows match, shows 0.00 and leaves both the footer slot and
            ' the local unchanged at zero. A real value is shown, added to the footer and kept in
            ' PurchTaxableAmt.
            If IsDBNull(Source.Fields("taxableamt").Value) = False Then
                values(1) = FormatAmount(Source.Fields("taxableamt").Value, 2)
                ' Footer slots are strings. A blank slot is first set to 0. The + then converts
                ' the stored text back to a number, adds the new amount, and the result is
                ' formatted again. For example, a blank slot plus 1250.5 becomes
                ' FormatAmount(1250.5, 2), and the next section adds its own taxable amount to
                ' that text.
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + CDbl(Source.Fields("taxableamt").Value), 2)
                PurchTaxableAmt = Source.Fields("taxableamt").Value
            Else
                values(1) = FormatAmount(0, 2)
                PurchTaxableAmt = 0
            End If
            ' Same pattern for IGST, into footer slot 2 and PurchIGSTAmt. The CGST, SGST and total
            ' tax blocks that follow use slots 3, 4 and 5 in the same way.
            If IsDBNull(Source.Fields("igst").Value) = False Then
                values(2) = FormatAmount(Source.Fields("igst").Value, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + CDbl(Source.Fields("igst").Value), 2)
                PurchIGSTAmt = Source.Fields("igst").Value
            Else
                values(2) = FormatAmount(0, 2)
                PurchIGSTAmt = 0
            End If
            If IsDBNull(Source.Fields("cgst").Value) = False Then
                values(3) = FormatAmount(Source.Fields("cgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(Source.Fields("cgst").Value), 2)
                PurchCGSTAmt = Source.Fields("cgst").Value
            Else
                values(3) = FormatAmount(0, 2)
                PurchCGSTAmt = 0
            End If
            If IsDBNull(Source.Fields("sgst").Value) = False Then
                values(4) = FormatAmount(Source.Fields("sgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(Source.Fields("sgst").Value), 2)
                PurchSGSTAmt = Source.Fields("sgst").Value
            Else
                values(4) = FormatAmount(0, 2)
                PurchSGSTAmt = 0
            End If
            Dim PurchGSTAmt As Double
            ' Total tax comes from the query's own totaltax column, not from the three locals. It
            ' therefore shows 0.00 whenever any of the three component sums is NULL, even if the
            ' other two are not.
            If IsDBNull(Source.Fields("totaltax").Value) = False Then
                values(5) = FormatAmount(Source.Fields("totaltax").Value, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + CDbl(Source.Fields("totaltax").Value), 2)
                PurchGSTAmt = Source.Fields("totaltax").Value
            Else
                values(5) = FormatAmount(0, 2)
                PurchGSTAmt = 0
            End If
            Dim newValue As System.Windows.Forms.ListViewItem
            newValue = New System.Windows.Forms.ListViewItem(values)
            ' The Tag packs the row kind "InputGSTSummary" with the from date, the to date and
            ' ReportFilters(3), each followed by a semicolon, so the row keeps the filters it was
            ' built with.
            newValue.Tag = "InputGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(3) & ";"
            MastList.Items.Add(newValue)
            ' Advancing the recordset is what ends the loop. With the one-row aggregate this is a
            ' single pass.
            Source.MoveNext()
        Loop

        ' Per-rate breakdown, built only when ReportFilters(2) is "Y". These rows are for display
        ' only: they add nothing to the footer or to the locals used by the later blocks.
        If ReportFilters(2) = "Y" Then
            Dim IGSTSqlStr As String
            ' Same voucher filter and WhereQry as the headline, but grouped by igstper, cgstper,
            ' sgstper, LocalInterState and vchtype. That gives one row per distinct combination,
            ' ordered by the combined rate. CSgstper is cgstper plus sgstper, so rates of 9 and 9
            ' give 18. CSgst is the summed CGST plus the summed SGST.
            IGSTSqlStr = " select sum(taxamt) as taxableamt,vchtype,LocalInterState,igstper,(cgstper+sgstper) as CSgstper,sum(igstamt) as igst,(sum(cgstamt) + sum(sgstamt) ) as CSgst,sum(cgstamt) as cgst ,sum(sgstamt) as sgst, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst  "
            IGSTSqlStr = IGSTSqlStr & "  from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19))) " & WhereQry & " group by igstper,cgstper,sgstper,LocalInterState,vchtype order by (cgstper+sgstper+igstper) "
            Dim IGSTSource As New ADODB.Recordset
            IGSTSource = QueryExecutor.RunSqlQueryReturn(IGSTSqlStr, 1)
            Do While Not IGSTSource.EOF
                values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
                ' A row with nonzero IGST is named by its IGST rate. Otherwise, a row with a
                ' nonzero combined CGST and SGST rate is named by that rate. For example, igstper
                ' 18 with igst 900 gives " @ 18% (Inter-State)", while igst 0 with cgstper 6 and
                ' sgstper 6 gives " @ 12% (Local)".
                If IGSTSource.Fields("igst").Value <> 0 Then
                    values(0) = " @ " & IGSTSource.Fields("igstper").Value & "% (Inter-State)"
                ElseIf IGSTSource.Fields("CSgstper").Value <> 0 Then
                    values(0) = " @ " & IGSTSource.Fields("CSgstper").Value & "% (Local)"
                End If
                ' A row with zero IGST and a zero combined rate is labelled "Zero Rated":
                ' LocalInterState 0 chooses "(Local)" and any other value "(Inter-State)". This
                ' never overwrites a label set above, since both conditions above were false for
                ' such a row.
                If IGSTSource.Fields("LocalInterState").Value = 0 Then
                    If (IGSTSource.Fields("igst").Value = 0 And IGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Local)"
                    End If
                Else
                    If (IGSTSource.Fields("igst").Value = 0 And IGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Inter-State)"
                    End If
                End If
                ' Each numeric column falls back to 0.00 on NULL by itself, so one NULL sum does
                ' not blank the rest of the row.
                If IsDBNull(IGSTSource.Fields("taxableamt").Value) = False Then
                    values(1) = FormatAmount(IGSTSource.Fields("taxableamt").Value, 2)
                Else
                    values(1) = FormatAmount(0, 2)
                End If
                If IsDBNull(IGSTSource.Fields("igst").Value) = False Then
                    values(2) = FormatAmount(IGSTSource.Fields("igst").Value, 2)
                Else
                    values(2) = FormatAmount(0, 2)
                End If
                If IsDBNull(IGSTSource.Fields("cgst").Value) = False Then
                    values(3) = FormatAmount(IGSTSource.Fields("cgst").Value, 2)
                Else
                    values(3) = FormatAmount(0, 2)
                End If
                If IsDBNull(IGSTSource.Fields("sgst").Value) = False Then
                    values(4) = FormatAmount(IGSTSource.Fields("sgst").Value, 2)
                Else
                    values(4) = FormatAmount(0, 2)
                End If
                If IsDBNull(IGSTSource.Fields("totalgst").Value) = False Then
                    values(5) = FormatAmount(IGSTSource.Fields("totalgst").Value, 2)
                Else
                    values(5) = FormatAmount(0, 2)
                End If
                Dim IGSTSummary As System.Windows.Forms.ListViewItem
                IGSTSummary = New System.Windows.Forms.ListViewItem(values)
                ' Chocolate text marks per-rate rows apart from the headline rows and from the
                ' dark blue calculation rows further down.
                IGSTSummary.ForeColor = Color.Chocolate
                ' The Tag branches follow the same order as the label. IGST rows carry the IGST
                ' rate, local rows the combined rate, and zero-rated rows the zero combined rate
                ' plus "Local" or "Center" from LocalInterState. All three also carry vchtype, and
                ' the "2" suffix on each kind sets these input tags apart from the output ones.
                ' The three branches cover every row whose igst and CSgstper are not NULL.
                If IGSTSource.Fields("igst").Value <> 0 Then
                    IGSTSummary.Tag = "IGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & IGSTSource.Fields("igstper").Value & ";" & IGSTSource.Fields("vchtype").Value & ";" & ReportFilters(3) & ";"
                ElseIf IGSTSource.Fields("CSgstper").Value <> 0 Then
                    IGSTSummary.Tag = "CSGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & IGSTSource.Fields("CSgstper").Value & ";" & IGSTSource.Fields("vchtype").Value & ";" & ReportFilters(3) & ";"
                ElseIf IGSTSource.Fields("igst").Value = 0 And IGSTSource.Fields("CSgstper").Value = 0 Then
                    If IGSTSource.Fields("LocalInterState").Value = 0 Then
                        IGSTSummary.Tag = "ZeroGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & IGSTSource.Fields("CSgstper").Value & ";" & IGSTSource.Fields("vchtype").Value & ";" & "Local" & ";" & ReportFilters(3) & ";"
                    Else
                        IGSTSummary.Tag = "ZeroGSTSummary2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & IGSTSource.Fields("CSgstper").Value & ";" & IGSTSource.Fields("vchtype").Value & ";" & "Center" & ";" & ReportFilters(3) & ";"
                    End If
                End If

                MastList.Items.Add(IGSTSummary)
                IGSTSource.MoveNext()
            Loop
        End If

        ' A blank row with no Tag separates each section from the next.
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        Dim EmptyValues As System.Windows.Forms.ListViewItem
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        MastList.Items.Add(EmptyValues)
        Dim DrNoteOnPurchSqlStr As String
        ' Dr/Cr notes on purchase. The query takes gstsummary rows with vchtype 10, or whose
        ' vchcode has a tran1 row with vchtype 17 or 18 and one of the two purchase note labels in
        ' t1. It uses WhereQry like the input section, and its sums are taken as stored, without a
        ' sign change.
        DrNoteOnPurchSqlStr = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18)))" & WhereQry
        Dim DrNoteOnPurchSource As New ADODB.Recordset
        DrNoteOnPurchSource = QueryExecutor.RunSqlQueryReturn(DrNoteOnPurchSqlStr, 1)
        Dim DrNotePurchTaxableAmt As Double
        Dim DrNotePurchIGSTAmt As Double
        Dim DrNotePurchCGSTAmt As Double
        Dim DrNotePurchSGSTAmt As Double
        ' Counter reset, so this section's progress starts again from its first row.
        ReportProgressCount = 1
        Do While Not DrNoteOnPurchSource.EOF
            If AppGlobals.reportAbort = True Then GoTo ReportEnd
            PrgressBar.Value = ((ReportProgressCount / DrNoteOnPurchSource.RecordCount) * 100)
            ReportProgressCount = ReportProgressCount + 1
            values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
            values(0) = "Dr/Cr Note (Input GST)"
            If IsDBNull(DrNoteOnPurchSource.Fields("taxableamt").Value) = False Then
                ' The raw value is kept in DrNotePurchTaxableAmt first, and the shown text and the
                ' footer are derived from it. The DrNotePurch locals are later added to the
                ' purchase locals, so the "Input GST" calculation row is purchase plus notes: for
                ' example, 10000 + (-500) = 9500.
                DrNotePurchTaxableAmt = DrNoteOnPurchSource.Fields("taxableamt").Value
                values(1) = FormatAmount(DrNotePurchTaxableAmt, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + DrNotePurchTaxableAmt, 2)
            Else
                DrNotePurchTaxableAmt = 0
                values(1) = FormatAmount(0, 2)
            End If
            If IsDBNull(DrNoteOnPurchSource.Fields("igst").Value) = False Then
                DrNotePurchIGSTAmt = DrNoteOnPurchSource.Fields("igst").Value
                values(2) = FormatAmount(DrNotePurchIGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + DrNotePurchIGSTAmt, 2)
            Else
                values(2) = FormatAmount(0, 2)
                DrNotePurchIGSTAmt = 0
            End If
            If IsDBNull(DrNoteOnPurchSource.Fields("cgst").Value) = False Then
                DrNotePurchCGSTAmt = DrNoteOnPurchSource.Fields("cgst").Value
                values(3) = FormatAmount(DrNotePurchCGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + DrNotePurchCGSTAmt, 2)
            Else
                values(3) = FormatAmount(0, 2)
                DrNotePurchCGSTAmt = 0
            End If
            If IsDBNull(DrNoteOnPurchSource.Fields("sgst").Value) = False Then
                DrNotePurchSGSTAmt = DrNoteOnPurchSource.Fields("sgst").Value
                values(4) = FormatAmount(DrNotePurchSGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + DrNotePurchSGSTAmt, 2)
            Else
                values(4) = FormatAmount(0, 2)
                DrNotePurchSGSTAmt = 0
            End If
            Dim DrNotePurchGSTAmt As Double
            If IsDBNull(DrNoteOnPurchSource.Fields("totaltax").Value) = False Then
                DrNotePurchGSTAmt = DrNoteOnPurchSource.Fields("totaltax").Value
                values(5) = FormatAmount(DrNotePurchGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + DrNotePurchGSTAmt, 2)
            Else
                values(5) = FormatAmount(0, 2)
                DrNotePurchGSTAmt = 0
            End If
            Dim newValue As System.Windows.Forms.ListViewItem
            newValue = New System.Windows.Forms.ListViewItem(values)
            ' Tag kind "DrCrNoteInputGST" with the same filter fields as the input headline.
            newValue.Tag = "DrCrNoteInputGST;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(3) & ";"
            MastList.Items.Add(newValue)
            DrNoteOnPurchSource.MoveNext()
        Loop
        ' Per-rate rows for the input notes use the same grouping and the same labels as the input
        ' breakdown, but they are added without a Tag.
        If ReportFilters(2) = "Y" Then
            Dim DrNoteIGSTSqlStr As String
            DrNoteIGSTSqlStr = " select sum(taxamt) as taxableamt,vchtype,LocalInterState,igstper,(cgstper+sgstper) as CSgstper,sum(igstamt) as igst,(sum(cgstamt) + sum(sgstamt) ) as CSgst,sum(cgstamt) as cgst ,sum(sgstamt) as sgst, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst  "
            DrNoteIGSTSqlStr = DrNoteIGSTSqlStr & "  from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18))) " & WhereQry & " group by igstper,cgstper,sgstper,vchtype,LocalInterState order by (cgstper+sgstper+igstper) "
            Dim DrNoteIGSTSource As New ADODB.Recordset
            DrNoteIGSTSource = QueryExecutor.RunSqlQueryReturn(DrNoteIGSTSqlStr, 1)
            Do While Not DrNoteIGSTSource.EOF
                values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
                ' Same label rule as the input breakdown: the IGST rate first, then the combined
                ' CGST and SGST rate, then the zero-rated override chosen by LocalInterState.
                If DrNoteIGSTSource.Fields("igst").Value <> 0 Then
                    values(0) = " @ " & DrNoteIGSTSource.Fields("igstper").Value & "% (Inter-State)"
                ElseIf DrNoteIGSTSource.Fields("CSgstper").Value <> 0 Then
                    values(0) = " @ " & DrNoteIGSTSource.Fields("CSgstper").Value & "% (Local)"
                End If
                If DrNoteIGSTSource.Fields("LocalInterState").Value = 0 Then
                    If (DrNoteIGSTSource.Fields("igst").Value = 0 And DrNoteIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Local)"
                    End If
                Else
                    If (DrNoteIGSTSource.Fields("igst").Value = 0 And DrNoteIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Inter-State)"
                    End If
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("taxableamt").Value) = False Then
                    values(1) = FormatAmount(DrNoteIGSTSource.Fields("taxableamt").Value, 2)
                Else
                    values(1) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("igst").Value) = False Then
                    values(2) = FormatAmount(DrNoteIGSTSource.Fields("igst").Value, 2)
                Else
                    values(2) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("cgst").Value) = False Then
                    values(3) = FormatAmount(DrNoteIGSTSource.Fields("cgst").Value, 2)
                Else
                    values(3) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("sgst").Value) = False Then
                    values(4) = FormatAmount(DrNoteIGSTSource.Fields("sgst").Value, 2)
                Else
                    values(4) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("totalgst").Value) = False Then
                    values(5) = FormatAmount(DrNoteIGSTSource.Fields("totalgst").Value, 2)
                Else
                    values(5) = FormatAmount(0, 2)
                End If
                Dim IGSTSummary As System.Windows.Forms.ListViewItem
                IGSTSummary = New System.Windows.Forms.ListViewItem(values)
                IGSTSummary.ForeColor = Color.Chocolate
                MastList.Items.Add(IGSTSummary)
                DrNoteIGSTSource.MoveNext()
            Loop
        End If
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        ' Separator row before the output section. A fresh item is built from the blanked array
        ' rather than reusing the earlier separator item.
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        MastList.Items.Add(EmptyValues)
        Dim OutputGSTStr As String
        ' Output GST headline: gstsummary rows with vchtype 9, filtered by WhereQry1. Every sum is
        ' taken over the value times -1, so the row shows the opposite sign of what is stored; for
        ' example, stored igstamt rows of -600 and -300 show as 900. The footer and the Bill
        ' locals receive these flipped values.
        OutputGSTStr = "select sum(taxamt*-1) as taxableamt ,sum(igstamt*-1) as igst,sum(cgstamt*-1) as cgst,sum(sgstamt*-1) as sgst,((sum(igstamt*-1)+sum(cgstamt*-1)+sum(sgstamt*-1)) ) as totaltax from gstsummary where vchtype in (9) " & WhereQry1
        Dim OutputGSTSource As New ADODB.Recordset
        OutputGSTSource = QueryExecutor.RunSqlQueryReturn(OutputGSTStr, 1)
        ' This header is later overwritten by the date header set after the RCM query, so only
        ' that later text remains once the method finishes.
        Lbl_Header2.Text = "From : " & ReportFilters(0) & " To : " & ReportFilters(1)
        ' The Bill locals hold the flipped output amounts. They are used in the "Output GST" and
        ' "GST Payable" rows, where they are subtracted from input.
        Dim BillTaxableAmt As Double
        Dim BillIGSTAmt As Double
        Dim BillCGSTAmt As Double
        Dim BillSGSTAmt As Double
        ReportProgressCount = 1
        Do While Not OutputGSTSource.EOF
            If AppGlobals.reportAbort = True Then GoTo ReportEnd
            PrgressBar.Value = ((ReportProgressCount / OutputGSTSource.RecordCount) * 100)
            ReportProgressCount = ReportProgressCount + 1
            values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
            values(0) = "Output GST"
            If IsDBNull(OutputGSTSource.Fields("taxableamt").Value) = False Then
                values(1) = FormatAmount(OutputGSTSource.Fields("taxableamt").Value, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + CDbl(OutputGSTSource.Fields("taxableamt").Value), 2)
                BillTaxableAmt = OutputGSTSource.Fields("taxableamt").Value
            Else
                values(1) = FormatAmount(0, 2)
                BillTaxableAmt = 0
            End If
            If IsDBNull(OutputGSTSource.Fields("igst").Value) = False Then
                values(2) = FormatAmount(OutputGSTSource.Fields("igst").Value, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + CDbl(OutputGSTSource.Fields("igst").Value), 2)
                BillIGSTAmt = OutputGSTSource.Fields("igst").Value
            Else
                values(2) = FormatAmount(0, 2)
                BillIGSTAmt = 0
            End If
            If IsDBNull(OutputGSTSource.Fields("cgst").Value) = False Then
                values(3) = FormatAmount(OutputGSTSource.Fields("cgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(OutputGSTSource.Fields("cgst").Value), 2)
                BillCGSTAmt = OutputGSTSource.Fields("cgst").Value
            Else
                values(3) = FormatAmount(0, 2)
                BillCGSTAmt = 0
            End If
            If IsDBNull(OutputGSTSource.Fields("sgst").Value) = False Then
                values(4) = FormatAmount(OutputGSTSource.Fields("sgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(OutputGSTSource.Fields("sgst").Value), 2)
                BillSGSTAmt = OutputGSTSource.Fields("sgst").Value
            Else
                values(4) = FormatAmount(0, 2)
                BillSGSTAmt = 0
            End If
            Dim BillGSTAmt As Double
            If IsDBNull(OutputGSTSource.Fields("totaltax").Value) = False Then
                values(5) = FormatAmount(OutputGSTSource.Fields("totaltax").Value, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + CDbl(OutputGSTSource.Fields("totaltax").Value), 2)
                BillGSTAmt = OutputGSTSource.Fields("totaltax").Value
            Else
                values(5) = FormatAmount(0, 2)
                BillGSTAmt = 0
            End If
            Dim newValue As System.Windows.Forms.ListViewItem
            newValue = New System.Windows.Forms.ListViewItem(values)
            ' Tag kind "OutputGSTSummary" with the from date, the to date and ReportFilters(3).
            newValue.Tag = "OutputGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(3) & ";"
            MastList.Items.Add(newValue)
            OutputGSTSource.MoveNext()
        Loop
        If ReportFilters(2) = "Y" Then
            Dim OutputIGSTSqlStr As String
            ' Output per-rate rows negate their sums in SQL exactly as the headline does, so each
            ' rate row has the same sign as the output headline row.
            OutputIGSTSqlStr = " select sum(taxamt*-1) as taxableamt,igstper,vchtype,LocalInterState,(cgstper+sgstper) as CSgstper,sum(igstamt*-1) as igst,((sum(cgstamt*-1) + sum(sgstamt*-1) ) ) as CSgst,sum(cgstamt*-1) as cgst ,sum(sgstamt*-1) as sgst, ((sum(igstamt*-1) + sum(cgstamt*-1) + sum(sgstamt*-1) ) ) as totalgst  "
            OutputIGSTSqlStr = OutputIGSTSqlStr & "  from gstsummary where vchtype in (9) " & WhereQry1 & " group by igstper,cgstper,sgstper,LocalInterState,vchtype order by (cgstper+sgstper+igstper)"
            Dim OutputIGSTSource As New ADODB.Recordset
            OutputIGSTSource = QueryExecutor.RunSqlQueryReturn(OutputIGSTSqlStr, 1)
            Do While Not OutputIGSTSource.EOF
                values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
                If OutputIGSTSource.Fields("igst").Value <> 0 Then
                    values(0) = " @ " & OutputIGSTSource.Fields("igstper").Value & "% (Inter-State)"
                ElseIf OutputIGSTSource.Fields("CSgstper").Value <> 0 Then
                    values(0) = " @ " & OutputIGSTSource.Fields("CSgstper").Value & "% (Local)"
                End If
                If OutputIGSTSource.Fields("LocalInterState").Value = 0 Then
                    If (OutputIGSTSource.Fields("igst").Value = 0 And OutputIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Local)"
                    End If
                Else
                    If (OutputIGSTSource.Fields("igst").Value = 0 And OutputIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Inter-State)"
                    End If
                End If
                If IsDBNull(OutputIGSTSource.Fields("taxableamt").Value) = False Then
                    values(1) = FormatAmount(OutputIGSTSource.Fields("taxableamt").Value, 2)
                Else
                    values(1) = FormatAmount(0, 2)
                End If
                If IsDBNull(OutputIGSTSource.Fields("igst").Value) = False Then
                    values(2) = FormatAmount(OutputIGSTSource.Fields("igst").Value, 2)
                Else
                    values(2) = FormatAmount(0, 2)
                End If
                If IsDBNull(OutputIGSTSource.Fields("cgst").Value) = False Then
                    values(3) = FormatAmount(OutputIGSTSource.Fields("cgst").Value, 2)
                Else
                    values(3) = FormatAmount(0, 2)
                End If
                If IsDBNull(OutputIGSTSource.Fields("sgst").Value) = False Then
                    values(4) = FormatAmount(OutputIGSTSource.Fields("sgst").Value, 2)
                Else
                    values(4) = FormatAmount(0, 2)
                End If
                If IsDBNull(OutputIGSTSource.Fields("totalgst").Value) = False Then
                    values(5) = FormatAmount(OutputIGSTSource.Fields("totalgst").Value, 2)
                Else
                    values(5) = FormatAmount(0, 2)
                End If
                Dim IGSTSummary As System.Windows.Forms.ListViewItem
                IGSTSummary = New System.Windows.Forms.ListViewItem(values)
                IGSTSummary.ForeColor = Color.Chocolate
                ' Output tags use the kinds without the "2" suffix. The IGST and local kinds leave
                ' out vchtype, while the zero-rated kind keeps vchtype and the "Local" or "Center"
                ' marker.
                If OutputIGSTSource.Fields("igst").Value <> 0 Then
                    IGSTSummary.Tag = "IGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & OutputIGSTSource.Fields("igstper").Value & ";" & ReportFilters(3) & ";"
                ElseIf OutputIGSTSource.Fields("CSgstper").Value <> 0 Then
                    IGSTSummary.Tag = "CSGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & OutputIGSTSource.Fields("CSgstper").Value & ";" & ReportFilters(3) & ";"
                ElseIf OutputIGSTSource.Fields("igst").Value = 0 And OutputIGSTSource.Fields("CSgstper").Value = 0 Then
                    If OutputIGSTSource.Fields("LocalInterState").Value = 0 Then
                        IGSTSummary.Tag = "ZeroGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & OutputIGSTSource.Fields("CSgstper").Value & ";" & OutputIGSTSource.Fields("vchtype").Value & ";" & "Local" & ";" & ReportFilters(3) & ";"
                    Else
                        IGSTSummary.Tag = "ZeroGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & OutputIGSTSource.Fields("CSgstper").Value & ";" & OutputIGSTSource.Fields("vchtype").Value & ";" & "Center" & ";" & ReportFilters(3) & ";"
                    End If
                End If

                MastList.Items.Add(IGSTSummary)
                OutputIGSTSource.MoveNext()
            Loop
        End If
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        ' Separator row before the sale note section.
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        MastList.Items.Add(EmptyValues)
        Dim DrNoteOnSaleStr As String
        ' Dr/Cr notes on sale. The query takes gstsummary rows with vchtype 3, or whose vchcode
        ' has a tran1 row with vchtype 17 or 18 and one of the two sale note labels in t1. It uses
        ' WhereQry1 like the output section. Unlike output, the SQL sums here are not negated; the
        ' sign is flipped in code below.
        DrNoteOnSaleStr = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) " & WhereQry1 & ""
        Dim DrNoteOnSaleSource As New ADODB.Recordset
        DrNoteOnSaleSource = QueryExecutor.RunSqlQueryReturn(DrNoteOnSaleStr, 1)
        Dim DrNoteSaleTaxableAmt As Double
        Dim DrNoteSaleIGSTAmt As Double
        Dim DrNoteSaleCGSTAmt As Double
        Dim DrNoteSaleSGSTAmt As Double
        ReportProgressCount = 1
        Do While Not DrNoteOnSaleSource.EOF
            If AppGlobals.reportAbort = True Then GoTo ReportEnd
            PrgressBar.Value = ((ReportProgressCount / DrNoteOnSaleSource.RecordCount) * 100)
            ReportProgressCount = ReportProgressCount + 1
            values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
            values(0) = "Dr/Cr Note (Output GST)"
            If IsDBNull(DrNoteOnSaleSource.Fields("taxableamt").Value) = False Then
                ' The sign flip happens here, before display and before the footer, so a stored
                ' taxable sum of 400 shows and adds as -400. DrNoteSaleTaxableAmt keeps the
                ' flipped value, which is added to BillTaxableAmt in the "Output GST" calculation
                ' row.
                DrNoteSaleTaxableAmt = DrNoteOnSaleSource.Fields("taxableamt").Value * (-1)
                values(1) = FormatAmount(DrNoteSaleTaxableAmt, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + DrNoteSaleTaxableAmt, 2)
            Else
                DrNoteSaleTaxableAmt = 0
                values(1) = FormatAmount(0, 2)
            End If
            If IsDBNull(DrNoteOnSaleSource.Fields("igst").Value) = False Then
                DrNoteSaleIGSTAmt = DrNoteOnSaleSource.Fields("igst").Value * (-1)
                values(2) = FormatAmount(DrNoteSaleIGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + DrNoteSaleIGSTAmt, 2)
            Else
                values(2) = FormatAmount(0, 2)
                DrNoteSaleIGSTAmt = 0
            End If
            If IsDBNull(DrNoteOnSaleSource.Fields("cgst").Value) = False Then
                DrNoteSaleCGSTAmt = DrNoteOnSaleSource.Fields("cgst").Value * (-1)
                values(3) = FormatAmount(DrNoteSaleCGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + DrNoteSaleCGSTAmt, 2)
            Else
                values(3) = FormatAmount(0, 2)
                DrNoteSaleCGSTAmt = 0
            End If
            If IsDBNull(DrNoteOnSaleSource.Fields("sgst").Value) = False Then
                DrNoteSaleSGSTAmt = DrNoteOnSaleSource.Fields("sgst").Value * (-1)
                values(4) = FormatAmount(DrNoteSaleSGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + DrNoteSaleSGSTAmt, 2)
            Else
                values(4) = FormatAmount(0, 2)
                DrNoteSaleSGSTAmt = 0
            End If
            Dim DrNoteSaleGSTAmt As Double
            If IsDBNull(DrNoteOnSaleSource.Fields("totaltax").Value) = False Then
                DrNoteSaleGSTAmt = DrNoteOnSaleSource.Fields("totaltax").Value * (-1)
                values(5) = FormatAmount(DrNoteSaleGSTAmt, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + DrNoteSaleGSTAmt, 2)
            Else
                values(5) = FormatAmount(0, 2)
                DrNoteSaleGSTAmt = 0
            End If
            Dim newValue As System.Windows.Forms.ListViewItem
            newValue = New System.Windows.Forms.ListViewItem(values)
            ' Tag kind "DrCrNoteOutputGST" with the same filter fields as the output headline.
            newValue.Tag = "DrCrNoteOutputGST;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(3) & ";"
            MastList.Items.Add(newValue)
            DrNoteOnSaleSource.MoveNext()
        Loop
        If ReportFilters(2) = "Y" Then
            Dim DrNoteIGSTSqlStr As String
            ' Here the per-rate query negates inside SQL, matching the flip done in code for the
            ' headline, so breakdown rows and the headline carry the same sign.
            DrNoteIGSTSqlStr = " select sum(taxamt*-1) as taxableamt,vchtype,LocalInterState,igstper,(cgstper+sgstper) as CSgstper,sum(igstamt*-1) as igst,(sum(cgstamt*-1) + sum(sgstamt*-1) ) as CSgst,sum(cgstamt*-1) as cgst ,sum(sgstamt*-1) as sgst, (sum(igstamt*-1) + sum(cgstamt*-1) + sum(sgstamt*-1) ) as totalgst  "
            DrNoteIGSTSqlStr = DrNoteIGSTSqlStr & "  from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) " & WhereQry1 & " group by igstper,cgstper,sgstper,vchtype,LocalInterState order by (cgstper+sgstper+igstper)"
            Dim DrNoteIGSTSource As New ADODB.Recordset
            DrNoteIGSTSource = QueryExecutor.RunSqlQueryReturn(DrNoteIGSTSqlStr, 1)
            Do While Not DrNoteIGSTSource.EOF
                values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
                If DrNoteIGSTSource.Fields("igst").Value <> 0 Then
                    values(0) = " @ " & DrNoteIGSTSource.Fields("igstper").Value & "% (Inter-State)"
                ElseIf DrNoteIGSTSource.Fields("CSgstper").Value <> 0 Then
                    values(0) = " @ " & DrNoteIGSTSource.Fields("CSgstper").Value & "% (Local)"
                End If
                If DrNoteIGSTSource.Fields("LocalInterState").Value = 0 Then
                    If (DrNoteIGSTSource.Fields("igst").Value = 0 And DrNoteIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Local)"
                    End If
                Else
                    If (DrNoteIGSTSource.Fields("igst").Value = 0 And DrNoteIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Inter-State)"
                    End If
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("taxableamt").Value) = False Then
                    values(1) = FormatAmount(DrNoteIGSTSource.Fields("taxableamt").Value, 2)
                Else
                    values(1) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("igst").Value) = False Then
                    values(2) = FormatAmount(DrNoteIGSTSource.Fields("igst").Value, 2)
                Else
                    values(2) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("cgst").Value) = False Then
                    values(3) = FormatAmount(DrNoteIGSTSource.Fields("cgst").Value, 2)
                Else
                    values(3) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("sgst").Value) = False Then
                    values(4) = FormatAmount(DrNoteIGSTSource.Fields("sgst").Value, 2)
                Else
                    values(4) = FormatAmount(0, 2)
                End If
                If IsDBNull(DrNoteIGSTSource.Fields("totalgst").Value) = False Then
                    values(5) = FormatAmount(DrNoteIGSTSource.Fields("totalgst").Value, 2)
                Else
                    values(5) = FormatAmount(0, 2)
                End If
                Dim IGSTSummary As System.Windows.Forms.ListViewItem
                IGSTSummary = New System.Windows.Forms.ListViewItem(values)
                IGSTSummary.ForeColor = Color.Chocolate
                ' Sale note breakdown rows reuse the output tag kinds (IGSTSummary, CSGSTSummary,
                ' ZeroGSTSummary) rather than a kind of their own.
                If DrNoteIGSTSource.Fields("igst").Value <> 0 Then
                    IGSTSummary.Tag = "IGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & DrNoteIGSTSource.Fields("igstper").Value & ";" & ReportFilters(3) & ";"
                ElseIf DrNoteIGSTSource.Fields("CSgstper").Value <> 0 Then
                    IGSTSummary.Tag = "CSGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & DrNoteIGSTSource.Fields("CSgstper").Value & ";" & ReportFilters(3) & ";"
                ElseIf DrNoteIGSTSource.Fields("igst").Value = 0 And DrNoteIGSTSource.Fields("CSgstper").Value = 0 Then
                    If DrNoteIGSTSource.Fields("LocalInterState").Value = 0 Then
                        IGSTSummary.Tag = "ZeroGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & DrNoteIGSTSource.Fields("CSgstper").Value & ";" & DrNoteIGSTSource.Fields("vchtype").Value & ";" & "Local" & ";" & ReportFilters(3) & ";"
                    Else
                        IGSTSummary.Tag = "ZeroGSTSummary;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & DrNoteIGSTSource.Fields("CSgstper").Value & ";" & DrNoteIGSTSource.Fields("vchtype").Value & ";" & "Center" & ";" & ReportFilters(3) & ";"
                    End If
                End If

                MastList.Items.Add(IGSTSummary)
                DrNoteIGSTSource.MoveNext()
            Loop
        End If

        ' Separator row before the RCM section.
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        MastList.Items.Add(EmptyValues)

        Dim RcmOutputGSTSqlStr As String
        ' Output GST on RCM: all gstsummary rows whose voucher has a tran1 row with t1
        ' 'Consolidated RCM Payable', with no vchtype condition and WhereQry1 as the date filter.
        ' Each sum is negated. totaltax negates the sum of the three sums, which gives the same
        ' number as adding the three negated sums.
        RcmOutputGSTSqlStr = "select sum(taxamt*-1) as taxableamt ,sum(igstamt*-1) as igst,sum(cgstamt*-1) as cgst,sum(sgstamt*-1) as sgst,((sum(igstamt)+sum(cgstamt)+sum(sgstamt))*-1) as totaltax from gstsummary where vchcode in(select vchcode from  tran1 as t where t.t1='Consolidated RCM Payable')" & WhereQry1
        Dim RcmOutputGSTSource As New ADODB.Recordset
        RcmOutputGSTSource = QueryExecutor.RunSqlQueryReturn(RcmOutputGSTSqlStr, 1)
        ' When the company date type is vbCompanyDateTypeBoth, the header shows the range through
        ' AsOnDate. Otherwise it shows both dates as dd-MM-yyyy after CDate. Either way it
        ' replaces the header set in the output section.
        If AppGlobals.Comp_CompanyDateType = vbCompanyDateTypeBoth Then
            Lbl_Header2.Text = "Date From : " & AsOnDate(ReportFilters(0)) & " To : " & AsOnDate(ReportFilters(1)) & ""
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & ""
        End If
        ' These three locals are declared outside the loop because the payment block reads them
        ' for the "IGST (RCM)", "CGST (RCM)" and "SGST (RCM)" rows and their total.
        Dim RCMIGSTAmt As Double
        Dim RCMCGSTAmt As Double
        Dim RCMSGSTAmt As Double
        ' Unlike the four loops above, this loop neither polls reportAbort nor moves the progress
        ' bar, and its row carries no Tag. Its amounts still go into footer slots 1 to 5.
        Do While Not RcmOutputGSTSource.EOF
            values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
            values(0) = "Output GST on RCM"
            Dim RCMTaxableAmt As Double
            If IsDBNull(RcmOutputGSTSource.Fields("taxableamt").Value) = False Then
                values(1) = FormatAmount(RcmOutputGSTSource.Fields("taxableamt").Value, 2)
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = FormatAmount(Throw_Total_Footer(1) + CDbl(RcmOutputGSTSource.Fields("taxableamt").Value), 2)
                RCMTaxableAmt = RcmOutputGSTSource.Fields("taxableamt").Value
            Else
                values(1) = FormatAmount(0, 2)
                RCMTaxableAmt = 0
            End If
            If IsDBNull(RcmOutputGSTSource.Fields("igst").Value) = False Then
                values(2) = FormatAmount(RcmOutputGSTSource.Fields("igst").Value, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + CDbl(RcmOutputGSTSource.Fields("igst").Value), 2)
                RCMIGSTAmt = RcmOutputGSTSource.Fields("igst").Value
            Else
                values(2) = FormatAmount(0, 2)
                RCMIGSTAmt = 0
            End If
            If IsDBNull(RcmOutputGSTSource.Fields("cgst").Value) = False Then
                values(3) = FormatAmount(RcmOutputGSTSource.Fields("cgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = FormatAmount(Throw_Total_Footer(3) + CDbl(RcmOutputGSTSource.Fields("cgst").Value), 2)
                RCMCGSTAmt = RcmOutputGSTSource.Fields("cgst").Value
            Else
                values(3) = FormatAmount(0, 2)
                RCMCGSTAmt = 0
            End If
            If IsDBNull(RcmOutputGSTSource.Fields("sgst").Value) = False Then
                values(4) = FormatAmount(RcmOutputGSTSource.Fields("sgst").Value, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(RcmOutputGSTSource.Fields("sgst").Value), 2)
                RCMSGSTAmt = RcmOutputGSTSource.Fields("sgst").Value
            Else
                values(4) = FormatAmount(0, 2)
                RCMSGSTAmt = 0
            End If
            Dim RCMGSTAmt As Double
            If IsDBNull(RcmOutputGSTSource.Fields("totaltax").Value) = False Then
                values(5) = FormatAmount(RcmOutputGSTSource.Fields("totaltax").Value, 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(Throw_Total_Footer(5) + CDbl(RcmOutputGSTSource.Fields("totaltax").Value), 2)
                RCMGSTAmt = RcmOutputGSTSource.Fields("totaltax").Value
            Else
                values(5) = FormatAmount(0, 2)
                RCMGSTAmt = 0
            End If
            Dim newValue As System.Windows.Forms.ListViewItem
            newValue = New System.Windows.Forms.ListViewItem(values)
            MastList.Items.Add(newValue)
            RcmOutputGSTSource.MoveNext()
        Loop
        ''''GETTING DATA FOR RCM Output Summary for IGST,CGST,SGST 
        If ReportFilters(2) = "Y" Then
            Dim RcmOutputIGSTSqlStr As String
            ' CSgst and totalgst negate the sum of the sums, while the per-column sums negate each
            ' value; both routes give the same figures. These rows are added without a Tag.
            RcmOutputIGSTSqlStr = " select sum(taxamt*-1) as taxableamt,igstper,vchtype,LocalInterState,(cgstper+sgstper) as CSgstper,sum(igstamt*-1) as igst,((sum(cgstamt) + sum(sgstamt) )*-1) as CSgst,sum(cgstamt*-1) as cgst ,sum(sgstamt*-1) as sgst, ((sum(igstamt) + sum(cgstamt) + sum(sgstamt) )*-1) as totalgst  "
            RcmOutputIGSTSqlStr = RcmOutputIGSTSqlStr & "  from gstsummary where vchcode in(select vchcode from  tran1 as t where t.t1='Consolidated RCM Payable') " & WhereQry1 & " group by igstper,cgstper,sgstper,LocalInterState,vchtype order by (cgstper+sgstper+igstper)"
            Dim RcmOutputIGSTSource As New ADODB.Recordset
            RcmOutputIGSTSource = QueryExecutor.RunSqlQueryReturn(RcmOutputIGSTSqlStr, 1)
            Do While Not RcmOutputIGSTSource.EOF
                values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
                If RcmOutputIGSTSource.Fields("igst").Value <> 0 Then
                    values(0) = " @ " & RcmOutputIGSTSource.Fields("igstper").Value & "% (Inter-State)"
                ElseIf RcmOutputIGSTSource.Fields("CSgstper").Value <> 0 Then
                    values(0) = " @ " & RcmOutputIGSTSource.Fields("CSgstper").Value & "% (Local)"
                End If
                If RcmOutputIGSTSource.Fields("LocalInterState").Value = 0 Then
                    If (RcmOutputIGSTSource.Fields("igst").Value = 0 And RcmOutputIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Local)"
                    End If
                Else
                    If (RcmOutputIGSTSource.Fields("igst").Value = 0 And RcmOutputIGSTSource.Fields("CSgstper").Value = 0) Then
                        values(0) = "Zero Rated (Inter-State)"
                    End If
                End If
                If IsDBNull(RcmOutputIGSTSource.Fields("taxableamt").Value) = False Then
                    values(1) = FormatAmount(RcmOutputIGSTSource.Fields("taxableamt").Value, 2)
                Else
                    values(1) = FormatAmount(0, 2)
                End If
                If IsDBNull(RcmOutputIGSTSource.Fields("igst").Value) = False Then
                    values(2) = FormatAmount(RcmOutputIGSTSource.Fields("igst").Value, 2)
                Else
                    values(2) = FormatAmount(0, 2)
                End If
                If IsDBNull(RcmOutputIGSTSource.Fields("cgst").Value) = False Then
                    values(3) = FormatAmount(RcmOutputIGSTSource.Fields("cgst").Value, 2)
                Else
                    values(3) = FormatAmount(0, 2)
                End If
                If IsDBNull(RcmOutputIGSTSource.Fields("sgst").Value) = False Then
                    values(4) = FormatAmount(RcmOutputIGSTSource.Fields("sgst").Value, 2)
                Else
                    values(4) = FormatAmount(0, 2)
                End If
                If IsDBNull(RcmOutputIGSTSource.Fields("totalgst").Value) = False Then
                    values(5) = FormatAmount(RcmOutputIGSTSource.Fields("totalgst").Value, 2)
                Else
                    values(5) = FormatAmount(0, 2)
                End If
                Dim RCMGSTSummary As System.Windows.Forms.ListViewItem
                RCMGSTSummary = New System.Windows.Forms.ListViewItem(values)
                RCMGSTSummary.ForeColor = Color.Chocolate
                MastList.Items.Add(RCMGSTSummary)
                RcmOutputIGSTSource.MoveNext()
            Loop
        End If

        ' Two blank rows in black and then a caption row start the tax calculation block. The
        ' caption uses the same column names as the list header, so the block reads as its own
        ' table.
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' values(6) is not touched here; it still holds the blank set two lines above.
        values(0) = "Tax Calculation"
        values(1) = "Taxable Amt." : values(2) = "IGST" : values(3) = "CGST"
        If AppGlobals.Comp_UTState = True Then
            values(4) = "UTSGST"
        Else
            values(4) = "SGST"
        End If
        values(5) = "Total Tax"
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)



        ' Opening balances per tax head start at 0 and stay 0 for any head the queries below find
        ' nothing for.
        Dim OPIGSTAmt As Double = 0
        Dim OPCGSTAmt As Double = 0
        Dim OPSGSTAmt As Double = 0
        Dim _OpPurTaxableAmt As Double = 0
        Dim _OpPurIgstAmt As Double = 0
        Dim _OpPurCgstAmt As Double = 0
        Dim _OpPurSgstAmt As Double = 0
        Dim OPTOTALGSTAmt As Double = 0

        'Opening balances
        If ReportFilters(0) = FinancialYearStart("") Then
            Dim Opigst As New ADODB.Recordset
            Opigst = QueryExecutor.RunSqlQueryReturn("select sum(v1) as igstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0 and m.v6=1", 1)
            ' Each query is an aggregate with no GROUP BY, so it returns one row whose sum is NULL
            ' when no ledger matches. The NULL test leaves the local at 0 in that case.
            If Opigst.RecordCount > 0 Then
                If IsDBNull(Opigst.Fields("igstopnamt").Value) = False Then
                    OPIGSTAmt = Opigst.Fields("igstopnamt").Value
                End If
            End If

            Dim Opcgst As New ADODB.Recordset
            Opcgst = QueryExecutor.RunSqlQueryReturn("select sum(v1) as cgstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1 and m.v6=1", 1)
            If Opcgst.RecordCount > 0 Then
                If IsDBNull(Opcgst.Fields("cgstopnamt").Value) = False Then
                    OPCGSTAmt = Opcgst.Fields("cgstopnamt").Value
                End If
            End If

            Dim Opsgst As New ADODB.Recordset
            Opsgst = QueryExecutor.RunSqlQueryReturn("select sum(v1) as sgstopnamt from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2 and m.v6=1", 1)
            If Opsgst.RecordCount > 0 Then
                If IsDBNull(Opsgst.Fields("sgstopnamt").Value) = False Then
                    OPSGSTAmt = Opsgst.Fields("sgstopnamt").Value
                End If
            End If

        Else
            ' A later from date opens with what the same GST ledgers carry to it: their openings
            ' (V12) and postings before it (V8), both credit positive, turned to input in hand.
            Dim Carried As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("select v25, sum(amt) as carried from (select v25, v12 as amt from master1 where mastertype=2 and parentgrp=118 union all select m.v25, t.v8 from tran2 as t, master1 as m where t.mastercode1=m.code and m.mastertype=2 and m.parentgrp=118 and t.dated < ?) as c group by v25", New Object() {CDate(ReportFilters(0))})
            ' One row per v25 group. Only groups 0, 1 and 2 are used, for IGST, CGST and SGST;
            ' groups 3 to 5 do not enter the opening row. The sign is flipped, so a carried total
            ' of -300 for group 0 gives an IGST opening of 300. The from date reaches the query as
            ' a parameter after CDate, not spliced into the text.
            Do While Not Carried.EOF
                If Carried.Fields("v25").Value = 0 Then OPIGSTAmt = -Carried.Fields("carried").Value
                If Carried.Fields("v25").Value = 1 Then OPCGSTAmt = -Carried.Fields("carried").Value
                If Carried.Fields("v25").Value = 2 Then OPSGSTAmt = -Carried.Fields("carried").Value
                Carried.MoveNext()
            Loop
        End If

        ' Opening row: no taxable amount, the three heads, and their sum in the total column. For
        ' example, 300, 150 and 150 give 600.
        values(0) = "Opening Balance"
        values(1) = ""
        values(2) = FormatAmount(OPIGSTAmt, 2)
        values(3) = FormatAmount(OPCGSTAmt, 2)
        values(4) = FormatAmount(OPSGSTAmt, 2)
        values(5) = FormatAmount(OPIGSTAmt + OPCGSTAmt + OPSGSTAmt, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)

        ' The input row adds the purchase and purchase note locals head by head. The total column
        ' sums all six amounts, so it equals the sum of columns 2 to 4.
        values(0) = "Input GST"
        values(1) = FormatAmount(PurchTaxableAmt + DrNotePurchTaxableAmt, 2)
        values(2) = FormatAmount(PurchIGSTAmt + DrNotePurchIGSTAmt, 2)
        values(3) = FormatAmount(PurchCGSTAmt + DrNotePurchCGSTAmt, 2)
        values(4) = FormatAmount(PurchSGSTAmt + DrNotePurchSGSTAmt, 2)
        values(5) = FormatAmount(PurchIGSTAmt + DrNotePurchIGSTAmt + PurchCGSTAmt + DrNotePurchCGSTAmt + PurchSGSTAmt + DrNotePurchSGSTAmt, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        ' The "ITC Adjustment", "RCM Input Adjusted" and "Regular Tax Adjustment(As Feeded)" rows
        ' are fixed at 0.00 in every column they fill; no query in this method feeds them.
        values(0) = "ITC Adjustment"
        values(1) = ""
        values(2) = FormatAmount(0, 2)
        values(3) = FormatAmount(0, 2)
        values(4) = FormatAmount(0, 2)
        values(5) = FormatAmount(0, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        values(0) = "RCM Input Adjusted"
        values(1) = ""
        values(2) = FormatAmount(0, 2)
        values(3) = FormatAmount(0, 2)
        values(4) = FormatAmount(0, 2)
        values(5) = FormatAmount(0, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        ' The output row adds the flipped output locals and the flipped sale note locals head by
        ' head. For example, BillIGSTAmt 900 with DrNoteSaleIGSTAmt -100 gives 800.
        values(0) = "Output GST"
        values(1) = FormatAmount(BillTaxableAmt + DrNoteSaleTaxableAmt, 2)
        values(2) = FormatAmount(BillIGSTAmt + DrNoteSaleIGSTAmt, 2)
        values(3) = FormatAmount(BillCGSTAmt + DrNoteSaleCGSTAmt, 2)
        values(4) = FormatAmount(BillSGSTAmt + DrNoteSaleSGSTAmt, 2)
        values(5) = FormatAmount(BillIGSTAmt + DrNoteSaleIGSTAmt + BillCGSTAmt + DrNoteSaleCGSTAmt + BillSGSTAmt + DrNoteSaleSGSTAmt, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        values(0) = "Regular Tax Adjustment(As Feeded)"
        values(1) = ""
        values(2) = FormatAmount(0, 2)
        values(3) = FormatAmount(0, 2)
        values(4) = FormatAmount(0, 2)
        values(5) = FormatAmount(0, 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        ' GST Payable per head is opening plus input minus output. With an IGST opening of 300,
        ' input of 500 and output of 800, it shows 300 + 500 - 800 = -300. The total column adds
        ' the three heads' results. The same formula is computed again as tempigst, tempcgst and
        ' tempsgst for the payment block.
        values(0) = "GST Payable"
        values(1) = ""
        values(2) = FormatAmount(OPIGSTAmt + (PurchIGSTAmt + DrNotePurchIGSTAmt) - (BillIGSTAmt + DrNoteSaleIGSTAmt), 2)
        values(3) = FormatAmount(OPCGSTAmt + (PurchCGSTAmt + DrNotePurchCGSTAmt) - (BillCGSTAmt + DrNoteSaleCGSTAmt), 2)
        values(4) = FormatAmount(OPSGSTAmt + (PurchSGSTAmt + DrNotePurchSGSTAmt) - (BillSGSTAmt + DrNoteSaleSGSTAmt), 2)
        values(5) = FormatAmount(OPIGSTAmt + (PurchIGSTAmt + DrNotePurchIGSTAmt) - (BillIGSTAmt + DrNoteSaleIGSTAmt) + (OPCGSTAmt + (PurchCGSTAmt + DrNotePurchCGSTAmt) - (BillCGSTAmt + DrNoteSaleCGSTAmt)) + (OPSGSTAmt + (PurchSGSTAmt + DrNotePurchSGSTAmt) - (BillSGSTAmt + DrNoteSaleSGSTAmt)), 2)
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' Caption row for the payment block. For the rows that follow, column 1 is tax payable,
        ' columns 2 to 4 are tax paid via TDS/TCS, payment and balance payable, and column 5 is
        ' the ledger balance.
        values(0) = "Tax Payable with Payment Details"
        values(1) = "Tax Payable"
        values(2) = "TaxPaid vis TDS/TCS"
        values(3) = "Payment"
        values(4) = "Bal. Tax Payable"
        values(5) = "Ledger Bal."
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' tempigst, tempcgst and tempsgst repeat the GST Payable figures, so the block's "Total"
        ' row can add them.
        Dim tempigst As Double = 0
        Dim igstb1 As Double = 0
        Dim tempcgst As Double = 0
        Dim cgstb1 As Double = 0
        Dim tempsgst As Double = 0
        Dim sgstb1 As Double = 0
        Dim _totaligst As Double = 0
        Dim _totalcgst As Double = 0
        Dim _totalsgst As Double = 0
        Dim billbokstr As String
        Dim billbokrcrd As New ADODB.Recordset

        ' This query builds the IGST ledger balance. The inner select yields one row per voucher
        ' and tax ledger in the range, where v3 is that voucher's sum of v8 and opbal is the
        ' ledger's master v12. The outer select has no GROUP BY, so it always returns one row, and
        ' with no vouchers in the range its sums are NULL. opbal1 is read once per ledger straight
        ' from master1 v12, so it does not depend on the voucher rows.
        billbokstr = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        ' In the IIf form, the Account column takes a line from the same voucher: the mastercode1
        ' of the first trantype 0 line whose v8 sign is opposite to the ledger's net v8 in that
        ' voucher. That is a positive line when the net is negative, and a negative line
        ' otherwise. The CASE form is used for any other model.
        If DatabaseModel = "Acc_Model" Then
            billbokstr = billbokstr & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr = billbokstr & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr = billbokstr & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        ' sno1 and rec follow the Account pattern, returning srno and v22 of the chosen line
        ' instead of mastercode1.
        If DatabaseModel = "Acc_Model" Then
            billbokstr = billbokstr & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr = billbokstr & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr = billbokstr & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr = billbokstr & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr = billbokstr & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr = billbokstr & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        ' opbal and DrCr read each inner row's own ledger v12 and v6 from master1.
        billbokstr = billbokstr & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr = billbokstr & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        ' The inner rows cover tran2 lines of the v25 = 0 ledgers dated inside the range, both
        ' ends inclusive, grouped to one row per voucher and ledger. This filter always uses
        ' tran2's dated column, whatever ReportFilters(3) holds.
        billbokstr = billbokstr & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr = billbokstr & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr = billbokstr & "  ) as v   "

        billbokrcrd = QueryExecutor.RunSqlQueryReturn(billbokstr, 1)
        ' _R1OPBAL collects the ledgers' movement before the range. balpaidfi holds the text that
        ' fills the IGST row's last column.
        Dim _R1OPBAL As Double
        Dim _R1OPBALDEB As Double
        Dim _R1OPBALCRE As Double
        _R1OPBAL = 0
        _R1OPBALDEB = 0
        _R1OPBALCRE = 0
        Dim b1 As Double = 0
        Dim pi22 As Integer = 1
        Dim balpaidfi As String = 0
        Dim strbal1 As String
        ' Movement before the range for the same v25 = 0 ledgers: the sum of v8 on every tran2
        ' line dated strictly before the from date. A ledger with no earlier lines returns no row
        ' and adds nothing.
        strbal1 = " select  sum(v8) as balance"
        strbal1 = strbal1 & " from tran2 where "
        strbal1 = strbal1 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal1 = strbal1 & " and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0)"
        ' The query returns one row per ledger, and the loop adds up the values of all rows it
        ' reads.
        strbal1 = strbal1 & " group by mastercode1"
        Dim rstbal1 As New ADODB.Recordset
        rstbal1 = QueryExecutor.RunSqlQueryReturn(strbal1, 1)
        Do While Not rstbal1.EOF
            _R1OPBAL = _R1OPBAL + rstbal1.Fields("balance").Value
            rstbal1.MoveNext()
        Loop
        ' The outer query has a single row, so this loop runs once and sets balpaidfi once. The
        ' whole ledger balance is passed to olddrcrtotal together with LBL11, and what it returns
        ' becomes the row's last column.
        Do While Not billbokrcrd.EOF
            Dim thisopbal As Double = 0.0
            Dim thisledamt As Double = 0.0
            If (IsDBNull(billbokrcrd.Fields("opbal1").Value) = False) Then
                thisopbal = billbokrcrd.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd.Fields("v31").Value) = False) Then
                thisledamt = billbokrcrd.Fields("v31").Value
            End If
            ' The balance is the master opening, plus movements before the range, plus movements
            ' inside it. For example, 500 + 200 + (-300) gives 400. With no vouchers in the range,
            ' the NULL sum falls back to 0 and the result is the master opening plus the pre-range
            ' movement.
            b1 = (thisopbal + _R1OPBAL + thisledamt)
            If IsDBNull(b1) = False Then
                balpaidfi = olddrcrtotal(b1, LBL11)
            Else
                balpaidfi = olddrcrtotal(0, LBL11)
            End If
            billbokrcrd.MoveNext()
        Loop
        ' IGST payment row. Column 1 repeats the IGST GST Payable figure, columns 2 to 4 are fixed
        ' at 0.00, and column 5 is the ledger balance from the loop above.
        values(0) = "IGST" : tempigst = OPIGSTAmt + (PurchIGSTAmt + DrNotePurchIGSTAmt) - (BillIGSTAmt + DrNoteSaleIGSTAmt) : values(1) = FormatAmount(tempigst, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        Dim billbokstr1 As String
        Dim billbokrcrd1 As New ADODB.Recordset

        ' The same balance query, here for the v25 = 1 ledgers, which feed the CGST payment row.
        ' Only the v25 value differs from the IGST version, so a change to one of the six copies
        ' has to be repeated in all of them.
        billbokstr1 = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        If DatabaseModel = "Acc_Model" Then
            billbokstr1 = billbokstr1 & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr1 = billbokstr1 & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1 = billbokstr1 & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        If DatabaseModel = "Acc_Model" Then
            billbokstr1 = billbokstr1 & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr1 = billbokstr1 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1 = billbokstr1 & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr1 = billbokstr1 & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr1 = billbokstr1 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1 = billbokstr1 & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        billbokstr1 = billbokstr1 & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr1 = billbokstr1 & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        billbokstr1 = billbokstr1 & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr1 = billbokstr1 & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr1 = billbokstr1 & " ) as v    "

        billbokrcrd1 = QueryExecutor.RunSqlQueryReturn(billbokstr1, 1)
        ' Separate accumulators for the v25 = 1 balance. Sharing the IGST ones would carry the
        ' IGST movement into the CGST row.
        Dim _R1OPBAL1 As Double
        Dim _R1OPBALDEB1 As Double
        Dim _R1OPBALCRE1 As Double
        _R1OPBAL1 = 0
        _R1OPBALDEB1 = 0
        _R1OPBALCRE1 = 0
        Dim b11 As Double = 0
        Dim pi221 As Integer = 1
        Dim balpaidfi1 As String = 0
        Dim strbal11 As String
        ' Movement before the from date for the v25 = 1 ledgers, one row per ledger, summed by the
        ' loop below.
        strbal11 = " select  sum(v8) as balance"
        strbal11 = strbal11 & " from tran2 where "
        strbal11 = strbal11 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal11 = strbal11 & " and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1)"
        strbal11 = strbal11 & " group by mastercode1"
        Dim rstbal11 As New ADODB.Recordset
        rstbal11 = QueryExecutor.RunSqlQueryReturn(strbal11, 1)
        Do While Not rstbal11.EOF
            _R1OPBAL1 = _R1OPBAL1 + rstbal11.Fields("balance").Value
            rstbal11.MoveNext()
        Loop
        ' One pass over the single outer row adds master opening, pre-range movement and in-range
        ' movement, for example 200 + 50 + (-120) = 130, and hands the result to olddrcrtotal.
        Do While Not billbokrcrd1.EOF
            Dim thisopbal1 As Double = 0.0
            Dim thisledamt1 As Double = 0.0
            If (IsDBNull(billbokrcrd1.Fields("opbal1").Value) = False) Then
                thisopbal1 = billbokrcrd1.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd1.Fields("v31").Value) = False) Then
                thisledamt1 = billbokrcrd1.Fields("v31").Value
            End If
            b11 = (thisopbal1 + _R1OPBAL1 + thisledamt1)
            If IsDBNull(b11) = False Then
                balpaidfi1 = olddrcrtotal(b11, LBL11)
            Else
                balpaidfi1 = olddrcrtotal(0, LBL11)
            End If

            billbokrcrd1.MoveNext()
        Loop
        ' CGST payment row, built the same way as the IGST row from tempcgst and balpaidfi1.
        values(0) = "CGST" : tempcgst = OPCGSTAmt + (PurchCGSTAmt + DrNotePurchCGSTAmt) - (BillCGSTAmt + DrNoteSaleCGSTAmt) : values(1) = FormatAmount(tempcgst, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi1

        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        Dim billbokstr15 As String
        Dim billbokrcrd15 As New ADODB.Recordset

        ' Balance query for the v25 = 2 ledgers, which feed the SGST payment row.
        billbokstr15 = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        If DatabaseModel = "Acc_Model" Then
            billbokstr15 = billbokstr15 & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr15 = billbokstr15 & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr15 = billbokstr15 & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        If DatabaseModel = "Acc_Model" Then
            billbokstr15 = billbokstr15 & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr15 = billbokstr15 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr15 = billbokstr15 & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr15 = billbokstr15 & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr15 = billbokstr15 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr15 = billbokstr15 & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        billbokstr15 = billbokstr15 & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr15 = billbokstr15 & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        billbokstr15 = billbokstr15 & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr15 = billbokstr15 & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr15 = billbokstr15 & " ) as v   "

        billbokrcrd15 = QueryExecutor.RunSqlQueryReturn(billbokstr15, 1)
        ' Accumulators for the v25 = 2 balance, kept apart from the other heads.
        Dim _R1OPBAL15 As Double
        Dim _R1OPBALDEB15 As Double
        Dim _R1OPBALCRE15 As Double
        _R1OPBAL15 = 0
        _R1OPBALDEB15 = 0
        _R1OPBALCRE15 = 0
        Dim b15 As Double = 0
        Dim pi225 As Integer = 1
        Dim balpaidfi15 As String = 0
        Dim strbal15 As String
        ' Pre-range movement for the v25 = 2 ledgers, one row per ledger.
        strbal15 = " select  sum(v8) as balance"
        strbal15 = strbal15 & " from tran2 where "
        strbal15 = strbal15 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal15 = strbal15 & " and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2)"
        strbal15 = strbal15 & " group by mastercode1"
        Dim rstbal15 As New ADODB.Recordset
        rstbal15 = QueryExecutor.RunSqlQueryReturn(strbal15, 1)
        Do While Not rstbal15.EOF
            _R1OPBAL15 = _R1OPBAL15 + rstbal15.Fields("balance").Value
            rstbal15.MoveNext()
        Loop

        ' A single pass that combines opening, pre-range and in-range amounts for the v25 = 2
        ' ledgers into balpaidfi15.
        Do While Not billbokrcrd15.EOF
            Dim thisopbal15 As Double = 0.0
            Dim thisledamt15 As Double = 0.0
            If (IsDBNull(billbokrcrd15.Fields("opbal1").Value) = False) Then
                thisopbal15 = billbokrcrd15.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd15.Fields("v31").Value) = False) Then
                thisledamt15 = billbokrcrd15.Fields("v31").Value
            End If
            b15 = (thisopbal15 + _R1OPBAL15 + thisledamt15)
            If IsDBNull(b15) = False Then
                balpaidfi15 = olddrcrtotal(b15, LBL11)
            Else
                balpaidfi15 = olddrcrtotal(0, LBL11)
            End If
            billbokrcrd15.MoveNext()
        Loop

        ' SGST payment row from tempsgst and balpaidfi15.
        values(0) = "SGST" : tempsgst = OPSGSTAmt + (PurchSGSTAmt + DrNotePurchSGSTAmt) - (BillSGSTAmt + DrNoteSaleSGSTAmt) : values(1) = FormatAmount(tempsgst, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi15
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        ' Dashed rows frame the total. The dashes sit under columns 1 to 4 only, leaving the
        ' balance column empty.
        values(0) = "" : values(1) = "------------" : values(2) = "------------" : values(3) = "------------" : values(4) = "------------" : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' Total of the three payable figures, for example -300 + 120 + 120 = -60. The other
        ' numeric columns show 0.00, and the balance column is left blank.
        values(0) = "Total" : values(1) = FormatAmount(tempigst + tempcgst + tempsgst, 2) : values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "------------" : values(2) = "------------" : values(3) = "------------" : values(4) = "------------" : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' Two blank rows separate the regular heads from the RCM heads.
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "" : values(2) = "" : values(3) = "" : values(4) = "" : values(5) = "" : values(6) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        Dim billbokstr122 As String
        Dim billbokrcrd122 As New ADODB.Recordset

        ' Balance query for the v25 = 3 ledgers, which feed the "IGST (RCM)" row.
        billbokstr122 = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=3) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=3) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        If DatabaseModel = "Acc_Model" Then
            billbokstr122 = billbokstr122 & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr122 = billbokstr122 & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr122 = billbokstr122 & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        If DatabaseModel = "Acc_Model" Then
            billbokstr122 = billbokstr122 & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr122 = billbokstr122 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr122 = billbokstr122 & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr122 = billbokstr122 & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr122 = billbokstr122 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr122 = billbokstr122 & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        billbokstr122 = billbokstr122 & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr122 = billbokstr122 & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        billbokstr122 = billbokstr122 & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=3)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr122 = billbokstr122 & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr122 = billbokstr122 & " ) as v "

        billbokrcrd122 = QueryExecutor.RunSqlQueryReturn(billbokstr122, 1)
        ' Accumulators for the v25 = 3 balance.
        Dim _R1OPBAL122 As Double
        Dim _R1OPBALDEB122 As Double
        Dim _R1OPBALCRE122 As Double
        _R1OPBAL122 = 0
        _R1OPBALDEB122 = 0
        _R1OPBALCRE122 = 0
        Dim b122 As Double = 0
        Dim pi2222 As Integer = 1
        Dim balpaidfi122 As String = 0
        Dim strbal122 As String
        ' Pre-range movement for the v25 = 3 ledgers, one row per ledger.
        strbal122 = " select  sum(v8) as balance"
        strbal122 = strbal122 & " from tran2 where"
        strbal122 = strbal122 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal122 = strbal122 & " and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=3)"
        strbal122 = strbal122 & " group by mastercode1"
        Dim rstbal122 As New ADODB.Recordset
        rstbal122 = QueryExecutor.RunSqlQueryReturn(strbal122, 1)
        Do While Not rstbal122.EOF
            _R1OPBAL122 = _R1OPBAL122 + rstbal122.Fields("balance").Value
            rstbal122.MoveNext()
        Loop

        ' A single pass for v25 = 3 that gives balpaidfi122.
        Do While Not billbokrcrd122.EOF
            Dim thisopbal122 As Double = 0.0
            Dim thisledamt122 As Double = 0.0
            If (IsDBNull(billbokrcrd122.Fields("opbal1").Value) = False) Then
                thisopbal122 = billbokrcrd122.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd122.Fields("v31").Value) = False) Then
                thisledamt122 = billbokrcrd122.Fields("v31").Value
            End If
            b122 = (thisopbal122 + _R1OPBAL122 + thisledamt122)
            If IsDBNull(b122) = False Then
                balpaidfi122 = olddrcrtotal(b122, LBL11)
            Else
                balpaidfi122 = olddrcrtotal(0, LBL11)
            End If

            billbokrcrd122.MoveNext()
        Loop
        ' The RCM rows take their payable figure straight from the RCM headline locals, with no
        ' opening or input offset, unlike the regular heads. If the RCM query found nothing, the
        ' local is 0 and the row shows 0.00.
        values(0) = "IGST (RCM)" : values(1) = FormatAmount(RCMIGSTAmt, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi122
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        Dim billbokstr133 As String
        Dim billbokrcrd133 As New ADODB.Recordset

        ' Balance query for the v25 = 4 ledgers, which feed the "CGST (RCM)" row.
        billbokstr133 = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=4) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=4) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        If DatabaseModel = "Acc_Model" Then
            billbokstr133 = billbokstr133 & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr133 = billbokstr133 & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr133 = billbokstr133 & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        If DatabaseModel = "Acc_Model" Then
            billbokstr133 = billbokstr133 & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr133 = billbokstr133 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr133 = billbokstr133 & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr133 = billbokstr133 & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr133 = billbokstr133 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr133 = billbokstr133 & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        billbokstr133 = billbokstr133 & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr133 = billbokstr133 & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        billbokstr133 = billbokstr133 & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=4)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr133 = billbokstr133 & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr133 = billbokstr133 & " ) as v    "

        billbokrcrd133 = QueryExecutor.RunSqlQueryReturn(billbokstr133, 1)
        ' Accumulators for the v25 = 4 balance.
        Dim _R1OPBAL133 As Double
        Dim _R1OPBALDEB133 As Double
        Dim _R1OPBALCRE133 As Double
        _R1OPBAL133 = 0
        _R1OPBALDEB133 = 0
        _R1OPBALCRE133 = 0
        Dim b133 As Double = 0
        Dim pi2233 As Integer = 1
        Dim balpaidfi133 As String = 0
        Dim strbal133 As String
        ' Pre-range movement for the v25 = 4 ledgers, one row per ledger.
        strbal133 = " select  sum(v8) as balance"
        strbal133 = strbal133 & " from tran2 where"
        strbal133 = strbal133 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal133 = strbal133 & " and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=4)"
        strbal133 = strbal133 & " group by mastercode1"
        Dim rstbal133 As New ADODB.Recordset
        rstbal133 = QueryExecutor.RunSqlQueryReturn(strbal133, 1)
        Do While Not rstbal133.EOF
            _R1OPBAL133 = _R1OPBAL133 + rstbal133.Fields("balance").Value
            rstbal133.MoveNext()
        Loop

        ' A single pass for v25 = 4 that gives balpaidfi133.
        Do While Not billbokrcrd133.EOF
            Dim thisopbal133 As Double = 0.0
            Dim thisledamt133 As Double = 0.0
            If (IsDBNull(billbokrcrd133.Fields("opbal1").Value) = False) Then
                thisopbal133 = billbokrcrd133.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd133.Fields("v31").Value) = False) Then
                thisledamt133 = billbokrcrd133.Fields("v31").Value
            End If
            b133 = (thisopbal133 + _R1OPBAL133 + thisledamt133)
            If IsDBNull(b133) = False Then
                balpaidfi133 = olddrcrtotal(b133, LBL11)
            Else
                balpaidfi133 = olddrcrtotal(0, LBL11)
            End If
            billbokrcrd133.MoveNext()
        Loop
        ' CGST (RCM) row from RCMCGSTAmt and balpaidfi133.
        values(0) = "CGST (RCM)" : values(1) = FormatAmount(RCMCGSTAmt, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi133
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)

        Dim billbokstr1331 As String
        Dim billbokrcrd1331 As New ADODB.Recordset

        ' Balance query for the v25 = 5 ledgers, which feed the "SGST (RCM)" row.
        billbokstr1331 = "select sum(v3) as v31,sum(amount) as amount1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=5) as opbal1,(select sum(v12) from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=5) as opbal1 from ( select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,sum(t.v8) as v3,"
        If DatabaseModel = "Acc_Model" Then
            billbokstr1331 = billbokstr1331 & "iif(sum(t.v8)<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
        Else
            billbokstr1331 = billbokstr1331 & "CASE WHEN sum(t.v8)<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1331 = billbokstr1331 & " else (select top 1 mastercode1 from tran2 where v3<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
        End If

        If DatabaseModel = "Acc_Model" Then
            billbokstr1331 = billbokstr1331 & ",iif(sum(t.v8)<0 ,(select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as sno1 "
        Else
            billbokstr1331 = billbokstr1331 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 srno from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1331 = billbokstr1331 & " else (select top 1 srno from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as sno1 "
        End If
        If DatabaseModel = "Acc_Model" Then
            billbokstr1331 = billbokstr1331 & ",iif(sum(t.v8)<0 ,(select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as rec "
        Else
            billbokstr1331 = billbokstr1331 & ",CASE WHEN sum(t.v8)<0 THEN  (select top 1 v22 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
            billbokstr1331 = billbokstr1331 & " else (select top 1 v22 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as rec "
        End If
        billbokstr1331 = billbokstr1331 & ",(select v12 from master1 where code=t.mastercode1) as opbal"
        billbokstr1331 = billbokstr1331 & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
        billbokstr1331 = billbokstr1331 & " from tran2 as t where t.mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=5)" & " and dated >= " & FormatDate(ReportFilters(0), 0, False) & " and dated <= " & FormatDate(ReportFilters(1), 0, False) & ""
        billbokstr1331 = billbokstr1331 & " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 "
        billbokstr1331 = billbokstr1331 & " ) as v    "

        billbokrcrd1331 = QueryExecutor.RunSqlQueryReturn(billbokstr1331, 1)
        ' Accumulators for the v25 = 5 balance.
        Dim _R1OPBAL1331 As Double
        Dim _R1OPBALDEB1331 As Double
        Dim _R1OPBALCRE1331 As Double
        _R1OPBAL1331 = 0
        _R1OPBALDEB1331 = 0
        _R1OPBALCRE1331 = 0
        Dim b1331 As Double = 0
        Dim pi22331 As Integer = 1
        Dim balpaidfi1331 As String = 0
        Dim strbal1331 As String
        ' Pre-range movement for the v25 = 5 ledgers, one row per ledger.
        strbal1331 = " select  sum(v8) as balance"
        strbal1331 = strbal1331 & " from tran2 where "
        strbal1331 = strbal1331 & " dated < " & FormatDate(ReportFilters(0), 0, False) & " "
        strbal1331 = strbal1331 & "and mastercode1 in(select code from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=5)"
        strbal1331 = strbal1331 & " group by mastercode1"
        Dim rstbal1331 As New ADODB.Recordset
        rstbal1331 = QueryExecutor.RunSqlQueryReturn(strbal1331, 1)
        Do While Not rstbal1331.EOF
            _R1OPBAL1331 = _R1OPBAL1331 + rstbal1331.Fields("balance").Value
            rstbal1331.MoveNext()
        Loop

        ' A single pass for v25 = 5 that gives balpaidfi1331.
        Do While Not billbokrcrd1331.EOF
            Dim thisopbal1331 As Double = 0.0
            Dim thisledamt1331 As Double = 0.0
            If (IsDBNull(billbokrcrd1331.Fields("opbal1").Value) = False) Then
                thisopbal1331 = billbokrcrd1331.Fields("opbal1").Value
            End If
            If (IsDBNull(billbokrcrd1331.Fields("v31").Value) = False) Then
                thisledamt1331 = billbokrcrd1331.Fields("v31").Value
            End If
            b1331 = (thisopbal1331 + _R1OPBAL1331 + thisledamt1331)
            If IsDBNull(b1331) = False Then
                balpaidfi1331 = olddrcrtotal(b1331, LBL11)
            Else
                balpaidfi1331 = olddrcrtotal(0, LBL11)
            End If
            billbokrcrd1331.MoveNext()
        Loop
        ' SGST (RCM) row from RCMSGSTAmt and balpaidfi1331.
        values(0) = "SGST (RCM)" : values(1) = FormatAmount(RCMSGSTAmt, 2)
        values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = balpaidfi1331
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.DarkBlue
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "------------" : values(2) = "------------" : values(3) = "------------" : values(4) = "------------" : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        ' The RCM total is RCMIGSTAmt + RCMCGSTAmt + RCMSGSTAmt, for example 180 + 90 + 90 = 360.
        values(0) = "Total" : values(1) = FormatAmount(RCMIGSTAmt + RCMCGSTAmt + RCMSGSTAmt, 2) : values(2) = FormatAmount(0, 2) : values(3) = FormatAmount(0, 2) : values(4) = FormatAmount(0, 2) : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)
        values(0) = "" : values(1) = "------------" : values(2) = "------------" : values(3) = "------------" : values(4) = "------------" : values(5) = ""
        EmptyValues = New System.Windows.Forms.ListViewItem(values)
        EmptyValues.ForeColor = Color.Black
        MastList.Items.Add(EmptyValues)

' Reached in three ways: by normal flow after the last row, by the early exit for a checked
' refresh, and by the abort checks in the headline loops. In every case both flags end True and
' the progress bar is hidden. DoEvents then lets the form process the pending repaint.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
