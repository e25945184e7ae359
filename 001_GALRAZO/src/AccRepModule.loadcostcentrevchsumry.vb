' Fills a ListView with each cost centre's transactions split by voucher type, over the dates in
' ReportFilters(3) and ReportFilters(4). One query picks the cost centres (type 4 masters,
' narrowed by ReportFilters(0)) together with their debit and credit sums. For each centre, a
' second query groups that centre's rows by voucher type. Each voucher type row shows its debit,
' its credit and a running net balance, and a total row closes the centre. Footer totals go back
' to the caller in Throw_Total_Footer, while the ReportOptions flags and ProgressCount on
' StockValuationReport drive aborting and the progress bar.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportReload and Throw_Total_Footer are ByRef because the method changes them for the
    ''' caller: the flag is set on a normal run, and footer slots 2, 3 and 4 get running totals kept
    ''' as strings, added onto whatever they hold after assignreportLableHeadings runs.
    ''' </summary>
    Public Sub loadcostcentrevchsumry(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a reload is already flagged, the call only marks the
        ' report as finished and hides the bar, leaving the list untouched. Otherwise the flag is
        ' set, so the next such call takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Return
        Else
            ReportReload = True
        End If

        ' preselcode holds the code of the cost centre whose name was last written, so the name
        ' appears only on the first voucher type row of each centre.
        Dim preselcode As Object
        LableHading.Text = "Cost Centre - Voucher Type Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call StockValuationReport.assignreportLableHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Cost Centre", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Nett. Bal.", 150, HorizontalAlignment.Right)

        Call StockValuationReport.setlistviewHeadingsreportLables("costcentrevchsumry", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' ToAppDateFormat is used only when the company's date type matches the application's;
        ' otherwise the raw filter values are parsed with CDate and printed as dd-MM-yyyy.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.AppDateType Then
            Lbl_Header5.Text = "From : " & StockValuationReport.ToAppDateFormat(ReportFilters(3)) & " To : " & StockValuationReport.ToAppDateFormat(ReportFilters(4))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        Dim drbal, crbal As Object
        Dim ItmArry(10) As String
        Dim lvw As ListViewItem
        drbal = 0
        crbal = 0
        Dim strQuery As String
        Dim qRSDR As New ADODB.Recordset
        Dim RSDR1V1 As New ADODB.Recordset
        Dim calc1, calc2, leftint, cumuleft As Double
        Dim conditionstr As String
        ' Negative value1 entries are debits and non-negative ones are credits. These per-centre
        ' sums feed the total row and cover the same date range as the detail rows.
        strQuery = "select name,code,(select sum(value1) from trancostcenter as t where t.mastercode2=m.code and t.value1<0 and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ") as drbal,(select sum(value1) from trancostcenter as t where t.mastercode2=m.code and t.value1>=0 and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ") as crbal from master1 as m where m.mastertype=4"
        ' ReportFilters(0) sets the scope. All cost centres adds no condition. One cost centre
        ' matches the code of the name in ReportFilters(2), looked up as type 4, the master type
        ' the outer query selects. Any other value takes every master whose parent group is the
        ' code looked up from ReportFilters(1).
        If ReportFilters(0) = "ALL Cost Centres" Then
            strQuery = strQuery & ""
        ElseIf ReportFilters(0) = "One Cost Centre" Then
            strQuery = strQuery + "  and m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 4, 0) & ""
        Else
            strQuery = strQuery + "  and m.code in(select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 3, 0) & ")"
        End If
        ' One row per cost centre comes back, and each becomes its own block of list rows in the
        ' loop below.
        qRSDR = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)
        While qRSDR.EOF = False
            If IsDBNull(qRSDR.Fields("drbal").Value) Then
                drbal = 0
            Else
                ' Debit sums are stored negative, so they are flipped to a positive figure for
                ' display and for the total row; a centre with no debit rows in range gets 0.
                drbal = NumberToWords.FormatAmount(qRSDR.Fields("drbal").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            ''''''' calculation for credit balance
            If IsDBNull(qRSDR.Fields("crbal").Value) Then
                crbal = 0
            Else
                crbal = NumberToWords.FormatAmount(qRSDR.Fields("crbal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            End If

            ' The running net balance and its first-row flag are reset here, so each cost centre's
            ' Nett column starts from zero.
            calc1 = 0
            calc2 = 0
            leftint = 0
            calc1 = 0
            cumuleft = 0
            conditionstr = "SELECT "
            ' Amount sums the negative values and Amount2 the positive values for each voucher
            ' type of this centre in range. Zeros are left out of Amount2 but add nothing, so the
            ' row figures still add up to the centre's drbal and crbal.
            conditionstr = conditionstr & " (Select Sum(Value1) from trancostcenter as TV1 where TV1.Vchtype = trancostcenter.vchtype  and  TV1.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and TV1.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and TV1.Value1 < 0  and TV1.mastercode2 in(" & qRSDR.Fields("code").Value & ")   ) as Amount,"
            conditionstr = conditionstr & " (Select Sum(Value1) from trancostcenter as TV2 where TV2.Vchtype = trancostcenter.vchtype  and  TV2.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and TV2.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and TV2.Value1 > 0  and TV2.mastercode2 in(" & qRSDR.Fields("code").Value & ")   ) as Amount2,"
            conditionstr = conditionstr & " vchtype from trancostcenter  "
            conditionstr = conditionstr & " where "
            conditionstr = conditionstr & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
            conditionstr = conditionstr & " and mastercode2 in(" & qRSDR.Fields("code").Value & ") group by vchtype"

            RSDR1V1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(conditionstr, 1)
            Dim vchtype As String
            vchtype = ""
            ' ProgressCount restarts at 1 for each cost centre, so the bar refills for every
            ' centre rather than across the whole report; with 4 voucher types it steps 25, 50,
            ' 75, 100.
            StockValuationReport.ProgressCount = 1
            If RSDR1V1.RecordCount > 0 Then
                While RSDR1V1.EOF = False
                    ' An abort leaves at once, keeping the rows already added and the footer
                    ' totals reached so far.
                    If StockValuationReport.ReportOptions.reportAbort = True Then
                        Exit Sub
                    End If
                    PrgressBar.Value = (StockValuationReport.ProgressCount / RSDR1V1.RecordCount) * 100
                    StockValuationReport.ProgressCount = StockValuationReport.ProgressCount + 1

                    ItmArry(0) = ""
                    ItmArry(1) = ""
                    ItmArry(2) = ""
                    ItmArry(3) = ""
                    ItmArry(4) = ""
                    If preselcode <> qRSDR.Fields("code").Value Then
                        ItmArry(0) = qRSDR.Fields("name").Value
                    Else
                        ItmArry(0) = ""
                    End If
                    preselcode = qRSDR.Fields("code").Value

                    ItmArry(1) = AppGlobals.MasterData.Vchtype2ShortName(RSDR1V1.Fields("vchtype").Value)
                    If Not IsDBNull(RSDR1V1.Fields("amount").Value) Then
                        If RSDR1V1.Fields("amount").Value < 0 Then
                            ItmArry(2) = NumberToWords.FormatAmount(RSDR1V1.Fields("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot is set to 0 before CDbl so the conversion has a
                            ' number to read. The total is then reformatted to 2 decimal places
                            ' each time, while the row itself uses CurrencyDecimalPlace.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(RSDR1V1.Fields("amount").Value * -1), 2)
                        Else
                            ItmArry(2) = ""
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            ' Rows without a debit still rewrite the slot, so after any row it
                            ' holds a numeric string even when nothing was added.
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + 0, 2)
                        End If
                    Else
                        ItmArry(2) = ""
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + 0, 2)
                    End If
                    If Not IsDBNull(RSDR1V1.Fields("amount2").Value) Then
                        If RSDR1V1.Fields("amount2").Value > 0 Then
                            ItmArry(3) = NumberToWords.FormatAmount(RSDR1V1.Fields("amount2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(RSDR1V1.Fields("amount2").Value), 2)
                        Else
                            ItmArry(3) = ""
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)
                        End If

                    Else
                        ItmArry(3) = ""
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + 0, 2)
                    End If
                    ' cumuleft is a running balance over this centre's voucher types: each row
                    ' adds its negative Amount and positive Amount2, skipping nulls. For example,
                    ' Amount -500 and Amount2 200 give -300, shown as 300.00 Dr; a next row with
                    ' Amount null and Amount2 450 gives 150, shown as 150.00 Cr.
                    If leftint = 0 Then
                        If IsDBNull(RSDR1V1.Fields("amount").Value) Then
                        Else
                            cumuleft = cumuleft + RSDR1V1.Fields("amount").Value
                        End If
                        If IsDBNull(RSDR1V1.Fields("amount2").Value) Then
                        Else
                            If cumuleft = 0 Then
                                cumuleft = cumuleft + RSDR1V1.Fields("amount2").Value
                            Else
                                cumuleft = cumuleft + RSDR1V1.Fields("amount2").Value
                            End If
                        End If
                        leftint = 1
                    Else
                        ' Later rows add to the balance carried from the previous voucher type;
                        ' the two branches differ only in where the sum starts.
                        calc1 = cumuleft
                        If IsDBNull(RSDR1V1.Fields("amount").Value) Then
                        Else
                            calc1 = cumuleft + RSDR1V1.Fields("amount").Value
                        End If
                        If IsDBNull(RSDR1V1.Fields("amount2").Value) Then
                        Else
                            calc1 = calc1 + RSDR1V1.Fields("amount2").Value
                        End If
                        cumuleft = calc1
                    End If
                    ' A negative balance is shown as its absolute value with Dr, and zero or more
                    ' as Cr, following the debit-negative sign of the stored values.
                    If cumuleft < 0 Then
                        ItmArry(4) = NumberToWords.FormatAmount(cumuleft * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    Else
                        ItmArry(4) = NumberToWords.FormatAmount(cumuleft, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    End If
                    lvw = New ListViewItem(ItmArry)
                    lvw.ForeColor = Color.Blue
                    ' The tag is a semicolon-separated string: the costcentreledger key, this
                    ' centre's name, ALL, two empty fields and the report's from and to dates.
                    ' Every row of the centre carries the same tag.
                    lvw.Tag = "costcentreledger;" & qRSDR.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(lvw)
                    RSDR1V1.MoveNext()
                End While
                ' The total row reuses the header query's drbal and crbal rather than summing the
                ' shown rows, and it gets no tag or blue colour.
                ItmArry(0) = ""
                ItmArry(1) = "**** Total ****"
                ItmArry(2) = NumberToWords.FormatAmount(CDbl(drbal), 2)
                ItmArry(3) = NumberToWords.FormatAmount(CDbl(crbal), 2)
                ' calc2 is credit minus the positive debit figure: drbal 800 and crbal 650 give
                ' -150, shown as 150.00 Dr.
                calc2 = (drbal * -1) + crbal
                If calc2 >= 0 Then
                    ItmArry(4) = NumberToWords.FormatAmount(calc2, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    ' Footer slot 4 adds the size of each centre's net balance whatever its side,
                    ' so a Dr of 150 and a Cr of 100 add up to 250 there.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(calc2), 2)
                Else
                    ItmArry(4) = NumberToWords.FormatAmount(calc2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(calc2 * -1), 2)
                End If
                lvw = New ListViewItem(ItmArry)
                MastList.Items.Add(lvw)
                ' A blank row follows the total, and another is added after each centre below, so
                ' centres with voucher rows end with two blank lines.
                ItmArry(0) = ""
                ItmArry(1) = ""
                ItmArry(2) = ""
                ItmArry(3) = ""
                ItmArry(4) = ""
                lvw = New ListViewItem(ItmArry)
                MastList.Items.Add(lvw)
            Else

                ' A centre with no transactions in range still gets one blue, tagged row holding
                ' only its name, and no total row.
                ItmArry(0) = ""
                ItmArry(1) = ""
                ItmArry(2) = ""
                ItmArry(3) = ""
                ItmArry(4) = ""

                ItmArry(0) = qRSDR.Fields("name").Value
                ItmArry(1) = ""
                ItmArry(2) = ""
                ItmArry(3) = ""
                ItmArry(4) = ""
                lvw = New ListViewItem(ItmArry)
                lvw.ForeColor = Color.Blue
                lvw.Tag = "costcentreledger;" & qRSDR.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                MastList.Items.Add(lvw)
            End If
            ItmArry(0) = ""
            ItmArry(1) = ""
            ItmArry(2) = ""
            ItmArry(3) = ""
            ItmArry(4) = ""
            ItmArry(0) = ""
            ItmArry(1) = ""
            ItmArry(2) = ""
            ItmArry(3) = ""
            ItmArry(4) = ""
            ' This separator row is added after each cost centre, whether or not it had voucher
            ' rows.
            lvw = New ListViewItem(ItmArry)
            MastList.Items.Add(lvw)
            qRSDR.MoveNext()
        End While

        ' A normal finish sets the same flags as the early return and hides the bar;
        ' Application.DoEvents lets the form repaint before control returns.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
