' Builds the Annexure 13 party report in a ListView, with one row per party whose sales,
' purchases, opening balance or closing balance exceeds 100000, and one combined row for all the
' other parties. An outer GSTSummary query picks the parties with voucher types 2, 3, 9 or 10 in
' the date range. For each party, a detail query splits purchases into service or goods and others
' or capital, and splits sales into service or goods. Two more queries give the party's opening
' and closing balances. Each amount is added to the running footer strings in Throw_Total_Footer
' as the rows are written.
Imports System.Object
Imports System
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb

Partial Public Class VATReportModule


    ''' <summary>
    ''' Fills MastList from ReportFilters, where index 0 is the start date, index 1 is the end date
    ''' and index 2 is only copied into row tags. If the refresh box is ticked and ReportReload is
    ''' already True, it only raises the abort flags and returns. Footer totals are added onto
    ''' whatever Throw_Total_Footer already holds, so a blank entry counts as zero.
    ''' </summary>
    Sub LoadVATReports_VATAnnaxure13combined(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList,
                              ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label,
                              ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label,
                              ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label,
                              ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label,
                              ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim loop1 As Long
        Dim newitem As ListViewItem
        ' Has 51 slots, but only indexes 0 to 12 are cleared and 0 to 11 are filled for the twelve
        ' columns.
        Dim rowarray(50) As String
        Dim Totalcolumn As Double
        ' On a second call while the refresh box is ticked, this branch stops any report that is
        ' running. The loops below check AppGlobals.reportAbort for that purpose.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks the report as loaded, so the next call made with the refresh box ticked takes
            ' the abort branch above.
            ReportReload = True
            LableHading.Text = "Annexure 13"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            voucherlist(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, _
                     Lbl_Footer4, Throw_Total_Footer)
            Totalcolumn = 0
            ' Column order must match the rowarray indexes used below: 0 PAN, 1 account, 2
            ' opening, 3 to 6 the purchase splits, 7 total purchase, 8 and 9 the sales splits, 10
            ' total sales and 11 closing.
            MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Opening Bal.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Service Purchase Others", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Service Purchase Capital", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Purchase Others", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Purchase Capital", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Purchase", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Service Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal.", 160, HorizontalAlignment.Right)


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            RecallReport("VATReports_VATAnnaxure13combined", MastList)
            ' Re-applied after RecallReport, so the list ends up in details view with grid lines
            ' and full-row selection whatever that call set.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Dates are shown through MastDate only for the CompanyDateSloarArabic date type when
            ' DateSettingRomanout is False. In every other case they are shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateSloarArabic And AppGlobals.DateSettingRomanout = False Then
                Lbl_Header2.Text = "From : " & MastDate(ReportFilters(0)) & " To : " & MastDate(ReportFilters(1))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If


            ' Returns one row per party that has voucher types 2, 9, 10 or 3 in the date range.
            ' The puchamt (2, 10) and saleamt (3, 9, sign flipped) subqueries total that party's
            ' vouchers in the same range.
            Dim sqlstr As String = "select Partycode,(select T12 from Master1 where code = GSTSummary.PartyCode) as pan,(select sum(TaxAmt)  from GSTSummary as g1 "
            sqlstr = sqlstr & " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) and g1.dated >= " & GetSqlDate8(CDate(ReportFilters(0)), 0, False) & " and g1.dated <= " & GetSqlDate8(CDate(ReportFilters(1)), 0, False) & " )  as puchamt"
            sqlstr = sqlstr & " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 "
            sqlstr = sqlstr & " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9) and g1.dated >= " & GetSqlDate8(CDate(ReportFilters(0)), 0, False) & " and g1.dated <= " & GetSqlDate8(CDate(ReportFilters(1)), 0, False) & " )  as saleamt"
            ' The outer WHERE limits the result to parties with at least one matching voucher in
            ' range. Grouping by PartyCode lets each correlated subquery total that group's party.
            sqlstr = sqlstr & " from GSTSummary where VchType in (2,9,10,3)  " & _
                                                " and dated >= " & GetSqlDate8(CDate(ReportFilters(0)), 0, False) & _
                                                 "   and dated <=  " & GetSqlDate8(CDate(ReportFilters(1)), 0, False) & _
                                                    "     group by PartyCode"
            Dim Rs As New ADODB.Recordset
            ' The RecordCount of this recordset is the denominator for the progress bar below.
            Rs = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            Dim opnbal As Double = 0, clsbal As Double = 0, puchamt As Double = 0
            Dim serpurchcap As Double = 0, serpurchot As Double = 0, goodpurchcap As Double = 0, goodpurchot As Double = 0, saletot As Double = 0
            Dim purchtot As Double = 0
            Dim Slnos As Integer = 0, partycodes As String = ""
            Dim crdrt As String = ""
            ' Set to True when any of the party's four threshold amounts is above 100000. That
            ' sends the party to its own row instead of the combined row.
            Dim glamt10l As Boolean = False
            ' The variables ending in 10l, together with sersalesum, goodsalesum and saletotsum,
            ' collect the parties under the threshold. They are never reset inside the loop.
            Dim opnbal10l As Double = 0, clsbal10l As Double = 0
            Dim serpurchcap10l As Double = 0, serpurchot10l As Double = 0, goodpurchcap10l As Double = 0, goodpurchot10l As Double = 0, saletot10l As Double = 0
            Dim sersale10l As Double = 0, goodsale10l As Double = 0, purchtot10l As Double = 0
            Dim sersalesum As Double = 0, goodsalesum As Double = 0, saletotsum As Double = 0
            Dim Rs1 As New ADODB.Recordset
            loop1 = 1
            While Rs.EOF = False

                ' An abort returns at once. Rows already added stay in the list, the progress bar
                ' stays visible and the combined row is never added.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' loop1 starts at 1, so with 4 parties the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (loop1 / Rs.RecordCount) * 100
                loop1 = loop1 + 1
                rowarray(0) = ""
                rowarray(1) = ""
                rowarray(2) = ""
                rowarray(3) = ""
                rowarray(4) = ""
                rowarray(5) = ""
                rowarray(6) = ""
                rowarray(7) = ""
                rowarray(8) = ""
                rowarray(9) = ""
                rowarray(10) = ""
                rowarray(11) = ""
                rowarray(12) = ""
                Totalcolumn = 0
                ' Per-party amounts are reset here so that one party's figures never carry into
                ' the next.
                opnbal = 0 : clsbal = 0 : serpurchcap = 0 : goodpurchcap = 0 : serpurchot = 0 : goodpurchot = 0 : purchtot = 0
                sersale10l = 0 : goodsale10l = 0 : saletot10l = 0
                saletot = 0 : puchamt = 0
                glamt10l = False
                ' Groups the party's in-range rows by tax category, STPT code, voucher type and
                ' voucher code. taxcattype comes from master1.v1 of the tax category and Captype
                ' from master1.B8 of the STPT code. The subqueries match the same party, tax
                ' category, STPT code and voucher code, and they do not repeat the date filter.
                sqlstr = "select TaxCat,VchType,(select v1 from master1 where code=GSTSummary.TaxCat) as taxcattype,STPTCode" & _
                " ,(select B8 from master1 where code=GSTSummary.STPTCode) as Captype" & _
                " ,PartyCode ,(select sum(TaxAmt)  from GSTSummary as g1 " & _
                " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode )  as puchamt" & _
                " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 " & _
                " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9)  and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode  )  as saleamt" & _
                " from GSTSummary where VchType in (2,9,10,3) and PartyCode = " & Rs("Partycode").Value & _
                         "  and dated >=  " & GetSqlDate8(CDate(ReportFilters(0)), 0, False) & _
                         "   and dated <=  " & GetSqlDate8(CDate(ReportFilters(1)), 0, False) & _
                            "" & _
                            " group by TaxCat,STPTCode,PartyCode,VchType,VchCode "
                Rs1 = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                Dim saleamt10l As Double = 0, puchamt10lt As Double = 0
                While Rs1.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    saleamt10l = 0
                    puchamt10lt = 0
                    ' The puchamt subquery only sums types 2 and 10, and saleamt only sums 3 and
                    ' 9. So on a sales row puchamt is DBNull and stays 0, and the reverse holds on
                    ' a purchase row.
                    If IsDBNull(Rs1("saleamt").Value) = False Then
                        saleamt10l = Rs1("saleamt").Value
                    End If
                    If IsDBNull(Rs1("puchamt").Value) = False Then
                        puchamt10lt = Rs1("puchamt").Value
                    End If
                    ' Sales rows go to the service column when taxcattype is 1 and to the goods
                    ' column when it is 0. Any other taxcattype value is not counted in either
                    ' column.
                    If Rs1("vchtype").Value = 9 Or Rs1("vchtype").Value = 3 Then
                        If Rs1("taxcattype").Value = 1 Then
                            sersale10l = sersale10l + saleamt10l
                        ElseIf Rs1("taxcattype").Value = 0 Then
                            goodsale10l = goodsale10l + saleamt10l
                        End If
                    End If
                    If Rs1("vchtype").Value = 2 Or Rs1("vchtype").Value = 10 Then
                        ' A zero Captype goes to the Others columns and a nonzero one to the
                        ' Capital columns.
                        If Rs1("Captype").Value = 0 Then
                            If Rs1("taxcattype").Value = 1 Then
                                serpurchot = serpurchot + puchamt10lt
                            ElseIf Rs1("taxcattype").Value = 0 Then
                                goodpurchot = goodpurchot + puchamt10lt
                            End If
                        Else
                            If Rs1("taxcattype").Value = 1 Then
                                serpurchcap = serpurchcap + puchamt10lt
                            ElseIf Rs1("taxcattype").Value = 0 Then
                                goodpurchcap = goodpurchcap + puchamt10lt
                            End If
                        End If
                    End If
                    Rs1.MoveNext()
                End While
                ' Opening balance is master1.v12 for the party plus every tran2.v8 posted to it
                ' before the start date. The date condition sits inside the second SELECT, so it
                ' filters only the tran2 branch of the UNION ALL.
                sqlstr = "select sum(v12) as opn from (select v12 from master1 where code=" & Rs("Partycode").Value & _
                                " union all select v8 from tran2 where mastercode1=" & Rs("Partycode").Value & " "
                sqlstr = sqlstr & " and dated < " & GetSqlDate8(CDate(ReportFilters(0)), 0, False) & ""
                sqlstr = sqlstr & "   ) as v"
                Dim Rs2 As New ADODB.Recordset

                Rs2 = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                ' The SUM returns a single row, so opnbal takes that row's value.
                While Rs2.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    opnbal = Rs2("opn").Value
                    Rs2.MoveNext()
                End While

                ' Same as the opening query, except that tran2 rows up to and including the end
                ' date are summed, which gives the closing balance.
                sqlstr = "select sum(v12) as opn from (select v12 from master1 where code=" & Rs("Partycode").Value & _
                                " union all select v8 from tran2 where mastercode1=" & Rs("Partycode").Value & " "
                sqlstr = sqlstr & " and dated <= " & GetSqlDate8(CDate(ReportFilters(1)), 0, False) & ""
                sqlstr = sqlstr & "   ) as v"
                Dim Rs3 As New ADODB.Recordset

                Rs3 = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                While Rs3.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    clsbal = Rs3("opn").Value
                    Rs3.MoveNext()
                End While
                ' Amounts are shown as magnitudes. For sales this undoes any sign left over from
                ' the negated TaxAmt.
                If sersale10l < 0 Then sersale10l = sersale10l * -1
                If goodsale10l < 0 Then goodsale10l = goodsale10l * -1
                If saletot10l < 0 Then saletot10l = saletot10l * -1
                If opnbal < 0 Then opnbal = opnbal * -1
                ' The sign of the closing balance is kept only as a suffix: -2500 becomes 2500 Dr
                ' and 2500 becomes 2500 Cr. A zero balance is labelled Cr.
                If clsbal < 0 Then
                    clsbal = clsbal * -1
                    crdrt = " Dr"
                Else
                    crdrt = " Cr"
                End If
                ' The sales total comes from the two split sums, so a sale whose taxcattype is
                ' neither 0 nor 1 is left out of it.
                saletot10l = sersale10l + goodsale10l
                ' The threshold test uses the outer query's purchase and sales totals for the
                ' whole date range, not the split sums shown in the columns.
                If IsDBNull(Rs("puchamt").Value) = False Then
                    puchamt = Rs("puchamt").Value
                End If
                If IsDBNull(Rs("saleamt").Value) = False Then
                    saletot = Rs("saleamt").Value
                End If
                ' Each of the four amounts is compared on its own. Sales 80000, purchases 60000
                ' and balances 20000 keep the party in the combined row, while an opening balance
                ' of -150000, made 150000 above, gives it its own row.
                If saletot > 100000 Or puchamt > 100000 Or opnbal > 100000 Or clsbal > 100000 Then glamt10l = True
                If glamt10l = True Then
                    ' If the party has no PAN in Master1.T12, the PAN cell stays blank.
                    If IsDBNull(Rs("pan").Value) = False Then rowarray(0) = Rs("pan").Value
                    rowarray(1) = MasterData.MasterCode2Name(Rs("Partycode").Value)
                    rowarray(2) = FormatAmount(opnbal, 2)
                    ' Each footer entry is treated as 0 when blank, then its formatted text is
                    ' converted back with CDbl and added to. This depends on FormatAmount
                    ' producing text that CDbl can read.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + opnbal, 2)

                    rowarray(3) = FormatAmount(serpurchot, 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + serpurchot, 2)

                    rowarray(4) = FormatAmount(serpurchcap, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + serpurchcap, 2)

                    rowarray(5) = FormatAmount(goodpurchot, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + goodpurchot, 2)

                    rowarray(6) = FormatAmount(goodpurchcap, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + goodpurchcap, 2)

                    purchtot = serpurchot + serpurchcap + goodpurchot + goodpurchcap
                    rowarray(7) = FormatAmount(purchtot, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + purchtot, 2)

                    rowarray(8) = FormatAmount(sersale10l, 2)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + sersale10l, 2)

                    rowarray(9) = FormatAmount(goodsale10l, 2)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + goodsale10l, 2)

                    rowarray(10) = FormatAmount(saletot10l, 2)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + saletot10l, 2)


                    ' The cell shows the Dr or Cr suffix, but the footer adds only the magnitude,
                    ' so debit and credit balances are summed together.
                    rowarray(11) = FormatAmount(clsbal, 2) & crdrt
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                        Throw_Total_Footer(11) = 0
                    End If
                    Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + clsbal, 2)


                    newitem = New ListViewItem(rowarray)

                    ' Semicolon-separated tag holding a handler key, the party code and the three
                    ' filter values, ready for whatever acts on this row.
                    newitem.Tag = "Annaxure13_OnEnter1;" & Rs("partycode").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";"
                    MastList.Items.Add(newitem)
                Else
                    ' Parties under the threshold are added into the combined row's totals.
                    opnbal10l = opnbal10l + opnbal
                    ' Slnos counts the combined parties so that only the first code goes in
                    ' without a leading comma. For example, codes 101 and 205 give "101,205".
                    If Slnos = 0 Then
                        partycodes = Rs("partycode").Value
                    Else
                        partycodes = partycodes & "," & Rs("partycode").Value
                    End If

                    sersalesum = sersalesum + sersale10l
                    goodsalesum = goodsalesum + goodsale10l
                    serpurchot10l = serpurchot10l + serpurchot
                    serpurchcap10l = serpurchcap10l + serpurchcap
                    goodpurchot10l = goodpurchot10l + goodpurchot
                    goodpurchcap10l = goodpurchcap10l + goodpurchcap
                    ' Computed the same way as for a listed party, so the combined purchase total
                    ' equals the sum of the four purchase columns.
                    purchtot = serpurchot + serpurchcap + goodpurchot + goodpurchcap
                    purchtot10l = purchtot10l + purchtot
                    saletotsum = saletotsum + saletot10l
                    clsbal10l = clsbal10l + clsbal
                    Slnos = Slnos + 1
                End If
                Rs.MoveNext()
            End While
            ' The combined row is added even when no party fell under the threshold. In that case
            ' it shows zeros and its tag carries an empty code list.
            rowarray(0) = ""
            ' The threshold is printed through FormatAmount so that its format matches the amounts
            ' in the columns.
            rowarray(1) = "Party Sales/Purchase and Balances Under " & FormatAmount(100000, 2)
            rowarray(2) = FormatAmount(opnbal10l, 2)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + opnbal10l, 2)


            rowarray(3) = FormatAmount(serpurchot10l, 2)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                Throw_Total_Footer(3) = 0
            End If
            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + serpurchot10l, 2)

            rowarray(4) = FormatAmount(serpurchcap10l, 2)
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                Throw_Total_Footer(4) = 0
            End If
            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + serpurchcap10l, 2)

            rowarray(5) = FormatAmount(goodpurchot10l, 2)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                Throw_Total_Footer(5) = 0
            End If
            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + goodpurchot10l, 2)

            rowarray(6) = FormatAmount(goodpurchcap10l, 2)
            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                Throw_Total_Footer(6) = 0
            End If
            Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + goodpurchcap10l, 2)

            rowarray(7) = FormatAmount(purchtot10l, 2)
            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                Throw_Total_Footer(7) = 0
            End If
            Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + purchtot10l, 2)

            rowarray(8) = FormatAmount(sersalesum, 2)
            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                Throw_Total_Footer(8) = 0
            End If
            Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + sersalesum, 2)

            rowarray(9) = FormatAmount(goodsalesum, 2)
            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                Throw_Total_Footer(9) = 0
            End If
            Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + goodsalesum, 2)


            rowarray(10) = FormatAmount(saletotsum, 2)
            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                Throw_Total_Footer(10) = 0
            End If
            Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + saletotsum, 2)

            ' Unlike the party rows, the combined closing balance is a plain sum of magnitudes
            ' with no Dr or Cr suffix.
            rowarray(11) = FormatAmount(clsbal10l, 2)
            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                Throw_Total_Footer(11) = 0
            End If
            Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + clsbal10l, 2)

            newitem = New ListViewItem(rowarray)
            ' Same tag layout as the party rows, but with a different handler key and the
            ' comma-joined list of combined party codes.
            newitem.Tag = "Annaxure13_OnEnter2;" & partycodes & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";"
            MastList.Items.Add(newitem)
            ' Setting reportAbort at the end as well as at the top leaves the same flags after a
            ' normal finish and after a stop request.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
