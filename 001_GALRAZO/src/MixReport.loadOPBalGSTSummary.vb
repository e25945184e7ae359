' Builds an opening-balance summary of GST tax groups in a four-column ListView. Each group is the
' master1 rows under parentgrp 118 with one v25 code, and each runs one query for the group total
' and one for its ledger rows. When the report start in ReportFilters(0) equals the books-from
' date, only master1 v12 balances are read; otherwise tran2 v8 amounts dated before that start are
' added. Group totals build up in Throw_Total_Footer(1) and signed ledger amounts in
' Throw_Total_Footer(3), and both get Cr./Dr. text at the end. The ReportReload flag and the
' shared AppGlobals.reportAbort flag decide whether the work runs or stops early, and the normal
' and early paths both end at ExitReport.
Imports ADODB
Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports GALRAZO.CommonModule
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters(0) must be a date string that CDate can convert and that can be compared as
    ''' text with a "dd-MM-yyyy" date. Throw_Total_Footer needs at least four slots because indexes
    ''' 1 and 3 are read and written. ReportReload is ByRef so the caller sees the flag this method
    ''' sets.
    ''' </summary>
    Public Sub loadOPBalGSTSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every query below goes through this shared executor, and each call returns a new ADODB
        ' Recordset that replaces ReportTable.
        Dim db_Connection As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' Read once. Only its EnableCess and EnableAddCess flags are used, each OR-ed with the
        ' matching AppGlobals flag to decide whether the cess groups appear.
        Dim ComPanyPre_IndexDesc As ConfigurationInfo.udtGSTInfoConfiguration = AppGlobals.GstInfoSettings
        ' Once a call has set ReportReload to True, a later call with the refresh box checked
        ' skips straight to the exit without touching the list. The caller has to set ReportReload
        ' back to False to force a rebuild while the box is checked; with the box unchecked the
        ' report always reloads.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Same cleanup as ExitReport performs, done before jumping there so the progress bar
            ' is hidden even on this early path.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents() : GoTo ExitReport
        End If
        ' Set before any query runs, so even a run that is later aborted counts as loaded for the
        ' guard above.
        ReportReload = True

        LableHading.Text = "Opening Balance Summary"
        ' Items and columns are both cleared so a rerun rebuilds the grid rather than appending to
        ' the old one.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        ' Called before any total is added. The sums below start from whatever
        ' Throw_Total_Footer(1) and (3) hold after this call, with a blank slot treated as 0.
        Call load_FooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The left pair of columns holds the group name and group total; the right pair holds each
        ' ledger name and its own balance, so a group's first row carries both halves.
        MastList.Columns.Add("Tax Type", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Balance", 300, HorizontalAlignment.Right)
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Balance", 300, HorizontalAlignment.Right)
        ' Details view is needed for the added columns and their headers to show.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        ' ReportCol is a reused row buffer; only indexes 0 to 3 are filled, matching the four
        ' columns.
        Dim ReportCol(5) As String, AllLvw As ListViewItem
        ' One running total per tax group. Each stays 0 when its query yields NULL or when its
        ' group is skipped.
        Dim SQLquery As String = "", OPBal_IGST As Double = 0, OPBal_CGST As Double = 0, OPBal_SGST As Double = 0, OPBal_Cess As Double = 0, OPBal_ACess As Double = 0, OPBal_Total As Double = 0
        Dim ReportTable As New ADODB.Recordset
        ' da and db are only scratch pieces used to join the date filter onto the query text.
        Dim da As String, db As String
        '--------OP_IGST -----------
        If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
            '-----------OPBal --------------
            SQLquery = " select sum(v12*-1) as OpnIGST from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0 "
        Else
            '-----------master1 Opening Balance + Tran2 Total Balance ---------------
            SQLquery = "select sum(opnLedger*-1) as OpnIGST from ( select sum(v12) as opnLedger from master1 where code in (select code from master1 where v25=0 and parentgrp=118) "
            ' UNION ALL stacks the master1 opening sum and the tran2 v8 sum as two rows in v, and
            ' the outer sum adds and negates them. Example: v12 totals -1000 and earlier tran2
            ' amounts total -250, so OpnIGST is 1250 and shows as 1250 Cr.
            SQLquery = SQLquery & " union all select sum(v8) from tran2 where mastercode1 in (select code from master1 where v25=0 and parentgrp=118) "
            ' The " and dated < " condition lands after the tran2 branch's WHERE, so it limits
            ' only tran2 rows to those dated before the report start; master1 balances are never
            ' date-filtered.
            da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & ""
            SQLquery = SQLquery & "  )  as v"
        End If
        ' An aggregate without GROUP BY returns one row even when no ledger matches, so the usual
        ' empty case is a NULL OpnIGST, which leaves OPBal_IGST at 0.
        ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
        If ReportTable.RecordCount > 0 Then
            If Not IsDBNull(ReportTable.Fields("OpnIGST").Value) Then OPBal_IGST = ReportTable.Fields("OpnIGST").Value
            ' A net debit group total is shown as zero Cr. rather than as Dr., while ledger rows
            ' keep their sign. So the footers can differ: ledgers at 800 Cr. and 1000 Dr. give a
            ' group cell of 0 Cr. but a ledger footer of 200 Dr.
            If OPBal_IGST < 0 Then OPBal_IGST = 0
            ' Row cells use the configured currency decimal places, while the footer sums pass 2,
            ' so the two can show different precision.
            ReportCol(0) = "IGST" : ReportCol(1) = FormatAmount(OPBal_IGST, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
            ' Footer slots are strings and CDbl throws on an empty one, so a blank slot is set to
            ' 0 first; the running sum is then stored back as formatted text.
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            ' Throw_Total_Footer(1) collects the clamped totals of every group shown, from IGST
            ' through ACESS.
            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + OPBal_IGST, 2)

            ' Ledger cells start empty, so the first ledger row only shows what the detail query
            ' returns.
            ReportCol(2) = "" : ReportCol(3) = ""
            '------------List OP BAL IN Ledger--------------
            If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                '-----------OPBal --------------
                SQLquery = " select v12 * -1 as OpnIGST1  , name as name1 from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=0 "
            Else
                '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                SQLquery = "select opnLedger *-1 as OpnIGST1 , name1 from ( select v12 as opnLedger , name as name1 from master1 where code in (select code from master1 where v25=0 and parentgrp=118) "
                ' Here each tran2 row stays a separate row in v and is not summed per ledger. A
                ' ledger with an opening balance and three earlier entries lists four times under
                ' its name, which the correlated subquery looks up in master1 by mastercode1.
                SQLquery = SQLquery & " union all select v8 as opnLedger , (select name from master1 where code = tran2.mastercode1) as name1 from tran2 where mastercode1 in (select code from master1 where v25=0 and parentgrp=118) "
                ' Same date filter as the total query, again applied only to the tran2 part.
                da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & ""
                SQLquery = SQLquery & "  )  as v"
            End If
            ' If this detail query returns no rows, the group total has already gone into
            ' Throw_Total_Footer(1), but no list row is added for the group, not even its blank
            ' separator.
            ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
            If ReportTable.RecordCount > 0 Then
                Do While ReportTable.EOF = False
                    ' Checked on each row; when the shared flag is True the method jumps to the
                    ' exit, leaving the list partly filled and both footer slots as bare numbers
                    ' without the Cr./Dr. text added at the end.
                    If AppGlobals.reportAbort = True Then GoTo ExitReport
                    ' A NULL name leaves column 2 blank, because the buffer was cleared after the
                    ' previous row.
                    If Not IsDBNull(ReportTable.Fields("name1").Value) Then ReportCol(2) = ReportTable.Fields("name1").Value
                    If Not IsDBNull(ReportTable.Fields("OpnIGST1").Value) Then
                        ' Amounts were negated in SQL, so a stored negative shows as a positive
                        ' Cr. and a stored positive as Dr. with its sign removed. Example: stored
                        ' 300 becomes -300 and shows as 300 Dr.
                        If ReportTable.Fields("OpnIGST1").Value >= 0 Then
                            ReportCol(3) = FormatAmount(ReportTable.Fields("OpnIGST1").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        ElseIf ReportTable.Fields("OpnIGST1").Value < 0 Then
                            ReportCol(3) = FormatAmount(CDbl(ReportTable.Fields("OpnIGST1").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        End If

                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        ' The signed amount is added, not the display text, so Dr. rows lower the
                        ' Throw_Total_Footer(3) total.
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportTable.Fields("OpnIGST1").Value), 2)
                    End If
                    AllLvw = New ListViewItem(ReportCol)
                    MastList.Items.Add(AllLvw)
                    ReportTable.MoveNext()
                    ' The group cells are cleared along with the ledger cells, so only the group's
                    ' first list row carries its name and total; later rows show ledger cells
                    ' only.
                    ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                Loop
                '-------------Blank Line After Group Details----------
                ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                ' A fully blank row separates one group's block from the next.
                AllLvw = New ListViewItem(ReportCol)
                MastList.Items.Add(AllLvw)
            End If
        End If
        '---------------IGST GROop
        '-------------------OP_CGST-------------------
        SQLquery = ""
        ' The comparison is plain text against the "dd-MM-yyyy" form, so ReportFilters(0) must
        ' match it character for character, including leading zeros, for the opening-only queries
        ' to be chosen.
        If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
            '-----------OPBal --------------
            SQLquery = " select sum(v12*-1) as OpnCGST from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1 "
        Else
            '-----------master1 Opening Balance + Tran2 Total Balance ---------------
            SQLquery = "select sum(opnLedger*-1) as OpnCGST from ( select sum(v12) as opnLedger from master1 where code in (select code from master1 where v25=1 and parentgrp=118) "
            SQLquery = SQLquery & " union all select sum(v8) from tran2 where mastercode1 in (select code from master1 where v25=1 and parentgrp=118) "
            da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
            SQLquery = SQLquery & " ) as v"
        End If
        ' CGST repeats the IGST steps with v25=1 and adds to the same two footer slots.
        ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
        If ReportTable.RecordCount > 0 Then
            If Not IsDBNull(ReportTable.Fields("OpnCGST").Value) Then OPBal_CGST = ReportTable.Fields("OpnCGST").Value
            If OPBal_CGST < 0 Then OPBal_CGST = 0
            ReportCol(0) = "CGST" : ReportCol(1) = FormatAmount(OPBal_CGST, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + OPBal_CGST, 2)

            ReportCol(2) = "" : ReportCol(3) = ""
            '------------List OP BAL IN Ledger--------------
            If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                '-----------OPBal --------------
                SQLquery = " select v12*-1 as OpnCGST1 , name as name1 from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=1 "
            Else
                '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                SQLquery = "select opnLedger*-1 as OpnCGST1, name1 from ( select v12 as opnLedger , name as name1 from master1 where code in (select code from master1 where v25=1 and parentgrp=118) "
                SQLquery = SQLquery & " union all select v8 as opnLedger , (select name from master1 where code = tran2.mastercode1) as name1 from tran2 where mastercode1 in (select code from master1 where v25=1 and parentgrp=118) "
                da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                SQLquery = SQLquery & " ) as v"
            End If

            ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
            If ReportTable.RecordCount > 0 Then
                Do While ReportTable.EOF = False
                    If AppGlobals.reportAbort = True Then GoTo ExitReport
                    If Not IsDBNull(ReportTable.Fields("name1").Value) Then ReportCol(2) = ReportTable.Fields("name1").Value
                    If Not IsDBNull(ReportTable.Fields("OpnCGST1").Value) Then
                        If ReportTable.Fields("OpnCGST1").Value >= 0 Then
                            ReportCol(3) = FormatAmount(ReportTable.Fields("OpnCGST1").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        ElseIf ReportTable.Fields("OpnCGST1").Value < 0 Then
                            ReportCol(3) = FormatAmount(CDbl(ReportTable.Fields("OpnCGST1").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        End If

                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportTable.Fields("OpnCGST1").Value), 2)
                    End If
                    AllLvw = New ListViewItem(ReportCol)
                    MastList.Items.Add(AllLvw)
                    ReportTable.MoveNext()
                    ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                Loop
                '-------------Blank Line After Group Details----------
                ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                AllLvw = New ListViewItem(ReportCol)
                MastList.Items.Add(AllLvw)
            End If
        End If
        '---------------CGST GROop

        '-------------------OP_SGST/UTGSTTT-------------------
        SQLquery = ""
        If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
            '-----------OPBal --------------
            SQLquery = " select sum(v12*-1) as OpnSGST from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2 "
        Else
            '-----------master1 Opening Balance + Tran2 Total Balance ---------------
            SQLquery = "select sum(opnLedger*-1) as OpnSGST from ( select sum(v12) as opnLedger from master1 where code in (select code from master1 where v25=2 and parentgrp=118) "
            SQLquery = SQLquery & " union all select sum(v8) from tran2 where mastercode1 in (select code from master1 where v25=2 and parentgrp=118) "
            da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
            SQLquery = SQLquery & " ) as v"
        End If
        ' SGST or UTGST repeats the same steps with v25=2.
        ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
        If ReportTable.RecordCount > 0 Then
            If Not IsDBNull(ReportTable.Fields("OpnSGST").Value) Then OPBal_SGST = ReportTable.Fields("OpnSGST").Value
            If OPBal_SGST < 0 Then OPBal_SGST = 0
            ' The v25=2 group is labelled UTGST when AppGlobals.Comp_UTState is True and SGST
            ' otherwise; only the label changes, not the queries.
            If AppGlobals.Comp_UTState = True Then
                ReportCol(0) = "UTGST"
            Else
                ReportCol(0) = "SGST"
            End If
            ReportCol(1) = FormatAmount(OPBal_SGST, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + OPBal_SGST, 2)

            ReportCol(2) = "" : ReportCol(3) = ""
            '------------List OP BAL IN Ledger--------------
            If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                '-----------OPBal --------------
                SQLquery = " select v12*-1 as OpnSGST1  , name as name1 from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=2 "
            Else
                '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                SQLquery = "select opnLedger*-1 as OpnSGST1, name1 from ( select v12 as opnLedger , name as name1 from master1 where code in (select code from master1 where v25=2 and parentgrp=118) "
                SQLquery = SQLquery & " union all select v8 as opnLedger , (select name from master1 where code = tran2.mastercode1) as name1 from tran2 where mastercode1 in (select code from master1 where v25=2 and parentgrp=118) "
                da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                SQLquery = SQLquery & " ) as v"
            End If

            ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
            If ReportTable.RecordCount > 0 Then
                Do While ReportTable.EOF = False
                    If AppGlobals.reportAbort = True Then GoTo ExitReport
                    If Not IsDBNull(ReportTable.Fields("name1").Value) Then ReportCol(2) = ReportTable.Fields("name1").Value
                    If Not IsDBNull(ReportTable.Fields("OpnSGST1").Value) Then
                        If ReportTable.Fields("OpnSGST1").Value >= 0 Then
                            ReportCol(3) = FormatAmount(ReportTable.Fields("OpnSGST1").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        ElseIf ReportTable.Fields("OpnSGST1").Value < 0 Then
                            ReportCol(3) = FormatAmount(CDbl(ReportTable.Fields("OpnSGST1").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        End If

                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportTable.Fields("OpnSGST1").Value), 2)
                    End If
                    AllLvw = New ListViewItem(ReportCol)
                    MastList.Items.Add(AllLvw)
                    ReportTable.MoveNext()
                    ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                Loop
                '-------------Blank Line After Group Details----------
                ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                AllLvw = New ListViewItem(ReportCol)
                MastList.Items.Add(AllLvw)
            End If
        End If
        '---------------SGSTUTGST GROop
        '---------------CESS GROop
        If AppGlobals.Comp_EnableCess = True Or ComPanyPre_IndexDesc.EnableCess Then
            '-------------------OP_CESS-------------------
            SQLquery = ""
            ' Reached only when either cess flag is on; otherwise OPBal_Cess stays 0 and no CESS
            ' rows or footer amount appear. The steps match IGST with v25=6.
            If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                '-----------OPBal --------------
                SQLquery = " select sum(v12*-1) as OpnCess from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=6 "
            Else
                '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                SQLquery = "select sum(opnLedger*-1) as OpnCess from ( select sum(v12) as opnLedger from master1 where code in (select code from master1 where v25=6 and parentgrp=118) "
                SQLquery = SQLquery & " union all select sum(v8) from tran2 where mastercode1 in (select code from master1 where v25=6 and parentgrp=118) "
                da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                SQLquery = SQLquery & " ) as v"
            End If
            ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
            If ReportTable.RecordCount > 0 Then
                If Not IsDBNull(ReportTable.Fields("OpnCess").Value) Then OPBal_Cess = ReportTable.Fields("OpnCess").Value
                If OPBal_Cess < 0 Then OPBal_Cess = 0
                ReportCol(0) = "CESS" : ReportCol(1) = FormatAmount(OPBal_Cess, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + OPBal_Cess, 2)

                ReportCol(2) = "" : ReportCol(3) = ""
                '------------List OP BAL IN Ledger--------------
                If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                    '-----------OPBal --------------
                    SQLquery = " select v12 *-1 as OpnCess1 , name as name1 from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=6 "
                Else
                    '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                    SQLquery = "select opnLedger *-1 as OpnCess1, name1 from ( select v12 as opnLedger , name as name1 from master1 where code in (select code from master1 where v25=6 and parentgrp=118) "
                    SQLquery = SQLquery & " union all select v8 as opnLedger , (select name from master1 where code = tran2.mastercode1) as name1 from tran2 where mastercode1 in (select code from master1 where v25=6 and parentgrp=118) "
                    da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                    SQLquery = SQLquery & " ) as v"
                End If

                ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
                If ReportTable.RecordCount > 0 Then
                    Do While ReportTable.EOF = False
                        If AppGlobals.reportAbort = True Then GoTo ExitReport
                        If Not IsDBNull(ReportTable.Fields("name1").Value) Then ReportCol(2) = ReportTable.Fields("name1").Value
                        If Not IsDBNull(ReportTable.Fields("OpnCess1").Value) Then
                            If ReportTable.Fields("OpnCess1").Value >= 0 Then
                                ReportCol(3) = FormatAmount(ReportTable.Fields("OpnCess1").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            ElseIf ReportTable.Fields("OpnCess1").Value < 0 Then
                                ReportCol(3) = FormatAmount(CDbl(ReportTable.Fields("OpnCess1").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            End If

                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportTable.Fields("OpnCess1").Value), 2)
                        End If
                        AllLvw = New ListViewItem(ReportCol)
                        MastList.Items.Add(AllLvw)
                        ReportTable.MoveNext()
                        ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                    Loop
                    '-------------Blank Line After Group Details----------
                    ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                    AllLvw = New ListViewItem(ReportCol)
                    MastList.Items.Add(AllLvw)
                End If
            End If
        End If
        '---------------CESS GROop
        '---------------A CESS GROop
        If AppGlobals.Comp_EnableACess = True Or ComPanyPre_IndexDesc.EnableAddCess Then
            '-------------------OP_AddCess-------------------
            SQLquery = ""
            ' Additional cess follows the same rule with its own pair of flags and v25=7.
            If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                '-----------OPBal --------------
                SQLquery = " select sum(v12*-1) as OpnACess from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=7 "
            Else
                '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                SQLquery = "select sum(opnLedger*-1) as OpnACess from ( select sum(v12) as opnLedger from master1 where code in (select code from master1 where v25=7 and parentgrp=118) "
                SQLquery = SQLquery & " union all select sum(v8) from tran2 where mastercode1 in (select code from master1 where v25=7 and parentgrp=118) "
                da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                SQLquery = SQLquery & " ) as v"
            End If
            ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
            If ReportTable.RecordCount > 0 Then
                If Not IsDBNull(ReportTable.Fields("OpnACess").Value) Then OPBal_ACess = ReportTable.Fields("OpnACess").Value
                If OPBal_ACess < 0 Then OPBal_ACess = 0
                ReportCol(0) = "ACESS" : ReportCol(1) = FormatAmount(OPBal_ACess, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + OPBal_ACess, 2)

                ReportCol(2) = "" : ReportCol(3) = ""
                '------------List OP BAL IN Ledger--------------
                If Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy") = ReportFilters(0) Then
                    '-----------OPBal --------------
                    SQLquery = " select v12 *-1 as OpnACess1 , name as name1 from master1 as m where m.mastertype=2 and m.parentgrp=118 and m.v25=7 "
                Else
                    '-----------master1 Opening Balance + Tran2 Total Balance ---------------
                    SQLquery = "select opnLedger *-1 as OpnACess1, name1 from ( select v12 as opnLedger , name as name1 from master1 where code in (select code from master1 where v25=7 and parentgrp=118) "
                    SQLquery = SQLquery & " union all select v8 as opnLedger , (select name from master1 where code = tran2.mastercode1) as name1 from tran2 where mastercode1 in (select code from master1 where v25=7 and parentgrp=118) "
                    da = SQLquery : db = " and dated < " : SQLquery = da & db & funGetDate(CDate(ReportFilters(0)), 0, False) & "  "
                    SQLquery = SQLquery & " ) as v"
                End If

                ReportTable = db_Connection.RunSqlQueryReturn(SQLquery, 1)
                If ReportTable.RecordCount > 0 Then
                    Do While ReportTable.EOF = False
                        If AppGlobals.reportAbort = True Then GoTo ExitReport
                        If Not IsDBNull(ReportTable.Fields("name1").Value) Then ReportCol(2) = ReportTable.Fields("name1").Value
                        If Not IsDBNull(ReportTable.Fields("OpnACess1").Value) Then
                            If ReportTable.Fields("OpnACess1").Value >= 0 Then
                                ReportCol(3) = FormatAmount(ReportTable.Fields("OpnACess1").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            ElseIf ReportTable.Fields("OpnACess1").Value < 0 Then
                                ReportCol(3) = FormatAmount(CDbl(ReportTable.Fields("OpnACess1").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            End If

                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportTable.Fields("OpnACess1").Value), 2)
                        End If
                        AllLvw = New ListViewItem(ReportCol)
                        MastList.Items.Add(AllLvw)
                        ReportTable.MoveNext()
                        ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                    Loop
                    '-------------Blank Line After Group Details----------
                    ReportCol(0) = "" : ReportCol(1) = "" : ReportCol(2) = "" : ReportCol(3) = ""
                    AllLvw = New ListViewItem(ReportCol)
                    MastList.Items.Add(AllLvw)
                End If
            End If
        End If
        '---------------A CESS GROop

        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
        ' Only Cr. is appended here, since every group total added to this slot was 0 or more.
        Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)), 2) & " Cr."


        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
        ' Throw_Total_Footer(3) is the signed sum of ledger rows, so it gets Cr. or Dr. like a
        ' single ledger row, with the sign dropped for Dr. Example: a sum of -200 becomes 200 Dr.
        If Throw_Total_Footer(3) >= 0 Then
            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)), 2) & " Cr."
        ElseIf Throw_Total_Footer(3) < 0 Then
            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) * -1, 2) & " Dr."
        End If
' Single exit for normal completion, the refresh guard and any abort. The AppGlobals flags are
' left True whichever path was taken, so code testing reportAbort sees True after this method
' returns.
ExitReport:
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        ' Lets pending UI messages, such as the progress bar being hidden, be processed before
        ' control returns to the caller.
        Application.DoEvents()
    End Sub

End Class
