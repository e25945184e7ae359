' Builds a cost-centre-wise trial balance for ledger accounts into a ListView and adds each amount
' column's total into Throw_Total_Footer. Accounts come from master1 rows of mastertype 2,
' narrowed by the account scope in ReportFilters(3). For each account, costcenterdetails supplies
' opening balances per cost centre and trancostcenter supplies period sums, both narrowed by the
' cost-centre scope in ReportFilters(0). An account with opening records yields up to one row per
' opening record, and an account without them yields at most one row covering all its movement in
' scope. Every amount follows one sign rule, negative for debit and positive for credit, and the
' closing figure is opening plus net movement.
Imports ADODB

Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by index: 0 is the cost-centre scope, 1 a cost-centre group name, 2 a
    ''' cost-centre name, 3 the account scope, 4 an account group, 5 an account name, 6 and 7 the
    ''' inclusive date range, 9 the split Dr/Cr layout, 10 the parent group column, and 11 whether
    ''' zero closings are kept. Throw_Total_Footer is added to in place, with one slot per list
    ''' column. When both layout options are on it needs slots up to index 7, and blank slots count
    ''' as zero.
    ''' </summary>
    Public Sub loadcostcentretrialdet(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One ListViewItem is built per output row and added to MastList straight away, so the
        ' variable is reused for every row.
        Dim li As ListViewItem


        ' mrs holds the account list for the whole run. sql first holds the account query and is
        ' then reused for each account's opening-balance query.
        Dim mrs As Recordset, sql As String
        ' These are Object, so the arithmetic on them is late-bound. Opnbal is the signed opening
        ' balance, totfig the signed closing balance, Figr one period sum, and ival the next free
        ' slot in des.
        Dim Opnbal, totfig, Figr, ival As Object
        ' rs1 holds the opening records of the current account. rs2 and sb are only used for an
        ' account that has no opening records.
        Dim rs2 As ADODB.Recordset, sb As String, rs1 As Recordset
        ' ro is the zero seed for the first period row when there are no opening records. tro is
        ' the net movement for the current opening record, and tot is the net movement for an
        ' account without opening records.
        Dim ro As Double, tro As Double, tot As Double

        ' rs4 and sb4 hold the period-sum query that is run once for each opening record,
        ' separately from rs2 and sb.
        Dim rs4 As ADODB.Recordset, sb4 As String
        Dim ro4 As Double

        ' ccrest holds an extra OR clause that only the first opening record of an account
        ' receives. lro4 and lro1 flag the first period row, and lro2 and lro3 carry the
        ' intermediate running sums.
        Dim lal As String, ccrest As String, lro1 As Double, lro2 As Double, lro3 As Double, lro4 As Double

        ' When RefreshReport is checked and a report has already been built, the list is left as
        ' it is and nothing is queried. The run is only flagged as finished, using the same two
        ' flags that are set at the end of a full build.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is set before the build starts, so the next call made with
            ' RefreshReport checked takes the short path above.
            ReportReload = True
            LableHading.Text = "Cost Center Wise Trial - Detailed"
            ' Both the rows and the columns are cleared, because the column set depends on
            ' ReportFilters(9) and (10) and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The header labels, footer labels and footer array are handed to
            ' Lbl_Visible_With_Text before any row is added. The totals below are then added on
            ' top of whatever the array holds after that call.
            Call StockValuationReport.Lbl_Visible_With_Text(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The Account column is subitem 0, so it matches des(0). Every later column matches
            ' the des slot that ival points at when that column is filled.
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            ' When the Parent Group column is added it takes des(1), and every amount column moves
            ' one slot to the right. The fill code mirrors this by advancing ival after writing
            ' the group name.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Parent Group", 200, HorizontalAlignment.Left)

            End If
            ' In the split layout each figure gets a Dr column and a Cr column. These six headers
            ' must stay in the same order as the six amount slots filled for each row: opening Dr,
            ' opening Cr, debit, credit, closing Dr, closing Cr.
            If ReportFilters(9) = "Y" Then

                MastList.Columns.Add("Opening Bal.(Dr.)", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Opening Bal.(Cr.)", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Debit", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Closing Bal.(Dr.)", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Closing Bal.(Cr.)", 150, HorizontalAlignment.Right)

            Else
                ' In the four-column layout the opening and closing cells carry a " Dr" or " Cr"
                ' suffix instead of separate columns. Debit and Credit still have their own
                ' columns.
                MastList.Columns.Add("Opening Bal.", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Debit", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Closing Bal.", 200, HorizontalAlignment.Right)
            End If

            ' Details view is needed for the columns and subitems to show as a grid at all.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The report key "costcentretrialdet" and the list are passed to get_liststatus only
            ' after every column exists, so it sees the final column set for this layout.
            Call StockValuationReport.get_liststatus("costcentretrialdet", MastList)


            ' The company date setting picks the format of the period header: DateToString when it
            ' equals DateFormatTag, otherwise a fixed day-month-year pattern. ReportFilters(6) and
            ' (7) must convert with CDate in the second case.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header4.Text = "From : " & DateToString(ReportFilters(6)) & " To : " & DateToString(ReportFilters(7))
            Else
                Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' This default text stays unless ReportFilters(0) holds one of the two narrower scope
            ' names tested below.
            Lbl_Header5.Text = "All Cost Centres"
            If ReportFilters(0) = "One Cost Centre" Then
                Lbl_Header5.Text = "Cost Centre Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "Group of Cost Centres" Then
                Lbl_Header5.Text = "Cost Centre Group : " & ReportFilters(1)
            End If
            ' des has eleven slots, indexes 0 to 10. A row fills at most index 7: the account, the
            ' group and six amounts.
            Dim des(10) As String
            mrs = New ADODB.Recordset
            ' The parent group name comes from a correlated subquery on master1. The v67 code is
            ' fetched only so that it can be turned into a name for the row tags.
            sql = "select code,name,(select name from master1 where code=m.parentgrp) as grpname,v67 from master1 as m where m.mastertype=2"
            ' Scope "ONE" matches the account by name or by alias. Single quotes are doubled so
            ' that a name such as Dealer's Account becomes 'Dealer''s Account' and stays inside
            ' the literal.
            If ReportFilters(3) = "ONE" Then
                sql = sql & "  and  (m.name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or m.alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')"
            ElseIf ReportFilters(3) = "GROUP" Then
                ' The text returned by mlavel for ReportFilters(4) is spliced directly in front of
                ' " -1 ) )". The in-list is therefore only well formed with what mlavel returns,
                ' and the trailing -1 is the last list entry.
                sql = sql & " and m.parentgrp in (" & StockValuationReport.mlavel(ReportFilters(4), False) & " -1 ) )"
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' Scope "SELECTED" inserts TempSelectedAccount unquoted into the in-list against
                ' mcode. Any other value of ReportFilters(3) applies no account filter, so every
                ' mastertype 2 account is listed.
                sql = sql & " and m.mcode in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ") "
            End If
            ' The recordset returned here replaces the empty one created above, so only the
            ' returned object is walked.
            mrs = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql, 1)

            ' Each pass handles one account, and the pass finishes with mrs.MoveNext at the end of
            ' the loop body.
            Do While mrs.EOF = False

                ' Opnbal is cleared per account, so an account without opening records starts from
                ' zero.
                Opnbal = 0
                If ReportFilters(0) = "ALL Cost Centres" Then
                    ' With every cost centre in scope, all opening records of this account are
                    ' read, and cccode is included so that each record's movements can be matched
                    ' by cost centre below.
                    sql = "select mastercode2 as code,(select name from master1 as m where m.code=costcenterdetails.mastercode2) as nm," & _
                        "(select name from master1 as m where m.code=costcenterdetails.mastercode) as Inm," & _
                        "(select name from master1 as mt where mt.code in(select parentgrp from master1 as m where m.code=mastercode2)) as grpname," & _
                        "amount as opnbal,drcr,mastercode as cccode from costcenterdetails where  mastercode2=" & mrs.Fields("code").Value & ""

                ElseIf ReportFilters(0) = "One Cost Centre" Then
                    ' With one cost centre, the opening record is limited to the code that
                    ' MasterName2Code returns for ReportFilters(2). No cccode column is selected,
                    ' because the period query for this scope does not use it.
                    sql = "select mastercode2 as code,(select name from master1 as m where m.code=costcenterdetails.mastercode2) as nm," & _
                    "(select name from master1 as m where m.code=costcenterdetails.mastercode) as Inm," & _
                                 "(select name from master1 as mt where mt.code in(select parentgrp from master1 as m where m.code=mastercode2)) as grpname," & _
                          "amount as opnbal,drcr from costcenterdetails where mastercode= " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 4, 0) & " and mastercode2=" & mrs.Fields("code").Value & ""

                Else

                    If ReportFilters(0) = "Group of Cost Centres" Then
                        ' For a group of cost centres, only direct children whose parentgrp equals
                        ' the group's code match. Cost centres under a subgroup are not reached by
                        ' this clause.
                        sql = "select mastercode2 as code,(select name from master1 as m where m.code=costcenterdetails.mastercode2) as nm," & _
                            "(select name from master1 as m where m.code=costcenterdetails.mastercode) as Inm," & _
                            "(select name from master1 as mt where mt.code in(select parentgrp from master1 as m where m.code=mastercode2)) as grpname," & _
                            "amount as opnbal,drcr,mastercode as cccode from costcenterdetails " & _
                           "where mastercode in(select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 3, 0) & ") and mastercode2=" & mrs.Fields("code").Value & ""


                    End If
                End If

                ' Every row returned shares the same mastercode2, so this ordering does not fix
                ' the order of the opening records. The database therefore decides which record
                ' comes first and receives the ccrest clause.
                sql = sql & " order by mastercode2"

                rs1 = New ADODB.Recordset
                rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql, 1)

                ' The presence of opening records decides the shape of the output: one row per
                ' opening record here, or a single row for the whole account in the Else branch.
                If rs1.RecordCount > 0 Then
                    ' ccrest picks out movements posted to cost centres that have no opening
                    ' record for this account. For account code 25 it reads " or mastercode2 not
                    ' in (select mastercode from costcenterdetails where mastercode2=25)".
                    ccrest = " or mastercode2 not in (select mastercode from costcenterdetails where mastercode2=" & mrs.Fields("code").Value & ")"
                    Do While rs1.EOF = False

                        ' A null amount counts as a zero opening balance.
                        If IsDBNull(rs1.Fields("opnbal").Value) Then
                            Opnbal = 0
                        Else
                            ' A drcr value of 1 marks a debit opening, which is stored as a
                            ' negative number. A null or any other drcr value keeps the amount
                            ' positive as a credit. For example, 500 with drcr 1 becomes -500.
                            If Not IsDBNull(rs1.Fields("drcr").Value) AndAlso rs1.Fields("drcr").Value = 1 Then
                                Opnbal = rs1.Fields("opnbal").Value * -1
                            Else
                                Opnbal = rs1.Fields("opnbal").Value
                            End If
                        End If
                        ' The movement accumulators and the first-row flag are reset for each
                        ' opening record, so one record's movement never carries into the next
                        ' record's row.
                        ro4 = 0 : totfig = 0 : tro = 0 : lro4 = 0 : lro2 = 0

                        ' Period values are summed per account and cost centre, so each rs4 row is
                        ' the movement of one cost centre.
                        sb4 = "SELECT mastercode1,mastercode2,sum(value1) as amount from trancostcenter"
                        ' Both date bounds are inclusive and use the same ReportFilters(6) and (7)
                        ' as the header and the row tags.
                        sb4 = sb4 & " where " & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & " "
                        ' The period sum is filtered by the account and by the cost centre of the
                        ' current opening record, so each row carries only that cost centre's
                        ' movement. The first record also carries the movement in cost centres
                        ' where the account has no opening record.
                        If ReportFilters(0) = "ALL Cost Centres" Then
                            ' The clause is either this record's cost centre or any cost centre
                            ' without an opening record. Because ccrest is cleared below, only the
                            ' first record also takes in those other cost centres.
                            sb4 = sb4 & " and mastercode1 = " & mrs.Fields("code").Value & " and (mastercode2 = " & rs1.Fields("cccode").Value & ccrest & ")  group by mastercode1,mastercode2"

                        ElseIf ReportFilters(0) = "One Cost Centre" Then
                            ' With one cost centre, neither cccode nor ccrest is used. Each
                            ' opening record reads the movement of that single cost centre.
                            sb4 = sb4 & " and mastercode1 = " & mrs.Fields("code").Value & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 4, 0) & " group by mastercode1,mastercode2"

                        Else
                            If ReportFilters(0) = "Group of Cost Centres" Then

                                ' The group limit and the per-record cost-centre clause are both
                                ' applied, so the extra movements added by ccrest are still
                                ' limited to cost centres in the group.
                                sb4 = sb4 & " and mastercode1 = " & mrs.Fields("code").Value & " and mastercode2 in(select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 3, 0) & ") and (mastercode2 = " & rs1.Fields("cccode").Value & ccrest & ") group by mastercode1,mastercode2"

                            End If
                        End If
                        ' Clearing ccrest after the first query stops the movements of cost
                        ' centres without opening records from being counted again on later rows.
                        ccrest = ""
                        rs4 = New ADODB.Recordset
                        rs4 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sb4, 1)
                        lal = ""
                        ' The progress counter restarts for every period query, so the bar tracks
                        ' only the rows of the current query and refills for each record.
                        ProgressCounter = 1
                        While rs4.EOF = False
                            ' An abort set during the run leaves the method at once. Rows already
                            ' added stay in the list, and the end-of-run steps below (flags and
                            ' hiding the bar) are skipped.
                            If StockValuationReport.ReportOptions.reportAbort = True Then
                                Exit Sub
                            End If
                            ' The bar is set from the share of rows processed. With three rows the
                            ' values are 33, 67 and 100 after conversion to the integer Value.
                            PrgressBar.Value = (ProgressCounter / rs4.RecordCount) * 100
                            ProgressCounter = ProgressCounter + 1

                            ' A null sum counts as zero movement.
                            If IsDBNull(rs4.Fields("amount").Value) Then
                                Figr = 0
                            Else
                                ' The value added to the running total is what FormatAmount
                                ' returns for the sum at the currency's decimal places, not the
                                ' raw field value.
                                Figr = NumberToWords.FormatAmount(rs4.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If

                            ' The first row seeds tro from ro4, which is zero, and later rows add
                            ' to tro. For example, rows of -200 and 50 give tro = -200 and then
                            ' -150, a net debit movement of 150.
                            If lro4 = 0 Then
                                tro = ro4 + Figr
                                lro4 = 1
                            Else
                                lro2 = tro + Figr
                                tro = lro2
                            End If
                            rs4.MoveNext()
                        End While

                        ' Slots 0 to 9 are blanked so that text from the previous row cannot
                        ' appear in a column that this row leaves empty. Slot 10 is never written.
                        des(0) = "" : des(1) = "" : des(2) = "" : des(3) = "" : des(4) = "" : des(5) = ""
                        des(6) = "" : des(7) = "" : des(8) = "" : des(9) = ""
                        ' Amount slots start at 1, right after the account name in des(0).
                        ival = 1
                        ' The closing figure is the signed opening plus the net movement. For
                        ' example, -500 + -150 = -650, a 650 debit closing.
                        totfig = Opnbal + tro
                        ' When ReportFilters(11) is "N", rows with a zero closing are dropped. Any
                        ' other value keeps every row, which is handled by the Else branch further
                        ' down.
                        If ReportFilters(11) = "N" Then
                            ' Only the closing figure is tested, so an opening of 100 cancelled by
                            ' a movement of -100 is dropped even though there was activity in the
                            ' period.
                            If totfig <> 0 Then
                                des(0) = mrs.Fields("name").Value
                                ' The group name goes into slot 1 and moves every amount one slot
                                ' right, matching the optional column added earlier.
                                If ReportFilters(10) = "Y" Then
                                    des(ival) = mrs.Fields("grpname").Value
                                    ival = ival + 1
                                End If

                                ' The split layout writes six amount slots in column order. Each
                                ' slot always gets either a figure or a formatted zero, so the
                                ' columns never shift.
                                If ReportFilters(9) = "Y" Then
                                    ' A negative opening is a debit and is shown as a positive
                                    ' figure in the opening Dr column.
                                    If Opnbal < 0 Then
                                        des(ival) = NumberToWords.FormatAmount(Opnbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ' A blank footer slot is seeded with 0 so that the
                                        ' late-bound addition below has a number to add to. Footer
                                        ' slot numbers equal des slot numbers, so each total lines
                                        ' up under its column.
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        ' The footer running total is always formatted to two
                                        ' decimal places, while this cell uses the currency's
                                        ' decimal setting.
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)

                                        ival = ival + 1
                                    Else
                                        ' A formatted zero keeps the opening Dr column filled. The
                                        ' footer slot is still seeded, so it exists even when
                                        ' every row adds zero to it.
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If
                                    ' A positive opening is a credit and fills the opening Cr
                                    ' column. A zero opening puts zero in both the Dr and Cr
                                    ' columns.
                                    If Opnbal > 0 Then
                                        des(ival) = NumberToWords.FormatAmount(Opnbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)

                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)

                                        ival = ival + 1
                                    End If


                                    ' tro is a net figure, so only one of Debit and Credit can be
                                    ' non-zero on a row. For example, -150 shows 150 under Debit
                                    ' and zero under Credit.
                                    If tro < 0 Then
                                        ' The debit and credit cells use a fixed two decimal
                                        ' places, unlike the opening and closing cells, which
                                        ' follow the currency setting.
                                        des(ival) = NumberToWords.FormatAmount(tro * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro * -1), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If


                                    ' A positive net movement fills the Credit column.
                                    If tro > 0 Then
                                        des(ival) = NumberToWords.FormatAmount(tro, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro), 2)

                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If

                                    ' A negative closing shows as a positive figure in the closing
                                    ' Dr column. With the example above, -650 appears as 650.
                                    If totfig < 0 Then
                                        des(ival) = NumberToWords.FormatAmount(totfig * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If


                                    ' A positive closing fills the closing Cr column. A zero
                                    ' closing can only reach this point through the show-all
                                    ' branch, because the zero test above filters it out here.
                                    If totfig > 0 Then
                                        des(ival) = NumberToWords.FormatAmount(totfig, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If
                                Else
                                    ' In the four-column layout the side is given by a suffix. A
                                    ' zero opening takes the " Cr" branch because the test is
                                    ' strictly less than zero.
                                    If Opnbal < 0 Then
                                        des(ival) = NumberToWords.FormatAmount((Opnbal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        ' The footer adds the magnitude whichever side the opening
                                        ' is on, so a 500 Dr opening and a 300 Cr opening make 800
                                        ' in this total.
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount((Opnbal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)
                                        ival = ival + 1
                                    End If

                                    ' The four-column layout still splits the net movement into
                                    ' separate Debit and Credit cells, in the same order as the
                                    ' headers.
                                    If tro < 0 Then
                                        des(ival) = NumberToWords.FormatAmount(tro * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro * -1), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If


                                    If tro > 0 Then
                                        des(ival) = NumberToWords.FormatAmount(tro, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro), 2)

                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount(0, 2)
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                        ival = ival + 1
                                    End If

                                    ' A negative closing gets the " Dr" suffix with its sign
                                    ' removed. Zero and positive closings get " Cr".
                                    If totfig < 0 Then
                                        des(ival) = NumberToWords.FormatAmount((totfig * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                        ival = ival + 1
                                    Else
                                        des(ival) = NumberToWords.FormatAmount((totfig), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                        If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                            Throw_Total_Footer(ival) = 0
                                        End If
                                        Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                        ival = ival + 1
                                    End If
                                End If

                                ' The ListViewItem constructor turns every des entry into a
                                ' subitem, so the empty trailing slots become blank cells beyond
                                ' the visible columns.
                                li = New ListViewItem(des)
                                ' The tag is a semicolon-separated record: "costcentreledger", the
                                ' name for the account's v67 code, "ONE", an empty field, the
                                ' account name, the start date and the end date. Its field
                                ' positions must stay as they are for anything that splits it.
                                li.Tag = "costcentreledger" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("v67").Value) & ";" & "ONE" & ";" & _
                                "" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("code").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"

                                ' Rows are added in the order of the accounts and the opening
                                ' records, and the list is never sorted here.
                                MastList.Items.Add(li)

                            End If
                        Else
                            ' This show-all branch writes the same slots as above without the
                            ' zero-closing test, so every opening record produces a row.
                            des(0) = mrs.Fields("name").Value
                            If ReportFilters(10) = "Y" Then
                                des(ival) = mrs.Fields("grpname").Value
                                ival = ival + 1
                            End If

                            ' The split-layout fill in this branch follows the same column order
                            ' as the filtered branch, so both branches put the same figures in the
                            ' same columns.
                            If ReportFilters(9) = "Y" Then
                                ' A debit opening, stored as a negative number, fills the opening
                                ' Dr column in the show-all branch too.
                                If Opnbal < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(Opnbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If
                                If Opnbal > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(Opnbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                ' Here too the net movement for this opening record fills exactly
                                ' one of Debit and Credit, and the other column gets zero.
                                If tro < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tro * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                If tro > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tro, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                ' The closing Dr and Cr pair in this branch is filled from the
                                ' same totfig = Opnbal + tro computed before the zero test.
                                If totfig < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(totfig * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                If totfig > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(totfig, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If
                            Else
                                ' This is the four-column show-all fill. The suffixes and the
                                ' footer magnitudes work as in the filtered four-column branch.
                                If Opnbal < 0 Then
                                    des(ival) = NumberToWords.FormatAmount((Opnbal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount((Opnbal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)
                                    ival = ival + 1
                                End If

                                If tro < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tro * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                If tro > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tro, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tro), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If

                                ' A negative closing again gets " Dr", and a zero or positive
                                ' closing gets " Cr".
                                If totfig < 0 Then
                                    des(ival) = NumberToWords.FormatAmount((totfig * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount((totfig), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                    ival = ival + 1
                                End If
                            End If

                            ' The row is built from des exactly as in the filtered branch.
                            li = New ListViewItem(des)
                            ' The show-all tag has the same seven fields as the filtered tag for
                            ' opening records.
                            li.Tag = "costcentreledger" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("v67").Value) & ";" & "ONE" & ";" & _
                            "" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("code").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"

                            MastList.Items.Add(li)

                        End If
                        ' The loop moves to the next opening record. ccrest is already empty, so
                        ' later records count only their own cost centre's movement.
                        rs1.MoveNext()

                    Loop

                Else

                    ' With no opening records the opening balance is zero, and all movement in
                    ' scope is summed into tot.
                    Opnbal = 0
                    ro = 0
                    totfig = 0
                    ' tot and its first-row flag start at zero for this account.
                    tot = 0 : lro1 = 0 : lro3 = 0

                    ' This is the same period query as the one built for opening records, with the
                    ' same scope filters but no per-record cost-centre filter.
                    sb = "SELECT mastercode1,mastercode2,sum(value1) as amount from trancostcenter"
                    ' The same inclusive date bounds are used here as in the per-record query.
                    sb = sb & " where " & " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(6)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(7)), 0, False) & " "
                    If ReportFilters(0) = "ALL Cost Centres" Then
                        ' With every cost centre in scope, all of the account's movements fall
                        ' into one sum, spread over one row per cost centre in the result.
                        sb = sb & " and mastercode1 = " & mrs.Fields("code").Value & "  group by mastercode1,mastercode2"


                    ElseIf ReportFilters(0) = "One Cost Centre" Then
                        ' With one cost centre, only that cost centre's movements for the account
                        ' are summed.
                        sb = sb & " and mastercode1 = " & mrs.Fields("code").Value & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 4, 0) & " group by mastercode1,mastercode2"

                    Else
                        If ReportFilters(0) = "Group of Cost Centres" Then
                            ' For a group, only cost centres directly under the group's code are
                            ' summed, with no per-record clause because there are no opening
                            ' records.
                            sb = sb & " and mastercode1 = " & mrs.Fields("code").Value & " and mastercode2 in(select code from master1 as m1 where m1.parentgrp=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 3, 0) & ") group by mastercode1,mastercode2"

                        End If
                    End If
                    rs2 = New ADODB.Recordset
                    ' The returned recordset replaces the empty one created on the line above.
                    rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sb, 1)
                    lal = ""
                    ' The bar restarts for this account's movement rows.
                    ProgressCounter = 1
                    While rs2.EOF = False
                        ' An abort here also returns at once and leaves this account without a
                        ' row.
                        If StockValuationReport.ReportOptions.reportAbort = True Then
                            Exit Sub
                        End If
                        ' The progress value is the share of the cost-centre sums processed so
                        ' far.
                        PrgressBar.Value = (ProgressCounter / rs2.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1

                        ' A null sum counts as zero movement.
                        If IsDBNull(rs2.Fields("amount").Value) Then
                            Figr = 0
                        Else
                            ' As in the other loop, the value added to tot is what FormatAmount
                            ' returns at the currency's decimal places.
                            Figr = NumberToWords.FormatAmount(rs2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' The first row seeds tot from ro, which is zero, and later rows add to
                        ' it. For example, sums of 300 and -120 give a net credit movement of 180.
                        If lro1 = 0 Then
                            tot = ro + Figr
                            lro1 = 1
                        Else
                            lro3 = tot + Figr
                            tot = lro3
                        End If

                        rs2.MoveNext()
                    End While

                    ' The slots are cleared before this account's row is built.
                    des(0) = "" : des(1) = "" : des(2) = "" : des(3) = "" : des(4) = "" : des(5) = ""
                    des(6) = "" : des(7) = "" : des(8) = "" : des(9) = ""
                    ival = 1
                    ' With no opening balance the closing equals the net movement, so 180 in the
                    ' example above becomes a 180 credit closing.
                    totfig = Opnbal + tot
                    ' Zero-closing rows are dropped under the same ReportFilters(11) rule as for
                    ' accounts with opening records.
                    If ReportFilters(11) = "N" Then
                        ' An account with no opening records and no movements has a zero closing,
                        ' so it is dropped here.
                        If totfig <> 0 Then
                            des(0) = mrs.Fields("name").Value
                            ' The optional group name in slot 1 shifts the amounts right, as in
                            ' the other branches.
                            If ReportFilters(10) = "Y" Then
                                des(ival) = mrs.Fields("grpname").Value
                                ival = ival + 1
                            End If

                            ' With no opening records, both opening columns always receive a
                            ' formatted zero in this layout.
                            If ReportFilters(9) = "Y" Then
                                ' Opnbal is always zero on this path, so the Else side runs and
                                ' writes zero.
                                If Opnbal < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(Opnbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If
                                If Opnbal > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(Opnbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If

                                ' A negative tot fills Debit, and a positive tot fills Credit
                                ' below.
                                If tot < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tot * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                ' A positive net movement fills Credit, and Debit has already been
                                ' given zero.
                                If tot > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tot, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If

                                ' The closing here equals tot, so the closing columns repeat the
                                ' movement on the same side.
                                If totfig < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(totfig * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                ' A positive closing fills closing Cr.
                                If totfig > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(totfig, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If
                            Else
                                ' In the four-column layout the zero opening shows with the " Cr"
                                ' suffix because zero is not less than zero.
                                If Opnbal < 0 Then
                                    des(ival) = NumberToWords.FormatAmount((Opnbal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount((Opnbal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)
                                    ival = ival + 1
                                End If

                                ' In the four-column layout the net movement still goes to exactly
                                ' one of Debit and Credit.
                                If tot < 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tot * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If


                                If tot > 0 Then
                                    des(ival) = NumberToWords.FormatAmount(tot, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot), 2)

                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount(0, 2)
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                    ival = ival + 1
                                End If

                                ' The closing suffix follows the sign of tot, because the opening
                                ' is zero.
                                If totfig < 0 Then
                                    des(ival) = NumberToWords.FormatAmount((totfig * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                    ival = ival + 1
                                Else
                                    des(ival) = NumberToWords.FormatAmount((totfig), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                    If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                        Throw_Total_Footer(ival) = 0
                                    End If
                                    Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                    ival = ival + 1
                                End If
                            End If

                            ' The row is built from the filled slots.
                            li = New ListViewItem(des)
                            ' Unlike the other tags, this one puts ReportFilters(0) in the second
                            ' field and appends ReportFilters(1) and (2). For example, it reads
                            ' "costcentreledger;One Cost Centre;ONE;;<account
                            ' name>;<from>;<to>;<group>;<cost centre>;".
                            li.Tag = "costcentreledger" & ";" & ReportFilters(0) & ";" & "ONE" & ";" & _
                            "" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("code").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & _
                            ReportFilters(1) & ";" & ReportFilters(2) & ";"

                            ' The row is added under the account's position in the account order.
                            MastList.Items.Add(li)

                        End If
                    Else
                        ' In the show-all branch for an account without opening records, a row is
                        ' always produced, even with no movement at all.
                        des(0) = mrs.Fields("name").Value
                        If ReportFilters(10) = "Y" Then
                            des(ival) = mrs.Fields("grpname").Value
                            ival = ival + 1
                        End If

                        ' The split-layout fill is the same as in the filtered branch for this
                        ' path.
                        If ReportFilters(9) = "Y" Then
                            If Opnbal < 0 Then
                                des(ival) = NumberToWords.FormatAmount(Opnbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)

                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If
                            If Opnbal > 0 Then
                                des(ival) = NumberToWords.FormatAmount(Opnbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)

                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If

                            ' The net movement for the whole account goes to Debit when negative.
                            If tot < 0 Then
                                des(ival) = NumberToWords.FormatAmount(tot * -1, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot * -1), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If


                            ' Otherwise it goes to Credit.
                            If tot > 0 Then
                                des(ival) = NumberToWords.FormatAmount(tot, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot), 2)

                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If

                            ' The closing columns follow tot, because the opening is zero.
                            If totfig < 0 Then
                                des(ival) = NumberToWords.FormatAmount(totfig * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If


                            If totfig > 0 Then
                                des(ival) = NumberToWords.FormatAmount(totfig, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If
                        Else
                            ' In the four-column layout a zero opening is shown with the " Cr"
                            ' suffix.
                            If Opnbal < 0 Then
                                des(ival) = NumberToWords.FormatAmount((Opnbal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal * -1), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount((Opnbal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (Opnbal), 2)
                                ival = ival + 1
                            End If

                            If tot < 0 Then
                                des(ival) = NumberToWords.FormatAmount(tot * -1, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot * -1), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If


                            If tot > 0 Then
                                des(ival) = NumberToWords.FormatAmount(tot, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (tot), 2)

                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount(0, 2)
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (0), 2)
                                ival = ival + 1
                            End If

                            ' The closing suffix depends only on the sign of tot.
                            If totfig < 0 Then
                                des(ival) = NumberToWords.FormatAmount((totfig * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig * -1), 2)
                                ival = ival + 1
                            Else
                                des(ival) = NumberToWords.FormatAmount((totfig), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                                If Len(Trim(Throw_Total_Footer(ival))) = 0 Then
                                    Throw_Total_Footer(ival) = 0
                                End If
                                Throw_Total_Footer(ival) = NumberToWords.FormatAmount(Throw_Total_Footer(ival) + (totfig), 2)
                                ival = ival + 1
                            End If
                        End If

                        ' The row is built from des.
                        li = New ListViewItem(des)
                        ' This show-all tag uses the seven-field form with the v67 name, not the
                        ' nine-field form from the filtered branch above.
                        li.Tag = "costcentreledger" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("v67").Value) & ";" & "ONE" & ";" & _
                        "" & ";" & AppGlobals.MasterData.MasterCode2Name(mrs.Fields("code").Value) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"

                        MastList.Items.Add(li)

                    End If

                End If

                ' The loop moves to the next account. Each account's rows are added before the
                ' next account's queries run.
                mrs.MoveNext()
            Loop
            ' Setting these flags marks the run as finished, exactly as the short refresh path
            ' does. Because reportAbort stays True afterwards, a later rebuild only gets past the
            ' first movement row if the flag has been set back to False before that call.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True


            ' The bar is hidden only here and on the short path. An abort leaves it visible.
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the finished list and the hidden bar before
            ' control returns.
            Application.DoEvents()

        End If
    End Sub

End Class
