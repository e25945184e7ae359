' Fills a ListView with a ledger for one account, a group, every master1 account of mastertype 2,
' or a preselected list of accounts, over a date range. It reads voucher lines from tran2, voucher
' heads from tran1 and accounts from master1 through QueryExecutor. One method picks one of three
' layouts from the filter list: a full voucher listing, a single-account line listing with counter
' accounts, or the same line listing split into per-account blocks. Each account's running balance
' starts at its master opening plus earlier movement and then adds signed amounts, with negative
' amounts shown in the Debit column. Results come back through the ListView, the header and footer
' labels and the Throw_Total_Footer array.
Imports BKLibrary
Imports BKLibraryDAL
Imports System.Math
Partial Public Class MixReport


    ''' <summary>
    ''' Reads its choices from ReportFilters by position and writes the report into MastList, the
    ''' header and footer labels and Throw_Total_Footer. Slot 0 is the scope (ONE, GROUP, ALL or
    ''' SELECTED) and slot 6 is the layout. A layout value that matches none of the tested strings
    ''' leaves only the emptied grid with its new columns. ReportReload is both read and written, so
    ''' the caller must keep its value between calls. LBL11 is only passed on to Curr_2Print when
    ''' balances are formatted.
    ''' </summary>
    Sub loadLedgerAccWise2(ByRef LableHading As Label, ByRef LBL11 As Label, ByRef LBL13 As Label, ByRef LBL14 As Label, ByRef LBL15 As Label, ByRef LBL16 As Label, ByRef LBL17 As Label, _
                         ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                         ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                         ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Selects the SQL dialect of the counter-account columns in both Single Account (Auto)
        ' queries. The value Acc_Model gets iif(...) expressions; any other model gets the
        ' equivalent CASE WHEN ... END form.
        Dim DatabaseModel As String = DatabaseHandles.ActiveModel
        ' One-based position of the row being processed. It is divided by the recordset's
        ' RecordCount to set the progress bar.
        Dim TmpRecCount As Long

        ' When the refresh box is ticked and an earlier call already set ReportReload, this call
        ' only raises the abort flags and hides the progress bar. The grid, labels and totals are
        ' left as they are. Otherwise the whole report is rebuilt below.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Marks that a report has been loaded, so the next call made with the refresh box
            ' ticked takes the abort path above instead of rebuilding.
            ReportReload = True

        '===============================start

        LableHading.Text = "Ledger"
        ' Items and columns are both removed because the column set is rebuilt below, and its
        ' eighth column depends on filter slot 8. Leftover rows would otherwise mix with the new
        ' layout.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The labels and the Throw_Total_Footer array go through Clear_Header_And_Footer before
        ' any text is written. Slots 4 and 5 of that array are later read back as running debit
        ' and credit totals, with a blank slot treated as 0.
        Call Clear_Header_And_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim tq As String

        ' The five extra labels are visible only for the ONE scope and hidden for every other
        ' scope value.
        If ReportFilters(0) = "ONE" Then
            LBL13.Visible = True
            LBL14.Visible = True
            LBL15.Visible = True
            LBL16.Visible = True
            LBL17.Visible = True
        Else
            LBL13.Visible = False
            LBL14.Visible = False
            LBL15.Visible = False
            LBL16.Visible = False
            LBL17.Visible = False
        End If

        Dim Querie As String
        Dim One1 As String
        Dim SNARRATION As String
        Dim validation As String
        Dim account As String

        ' Holds the FirstParty name of the previous row, so a change of name starts a new account
        ' block. The first row's name is compared with this fixed starting text.
        Dim prefirst As String = "adfea32ed"
        ' Declared as String but compared with the number 2 through VB's implicit conversion. It
        ' stays 1 until the first row is handled, so a value of 2 means an account block is open
        ' and still needs its closing lines.
        Dim cnt As String = 1

        Dim One2 As String = " "
        ' Compared with vchcode to tell the first output line of a voucher from later lines of the
        ' same voucher. It is reset to this large literal before each voucher so the first
        ' comparison differs. The string is converted to Double on assignment.
        Dim refBal As Double = "99999999999.99"
        ' Within each account block, openingBal sums the amounts placed in the Debit column and
        ' closingBal sums those placed in the Credit column, both as positive numbers. They are
        ' printed on the Total/Closing Balance line when filter slot 14 is Y, and reset when a
        ' block closes.
        Dim openingBal As Double = 0
        Dim closingBal As Double = 0


        ' The column order fixes the meaning of value's slots: 0 date, 1 type, 2 voucher number, 3
        ' account or description, 4 debit, 5 credit, 6 balance, 7 short narration.
        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 70, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Account", 240, HorizontalAlignment.Left) Else MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit(" & CompanyInfo.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit(" & CompanyInfo.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance(" & CompanyInfo.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        ' The eighth column exists only when filter slot 8 is Y. The full-voucher and
        ' single-account ONE layouts fill value(7) only then, while the multi-account line layout
        ' fills it regardless.
        If ReportFilters(8) = "Y" Then MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call ControlMaximize("Ledger", MastList)

        ' A single buffer of eight strings is reused for every row. A slot that is not cleared or
        ' overwritten keeps the previous row's text, which is why each block below blanks the
        ' slots before filling them.
        Dim value(7) As String
        Dim lvi As ListViewItem

        ' Full Voucher Details takes each grouped ledger row of the chosen accounts and lists
        ' every trantype 0 line of its voucher. Only the first of those lines carries the date,
        ' type, number, the account's own amount and the running balance.
        If ReportFilters(6) = "Full Voucher Details" Then

            Dim Credit As String
            Dim Debit As String
            Dim sign As Object
            Dim temp3 As String
            Dim final1 As String
            Dim one11 As String
            Dim part As String
            Dim temp4 As String
            ' The running balance of the current account block. It is overwritten with the new
            ' account's opening at each name change.
            Dim total As Double = 0
            Dim tempopening As String
            Dim partTemp As String
            Dim Temp1, Temp2 As String
            Dim tempBal As Object
            Dim amount As Object
            Dim valamt As Object
            Dim RecT As ADODB.Recordset
            Dim v As String
            Dim Q_v As String
            Dim Q_rpt_NoTranPdc As String
            Dim Opening As String
            Dim RsT_Opening As ADODB.Recordset
            Dim Total_OpeningBal As Long

            Dim i As Integer
            Dim RST As ADODB.Recordset

            '==================
            total = 0

            ' The group names in slot 1 are converted by Change_MultipleString_IntoSeries. The
            ' result is placed directly before -1 inside the parentgrp IN list of the GROUP
            ' condition.
            Temp1 = Change_MultipleString_IntoSeries(ReportFilters(1), False)

            If ReportFilters(0) = "ONE" Then

                ' For ONE, the account name in slot 2 is turned into its code and the condition
                ' becomes an equality. The other scopes build an IN subquery or an IN list.
                account = " = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "


            Else

                If ReportFilters(0) = "GROUP" Then
                    ' GROUP takes accounts whose parentgrp is one of the selected groups. ALL
                    ' takes every master1 row with mastertype 2. SELECTED takes the code list held
                    ' in AppGlobals.TempSelectedAccount, inserted as it stands. Any other scope
                    ' value leaves account unassigned.
                    account = " in (select code from master1 where parentgrp in ( " & Temp1 & " -1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    account = " in (select code from master1 where mastertype=2) "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    account = " in (" & AppGlobals.TempSelectedAccount & ") "
                End If
            End If
            ' Each row of v is one group of tran2 lines sharing series, date, type, number,
            ' voucher, account, narration1 and srno, with sum(v8) as valamt. The subqueries add
            ' the account name as FirstParty, the voucher amount from tran1, and the account's
            ' master1 v12 as opBal and v6 as DrCr.
            v = " select * from (select SeriesCode,dated,vchtype,vchno,vchcode,"

            v = v & " (select Name from master1 where code=tran2.mastercode1) as FirstParty ,(select amount from tran1 where vchcode=tran2.vchcode) as amount,(select v12 from master1 where code= tran2.mastercode1) as opBal"
            v = v & " ,sum(v8) as valamt ,narration1,mastercode1 "
            v = v & " ,(select v6 from master1 where code=tran2.mastercode1) as DrCr "
            v = v & " from tran2 where "
            ' Both ends of the range are inclusive. The dates come from slots 3 and 4 through
            ' CDate and Change_Date_To_SQL_FORMAT, as in every date condition below.
            v = v & " dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & " "

            v = v & "and mastercode1 " & account & " "

            ' Setting slot 13 to N drops lines whose t3 is PDC. The per-account opening,
            ' voucher-line and item queries below add the same test, but the header opening query
            ' for ONE does not.
            If ReportFilters(13) = "N" Then v = v & " and t3 <>'PDC' "
            v = v & "  group by SeriesCode,dated,vchtype,vchno,vchcode, mastercode1,narration1,srno "

            ' The outer ORDER BY decides the final sequence. Rows are sorted by FirstParty, so all
            ' rows of one account arrive together, which the block break on a name change depends
            ' on. Two accounts with the same name would fall into one block.
            v = v & " order by mastercode1  DESC,dated,vchno,vchcode,srno ) as v order by FirstParty,dated,vchno,vchcode"

            ' Header texts depend on the scope. For the three multi-account scopes, the filter
            ' date strings are shown exactly as stored in slots 3 and 4.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "AccountName : All Account"
                Lbl_Header5.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "AccountName : Selected"
                Lbl_Header5.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "AccountGroup : " & ReportFilters(1)
                Lbl_Header5.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "AccountName  : " & ReportFilters(2)
                ' With MIX_DATE_FORMAT the dates go through Change_Date_To_Application_FORMAT;
                ' otherwise they are shown as dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = MIX_DATE_FORMAT Then
                    Lbl_Header3.Text = "Date From : " & Change_Date_To_Application_FORMAT(ReportFilters(3)) & " To : " & Change_Date_To_Application_FORMAT(ReportFilters(4))
                Else
                    Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
                End If
                If ReportFilters(12) = "N" Then
                    ' Opening for ONE is a UNION ALL of the account's master1 v12 with every
                    ' earlier tran2 v8, summed into one opn value. For a v12 of -500 and earlier
                    ' lines of -200 and 300, the result is -400. This query has no PDC test.
                    Opening = "select sum(v12) as opn from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " union all select v8 from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                    Opening = Opening & " and dated < " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & ""
                    Opening = Opening & "   )"
                    RsT_Opening = New ADODB.Recordset
                    RsT_Opening = QueryExecutor.RunSqlQueryReturn(Opening, 1) '----- open and open query redq
                    While RsT_Opening.EOF = False
                        ' Footer4 starts with the same figure, so it shows the opening until the
                        ' end of the listing replaces it. Both labels are formatted by
                        ' Curr_2Print.
                        Lbl_Header5.Text = "Opening Balance : " & Curr_2Print(RsT_Opening.Fields("opn").Value, LBL11)
                        Lbl_Footer4.Text = " Closing Amt. : " & Curr_2Print(RsT_Opening.Fields("opn").Value, LBL11)
                        RsT_Opening.MoveNext()
                    End While

                End If

            End If


            ' RST drives the whole layout. Every per-voucher query below is keyed on its current
            ' vchcode or SeriesCode.
            RST = New ADODB.Recordset
            RST = QueryExecutor.RunSqlQueryReturn(v, 1)
            TmpRecCount = 1
            While RST.EOF = False
                ' Progress is the row position over RecordCount as a percentage. With four rows,
                ' the bar goes 25, 50, 75, 100.
                PrgressBar.Value = (TmpRecCount / RST.RecordCount) * 100

                TmpRecCount = TmpRecCount + 1
                'these are the columns
                value(0) = ""
                value(1) = ""
                value(2) = ""
                value(3) = ""
                value(4) = ""
                value(5) = ""
                value(6) = ""
                value(7) = ""

                'fetching the items

                '============================================================================
                If prefirst <> RST.Fields("FirstParty").Value Then

                    ' On a name change in a multi-account scope, an open block (cnt = 2) is closed
                    ' before the new account starts. The closing lines are a dashed separator, the
                    ' balance line and another separator. The ONE scope never prints these lines
                    ' and puts its closing figure in the footer instead.
                    If ReportFilters(0) <> "ONE" Then
                        If cnt = 2 Then
                            value(3) = "----------------------------------------"
                            value(4) = ""
                            value(5) = ""
                            value(6) = "----------------"
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                            ' With slot 14 set to Y, the closing line also shows openingBal under
                            ' Debit and closingBal under Credit. For an opening of 1000 in credit,
                            ' a debit of 200 and a credit of 500, it shows 200 and 1500, with a
                            ' balance of 1300.
                            If ReportFilters(14) = "Y" Then


                                value(3) = "Total/Closing Balance"
                                value(4) = Format2(openingBal, 2)
                                value(5) = Format2(closingBal, 2)
                                value(6) = Curr_2Print(total, LBL11)
                            Else


                                value(3) = "Closing Balance"
                                value(6) = Curr_2Print(total, LBL11)
                            End If
                            ' Totals restart at zero for the next account. total is then
                            ' overwritten with that account's opening a few steps below.
                            total = 0
                            openingBal = 0
                            closingBal = 0
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                            value(3) = "----------------------------------------"
                            value(4) = ""
                            value(5) = ""
                            value(6) = "----------------"
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                        End If
                    End If

                    ' Earlier movement of the new account: the sum of v8 before the start date,
                    ' under the same PDC rule. GROUP BY mastercode1 with one fixed code yields at
                    ' most one row. With no row, tempBal stays 0 and the opening is just opBal.
                    tempopening = " select  sum(v8) as balance"
                    tempopening = tempopening & " from tran2 where"
                    tempopening = tempopening & "  dated < " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & ""
                    tempopening = tempopening & "   and mastercode1 =   " & RST.Fields("mastercode1").Value & " "
                    If ReportFilters(13) = "N" Then tempopening = tempopening & " and t3 <>'PDC' "
                    tempopening = tempopening & " group by mastercode1"
                    RecT = New ADODB.Recordset
                    RecT = QueryExecutor.RunSqlQueryReturn(tempopening, 1)
                    tempBal = 0
                    ' The opening is the master opBal plus earlier movement, and it seeds total
                    ' whatever slot 12 says. With opBal 1000 and earlier movement of -300, the
                    ' block starts at 700, which is listed under Credit.
                    sign = RST.Fields("opBal").Value
                    While RecT.EOF = False
                        tempBal = RecT.Fields("balance").Value

                        sign = sign + tempBal

                        RecT.MoveNext()
                    End While
                    'this sign balance will be to considered as opeing

                    total = sign
                    'printing the opening
                    If ReportFilters(0) <> "ONE" Then
                        ' Account heading row, drawn in Tomato, for multi-account scopes only. Its
                        ' text is the FirstParty name between asterisks.
                        value(3) = " *** " & RST.Fields("FirstParty").Value & " ***    "
                        value(4) = " "
                        value(5) = " "
                        value(6) = " "

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Tomato
                        MastList.Items.Add(lvi)
                    End If


                    value(3) = ""

                    value(4) = " "
                    value(5) = " "
                    value(6) = " "


                    ' With slot 12 set to N, a blue Opening Balance row is added. A negative
                    ' opening goes to the Debit column without its sign and into openingBal; a
                    ' zero or positive opening goes to the Credit column and closingBal. The
                    ' Balance cell of this row stays empty.
                    If ReportFilters(0) <> "ONE" Then
                        If ReportFilters(12) = "N" Then

                            value(3) = "Opening Balance"
                            If sign < 0 Then
                                value(4) = Format2(sign * (-1), 2)
                                openingBal = openingBal + CDbl(sign * (-1))
                            Else
                                value(5) = Format2(sign, 2)
                                closingBal = closingBal + CDbl(sign)
                            End If
                            value(6) = ""

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            MastList.Items.Add(lvi)


                        End If
                    End If

                    ' For ONE, the opening goes to Header5 instead of a row. This overwrites the
                    ' figure from the header opening query with opBal plus earlier movement
                    ' computed under the PDC rule.
                    If ReportFilters(0) = "ONE" Then
                        If ReportFilters(12) = "N" Then
                            Lbl_Header5.Text = "Opening Balance : " & Curr_2Print(sign, LBL11)
                        End If
                    End If
                End If
                value(3) = ""

                value(4) = " "
                value(5) = " "
                value(6) = " "
                ' From here on an account block is open, so the next name change or the end of the
                ' loop writes closing lines.
                cnt = 2
                prefirst = RST.Fields("FirstParty").Value
                ' Reset for each grouped row, so the first line listed for this row's voucher is
                ' treated as a new voucher and receives the date and amounts.
                refBal = "99999999999.99"

                '*********************************************************
                temp3 = "select dated,SeriesCode,vchno,vchcode,t1,(select name from master1 where code=tran2.mastercode1) as ItemName , sum(v145) as valamt1, sum(v2) as valamt2, sum(v8) as valamt,trantype,v7 "
                temp3 = temp3 & " ,(select amount from tran1 where vchcode=tran2.vchcode) as amount,(select v1 from master1 where code= tran2.mastercode1) as opBal"

                temp3 = temp3 & " from tran2  where trantype = 0 and vchcode=" & RST.Fields("vchcode").Value & "  "
                temp3 = temp3 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                If ReportFilters(13) = "N" Then temp3 = temp3 & " and t3 <>'PDC' "

                ' in query we get the trantype =0  and having particular vchcode
                temp3 = temp3 & " group by dated,SeriesCode,vchno,vchcode,mastercode1,trantype,t1,v7,srno "

                temp3 = temp3 & " order by dated,vchcode,trantype,srno"

                RecT = New ADODB.Recordset
                RecT = QueryExecutor.RunSqlQueryReturn(temp3, 1) '---thsi is the recordsdet for these passing var in that quey

                ' Each line of the voucher becomes one list row. The slots are blanked first
                ' because value still holds the previous row.
                While RecT.EOF = False
                    'these are the columns
                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(3) = ""

                    value(4) = ""
                    value(5) = ""
                    value(6) = ""
                    value(7) = ""
                    ' Only the first line of the voucher, where refBal still differs, shows the
                    ' date, series alias, number and amount. That amount is the current account's
                    ' valamt from RST, not the line's own figure, which appears in the Account
                    ' text instead.
                    If refBal <> RecT.Fields("vchcode").Value Then

                        'fetching the items

                        If AppGlobals.Comp_CompanyDateType = MIX_DATE_FORMAT Then
                            value(0) = Change_Date_To_Application_FORMAT(RecT.Fields("dated").Value)
                        Else
                            value(0) = Format(RecT.Fields("dated").Value, "dd-MM-yyyy")
                        End If


                        value(1) = MasterData.MasterCode2Alias(RecT.Fields("SeriesCode").Value)

                        value(2) = Trim(RecT.Fields("vchno").Value)

                        ' A negative valamt is a debit. It is shown without its sign but added to
                        ' total with its sign. With total 700 and valamt -250, the Debit column
                        ' reads 250 and the balance 450.
                        If RST.Fields("valamt").Value < 0 Then

                            value(4) = Format2((RST.Fields("valamt").Value * (-1)), 2)

                            'additonal sstep
                            total = total + RST.Fields("valamt").Value
                            value(5) = " "
                            ' Multi-account scopes add the debit to openingBal for the block's
                            ' closing line. ONE keeps a running debit total in
                            ' Throw_Total_Footer(4) as a Format2 string, turning a blank slot into
                            ' 0 before adding.
                            If ReportFilters(0) <> "ONE" Then
                                openingBal = openingBal + CDbl(RST.Fields("valamt").Value * (-1))
                            Else
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = Format2(CDbl(Throw_Total_Footer(4)) + CDbl(RST.Fields("valamt").Value * (-1)), 2)
                            End If
                        Else
                            ' A zero or positive valamt is a credit. It goes to the Credit column,
                            ' to total, and to closingBal or Throw_Total_Footer(5), the same way
                            ' as the debit side.
                            value(5) = Format2(RST.Fields("valamt").Value, 2)

                            'additonal sstep
                            total = total + RST.Fields("valamt").Value
                            value(4) = " "
                            If ReportFilters(0) <> "ONE" Then
                                closingBal = closingBal + CDbl(RST.Fields("valamt").Value)
                            Else
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = Format2(CDbl(Throw_Total_Footer(5)) + CDbl(RST.Fields("valamt").Value), 2)
                            End If
                        End If
                        ' Balance is the running total after this voucher, formatted by
                        ' Curr_2Print.
                        value(6) = Curr_2Print(total, LBL11)

                    Else
                        ' Later lines of the same voucher keep only the account text and the short
                        ' narration, so the voucher's amount and balance appear once.
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                    End If

                    ' The short narration is this line's t1, filled only when the extra column
                    ' exists.
                    If ReportFilters(8) = "Y" Then
                        value(7) = ""
                        value(7) = RecT.Fields("t1").Value
                    End If
                    ' Storing the voucher code sends every further line of this voucher into the
                    ' blanking branch above.
                    refBal = RecT.Fields("vchcode").Value

                    ' The query returns only trantype 0, so this always sets the Account text to
                    ' the line's account name followed by its own amount.
                    If RecT.Fields("trantype").Value = 0 Then
                        Dim yy As Object
                        yy = Curr_2Print(RecT.Fields("valamt").Value, LBL11)
                        value(3) = RecT.Fields("ItemName").Value & " : " & yy
                    End If


                    lvi = New ListViewItem(value)

                    ' Each voucher row, including the narration, item, cheque and optional rows
                    ' below, carries a Tag of vchcode, SeriesCode and vchtype separated by
                    ' semicolons. Heading, opening and closing rows get no Tag.
                    lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi)

                    RecT.MoveNext()
                End While

                ' When slot 7 is Y, the voucher's narration1 and then narration2 from tran1 are
                ' added as blue rows in the Account column. Empty narrations are skipped.
                If ReportFilters(7) = "Y" Then
                    temp2 = "select narration1 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False

                        If Len(RecT2.Fields("narration1").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT2.Fields("narration1").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value
                            MastList.Items.Add(lvi)
                        End If

                        RecT2.MoveNext()

                    End While

                    temp2 = "select narration2 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT3 As ADODB.Recordset
                    RecT3 = New ADODB.Recordset
                    RecT3 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT3.EOF = False

                        If Len(RecT3.Fields("narration2").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT3.Fields("narration2").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvi)
                        End If
                        RecT3.MoveNext()

                    End While
                End If

                '*********************************************************

                If ReportFilters(10) = "Y" Then
                    ' When slot 10 is Y, the voucher's trantype 1 and 2 lines in range are listed,
                    ' trantype 1 first. A trantype 1 line shows its name, v145 with the sign
                    ' reversed, the name of the master1 row its v1 points to, v2 after @, and v11.
                    ' For example, v145 -5, v2 20 and v11 100 read as 5 units @ 20 = 100. A
                    ' trantype 2 line shows its name and v3, with v7 as a percentage when
                    ' non-zero.
                    temp2 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,(select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit , v145, v1,v11, v2, v3,trantype,v7 from tran2 "
                    temp2 = temp2 & " where trantype in (1 , 2) and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                    temp2 = temp2 & " order by trantype,srno"

                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        If RecT2.Fields("trantype").Value = 1 Then

                            value(3) = RecT2.Fields("ItemName").Value & " : " & Format2((RecT2.Fields("v145").Value * (-1)), 2) & " " & RecT2.Fields("unit").Value & " @ " & Format2(RecT2.Fields("v2").Value, 2) & " = " & Format2(RecT2.Fields("v11").Value, 2)

                        ElseIf RecT2.Fields("trantype").Value = 2 Then
                            If RecT2.Fields("v7").Value = 0 Then
                                value(3) = RecT2.Fields("ItemName").Value & " = " & Format2(RecT2.Fields("v3").Value, 2)
                            Else
                                If RecT2.Fields("v7").Value <> 0 Then value(3) = RecT2.Fields("ItemName").Value & " @ " & Format2(RecT2.Fields("v7").Value, 2) & " % = " & Format2(RecT2.Fields("v3").Value, 2)
                            End If

                        End If

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()
                    End While

                    ' Then one summary row is added per voucher: the summed v145 of trantype 1
                    ' lines with the sign reversed, and the voucher amount from tran1. With no
                    ' trantype 1 lines, the GROUP BY returns nothing and no summary row appears.
                    temp2 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode) as amount from tran2 "
                    temp2 = temp2 & " where trantype = 1 and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""

                    temp2 = temp2 & " group by vchcode"

                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        value(3) = "**** Total Qty = " & Format2((RecT2.Fields("totalqty").Value * (-1)), 2) & " Unit : Amt. = " & Format2(RecT2.Fields("amount").Value, 2) & " **** "

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()
                    End While
                End If

                ' When slot 11 is Y, the voucher's masteropening rows are listed as method,
                ' reference, amount, and due date, all unformatted. The amount is marked Dr. when
                ' dc is 1 and Cr. otherwise.
                If ReportFilters(11) = "Y" Then
                    'fetching the cheque detail
                    temp2 = "select method,refno,amount,duedate,dc from masteropening "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        Dim D As Object = 0
                        If RecT2.Fields("dc").Value = 1 Then
                            D = RecT2.Fields("amount").Value & " Dr."
                        Else
                            D = RecT2.Fields("amount").Value & " Cr."
                        End If
                        value(3) = RecT2.Fields("method").Value & " : " & RecT2.Fields("refno").Value & " Amt. " & D & " Due Date : " & RecT2.Fields("duedate").Value

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Blue
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()

                    End While
                End If

                ' When slot 9 is Y, the captions defined in masteroptional for the voucher's
                ' series are read. Each srno value is inserted as a column name into a query on
                ' vchotherinfo for this voucher, and every returned value is printed as caption :
                ' value.
                If ReportFilters(9) = "Y" Then 'for optional
                    temp2 = "select srno,caption  from  masteroptional"
                    temp2 = temp2 & " where  mastercode=" & RST.Fields("SeriesCode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    ' The starting text is replaced by the first srno before any query uses it.
                    Dim srno As String = "aaaaaaaaaa"
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""

                        srno = RecT2.Fields("srno").Value

                        Dim Sql_Optional As String
                        Sql_Optional = "select " & srno & " as opt from  vchotherinfo"
                        Sql_Optional = Sql_Optional & " where  vchcode=" & RST.Fields("vchcode").Value & "  "

                        Dim RstOptional As ADODB.Recordset
                        RstOptional = New ADODB.Recordset
                        RstOptional = QueryExecutor.RunSqlQueryReturn(Sql_Optional, 1)

                        While RstOptional.EOF = False
                            value(3) = RecT2.Fields("caption").Value & " : " & RstOptional.Fields("opt").Value
                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvi)

                            RstOptional.MoveNext()

                        End While
                        RecT2.MoveNext()

                    End While
                End If

                '=====
                RST.MoveNext()
            End While


            ' The group break closes an account only when the next one starts, so the last account
            ' is closed here.
            ' With no rows at all, nothing is added.
            If ReportFilters(0) <> "ONE" Then
                If cnt = 2 Then
                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(3) = ""
                    value(4) = ""
                    value(5) = ""
                    value(6) = ""
                    value(7) = ""
                    value(3) = "----------------------------------------"
                    value(4) = ""
                    value(5) = ""
                    value(6) = "----------------"
                    lvi = New ListViewItem(value)
                    MastList.Items.Add(lvi)
                    ' Uses the same closing lines as the name-change break, with the last
                    ' account's totals.
                    If ReportFilters(14) = "Y" Then

                        value(3) = "Total/Closing Balance"
                        value(4) = Format2(openingBal, 2)
                        value(5) = Format2(closingBal, 2)
                        value(6) = Curr_2Print(total, LBL11)
                    Else
                        value(3) = "Closing Balance"
                        value(6) = Curr_2Print(total, LBL11)
                    End If
                    total = 0
                    openingBal = 0
                    closingBal = 0
                    lvi = New ListViewItem(value)
                    MastList.Items.Add(lvi)
                    value(3) = "----------------------------------------"
                    value(4) = ""
                    value(5) = ""
                    value(6) = "----------------"
                    lvi = New ListViewItem(value)
                    MastList.Items.Add(lvi)
                End If
            Else
                If ReportFilters(0) = "ONE" Then
                    ' For ONE, the closing balance is the running total after the last voucher.
                    ' With no rows, total is still 0, so the footer reads zero rather than the
                    ' opening written earlier.
                    Lbl_Footer4.Text = "Closing Balance : " & Curr_2Print(total, LBL11)
                End If
            End If


        ElseIf ReportFilters(6) = "Single Account (Auto)" And ReportFilters(0) = "ONE" Then
            ' Single Account (Auto) for one account lists each tran2 line of that account in
            ' range. The Account column names a line on the opposite side of the same voucher, and
            ' one running balance is carried from the opening.
            Dim SrNo As Integer = 0
            Dim sql_Head As String
            Dim temp2 As String
            sql_Head = "select * from (select t.seriescode as seriescode,t.vchcode as vchcode,t.vchno as vno ,t.dated as dated ,t.vchtype as vtype,(select amount from tran1 where vchcode=t.vchcode) as amount,t.v8 as v3,"
            If DatabaseModel = "Acc_Model" Then
                ' mm is the counter account's name. For a debit line (v8 < 0) it comes from a
                ' trantype 0 line of the same voucher with positive v8; otherwise from one with
                ' negative v8. top 1 keeps a single line when several qualify, and the nested
                ' vchcode IN subquery only narrows to the current voucher. The iif and CASE WHEN
                ' versions must be kept in step.
                sql_Head = sql_Head & "iif(t.v8<0 ,(select name from master1 where code in (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))),(select name from master1 where code in (select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)))) as mm, "
            Else

                sql_Head = sql_Head & "CASE WHEN t.v8<0 THEN  (select name from master1 where code in (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)))"
                sql_Head = sql_Head & " else (select name from master1 where code in (select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) End as mm ,"

            End If
            If DatabaseModel = "Acc_Model" Then
                ' narr is the t1 of that same opposite-side line and feeds the short narration
                ' column.
                sql_Head = sql_Head & "iif(t.v8<0 ,((select top 1 t1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))),((select top 1 t1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)))) as narr, "
            Else

                sql_Head = sql_Head & "CASE WHEN t.v8<0 THEN  ((select top 1 t1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)))"
                sql_Head = sql_Head & " else ((select top 1 t1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) End as narr ,"

            End If
            If DatabaseModel = "Acc_Model" Then
                ' Account is the code of that line, later shown as a name or alias. It is NULL
                ' when the voucher has no trantype 0 line of the opposite sign.
                sql_Head = sql_Head & "iif(t.v8<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))) as Account"
            Else
                sql_Head = sql_Head & "CASE WHEN t.v8<0 THEN  (select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode))"
                sql_Head = sql_Head & " else (select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode in (select vchcode from tran2 where mastercode1 = t.mastercode1 and vchcode=t.vchcode)) End as Account"
            End If
            sql_Head = sql_Head & ",(select v12 from master1 where code=t.mastercode1) as opbal"
            sql_Head = sql_Head & " ,(select v6 from master1 where code=t.mastercode1) as DrCr "
            ' Takes all lines of the one account, ungrouped, so an account appearing on two lines
            ' of one voucher yields two rows.
            sql_Head = sql_Head & " from tran2 as t where t.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            If ReportFilters(13) = "N" Then sql_Head = sql_Head & " and t.t3 <>'PDC' "

            sql_Head = sql_Head & " and t.dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
            sql_Head = sql_Head & " order by t.dated,t.vchno,t.vchcode) as v order by dated,vno,vchcode"

            Call Clear_Header_And_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Header3 shows the filter date strings exactly as stored, without formatting.
            Lbl_Header3.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
                If ReportFilters(12) = "N" Then
                    ' Uses the same opening query as the full layout, with no PDC test. Footer4
                    ' gets the figure too, so with no lines in range it keeps showing the opening.
                    Dim OpnQuery As String = "select sum(v12) as opn from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " union all select v8 from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
                    OpnQuery = OpnQuery & "  and dated < " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & ""
                    OpnQuery = OpnQuery & "  )"

                    Dim RST_From_Opening As New ADODB.Recordset
                    RST_From_Opening = QueryExecutor.RunSqlQueryReturn(OpnQuery, 1) ''running for the query which hasv opening
                    While RST_From_Opening.EOF = False
                        Lbl_Header5.Text = "Opening Balance : " & Curr_2Print(RST_From_Opening.Fields("opn").Value, LBL11)
                        Lbl_Footer4.Text = " Closing Amt. : " & Curr_2Print(RST_From_Opening.Fields("opn").Value, LBL11)
                        RST_From_Opening.MoveNext()
                    End While
                End If
            End If


            Dim RST As ADODB.Recordset
            RST = New ADODB.Recordset
            ' Driving recordset for this layout, ordered by date, voucher number and vchcode.
            RST = QueryExecutor.RunSqlQueryReturn(sql_Head, 1)

            ' Sub_TotalAmt is the balance shown on each row, and Final_TotalAmt carries it to the
            ' next row. JJJJ stays 1 until a row is added, so the first row seeds the balance from
            ' the opening.
            Dim Pre_RefBal As String = ""
            Dim Sub_TotalAmt As Double = 0
            Dim Final_TotalAmt As Double = 0
            Dim JJJJ As Integer = 1
            TmpRecCount = 1

            While RST.EOF = False

                PrgressBar.Value = (TmpRecCount / RST.RecordCount) * 100
                TmpRecCount = TmpRecCount + 1

                Dim SQL_RecBal As String
                ' The account is fixed in this branch, so this earlier-movement query returns the
                ' same single row for every line. It applies the PDC rule, unlike the header
                ' opening query.
                SQL_RecBal = " select  sum(v8) as balance"
                SQL_RecBal = SQL_RecBal & " from tran2 where "
                SQL_RecBal = SQL_RecBal & " dated < " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & "" & " "

                SQL_RecBal = SQL_RecBal & "and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "

                If ReportFilters(13) = "N" Then SQL_RecBal = SQL_RecBal & " and t3 <>'PDC' "
                SQL_RecBal = SQL_RecBal & " group by mastercode1"

                Dim RST_RecBal As New ADODB.Recordset
                RST_RecBal = QueryExecutor.RunSqlQueryReturn(SQL_RecBal, 1)
                Dim temp1 As Object = 0

                Dim tempOpen As Object = 0
                Dim RecBalCount As Integer = 1
                While RST_RecBal.EOF = False
                    ' The bar is briefly driven by this inner loop. A single result row sets it to
                    ' 100 until the outer loop sets it again.
                    PrgressBar.Value = (RecBalCount / RST_RecBal.RecordCount) * 100
                    RecBalCount = RecBalCount + 1

                    temp1 = RST_RecBal.Fields("balance").Value
                    RST_RecBal.MoveNext()
                End While

                ' OpeningBalance and tempOpen both hold opBal plus earlier movement. An opBal of
                ' 1000 and earlier movement of -400 give 600.
                Dim OpeningBalance As Object = RST.Fields("opBal").Value + temp1
                tempOpen = RST.Fields("opBal").Value + temp1

                If ReportFilters(12) = "N" Then
                    ' With slot 12 set to N, Header5 is rewritten on every row with this PDC-aware
                    ' figure, replacing the one from the header opening query.
                    Lbl_Header5.Text = "Opening Balance : " & Curr_2Print(tempOpen, LBL11)
                End If

                ' The first row starts from the opening. Every later row continues from
                ' Final_TotalAmt, the balance left by the row before.
                If JJJJ = 1 Then
                    Sub_TotalAmt = OpeningBalance
                Else
                    Sub_TotalAmt = Final_TotalAmt
                End If


                value(0) = ""
                value(1) = ""
                value(2) = ""
                value(3) = ""
                value(4) = ""
                value(5) = ""
                value(6) = ""
                value(7) = ""

                ' Date, type and number appear only when the voucher differs from the previous
                ' row's, so consecutive lines of one voucher show them once.
                If refBal <> RST.Fields("vchcode").Value Then
                    'fetching the items
                    If AppGlobals.Comp_CompanyDateType = MIX_DATE_FORMAT Then
                        value(0) = Change_Date_To_Application_FORMAT(RST.Fields("dated").Value)
                    Else
                        value(0) = Format(RST.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' This branch takes the type from Vchtype2ShortName of vtype, whereas the
                    ' other layouts show the series alias.
                    value(1) = MasterData.Vchtype2ShortName(RST.Fields("vtype").Value)
                    value(2) = Trim(RST.Fields("vno").Value)


                Else
                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(6) = ""
                End If

                refBal = RST.Fields("vchcode").Value


                ' With no counter line, the Account cell is blank under any slot 5 value. A slot 5
                ' value other than Name, PrintName or Alias also leaves it blank.
                If IsDBNull(RST.Fields("account").Value) = True Then
                    If ReportFilters(5) = "Name" Or ReportFilters(5) = "PrintName" Then
                        value(3) = ""
                    ElseIf ReportFilters(5) = "Alias" Then
                        value(3) = ""
                    End If
                Else
                    If ReportFilters(5) = "Name" Or ReportFilters(5) = "PrintName" Then
                        value(3) = MasterData.MasterCode2Name(RST.Fields("account").Value)
                    ElseIf ReportFilters(5) = "Alias" Then
                        value(3) = MasterData.MasterCode2Alias(RST.Fields("account").Value)
                    End If
                End If

                ' A negative v3 goes to Debit and into Throw_Total_Footer(4); a zero or positive
                ' v3 goes to Credit and Throw_Total_Footer(5). Each slot is kept as a Format2
                ' string and treated as 0 when blank.
                If RST.Fields("v3").Value < 0 Then

                    value(4) = Format2((RST.Fields("v3").Value * (-1)), 2)
                    ''Additonal steps
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = Format2(CDbl(Throw_Total_Footer(4)) + CDbl(RST.Fields("v3").Value * (-1)), 2)

                    value(5) = " "
                Else
                    value(5) = Format2(RST.Fields("v3").Value, 2)
                    ''Additonal steps
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = Format2(CDbl(Throw_Total_Footer(5)) + CDbl(RST.Fields("v3").Value), 2)
                    value(4) = " "
                End If

                'The Code of Sub Total Amount & Final Total Amount

                If (RST.Fields("v3").Value < 0 And RST.Fields("DrCr").Value = 2) Or (RST.Fields("DrCr").Value = 0) Then
                    ' Every branch adds v3 the same way; they differ only in which sign and DrCr
                    ' pairs they accept. From a balance of 600, a line of -250 gives 350 and a
                    ' following line of 100 gives 450. A line of 0 with DrCr 1 or 2 matches no
                    ' branch and adds nothing. A DrCr outside 0, 1 and 2 also matches no branch,
                    ' so that line's amount is shown but left out of the balance.
                    Final_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    Sub_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    JJJJ = 2
                ElseIf RST.Fields("v3").Value < 0 And RST.Fields("DrCr").Value = 1 Then
                    Final_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    Sub_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    JJJJ = 2
                ElseIf (RST.Fields("v3").Value > 0 And RST.Fields("DrCr").Value = 2) Or (RST.Fields("DrCr").Value = 0) Then
                    Final_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    Sub_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    JJJJ = 2
                ElseIf RST.Fields("v3").Value > 0 And RST.Fields("DrCr").Value = 1 Then
                    Final_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    Sub_TotalAmt = Sub_TotalAmt + RST.Fields("v3").Value
                    JJJJ = 2
                End If

                ' The formatted balance fills both the Balance cell and Footer4, so after the loop
                ' the footer holds the last row's balance.
                Dim GGGG As Object = Curr_2Print(Sub_TotalAmt, LBL11)

                value(6) = GGGG
                If ReportFilters(8) = "Y" Then
                    value(7) = ""
                    ' A NULL narr becomes an empty string before it is stored.
                    value(7) = If(IsDBNull(RST.Fields("narr").Value), "", RST.Fields("narr").Value)
                End If

                Lbl_Footer4.Text = " Closing Amt. : " & GGGG

                lvi = New ListViewItem(value)
                ' The Tag uses vtype here because this query renames vchtype.
                lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                MastList.Items.Add(lvi)


                If ReportFilters(7) = "Y" Then 'for narration1
                    temp2 = "select narration1 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    ' TmpRecCount is also the outer loop's counter. Resetting it here means the
                    ' next outer progress value is computed from the count this loop leaves
                    ' behind.
                    TmpRecCount = 1
                    While RecT2.EOF = False
                        PrgressBar.Value = (TmpRecCount / RecT2.RecordCount) * 100

                        TmpRecCount = TmpRecCount + 1
                        If Len(RecT2.Fields("narration1").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT2.Fields("narration1").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                            MastList.Items.Add(lvi)
                        End If

                        RecT2.MoveNext()

                    End While


                    temp2 = "select narration2 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT3 As ADODB.Recordset
                    RecT3 = New ADODB.Recordset
                    RecT3 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    TmpRecCount = 1
                    While RecT3.EOF = False
                        PrgressBar.Value = (TmpRecCount / RecT3.RecordCount) * 100
                        TmpRecCount = TmpRecCount + 1

                        If Len(RecT3.Fields("narration2").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT3.Fields("narration2").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                            MastList.Items.Add(lvi)
                        End If

                        RecT3.MoveNext()

                    End While
                End If
                '*********************************************************
                If ReportFilters(10) = "Y" Then
                    temp2 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,(select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit,v145,  v1, v2,v11, v3,trantype,v7 from tran2 "
                    temp2 = temp2 & " where trantype in (1 , 2) and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                    temp2 = temp2 & " order by trantype,srno"

                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)

                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        If RecT2.Fields("trantype").Value = 1 Then

                            value(3) = RecT2.Fields("ItemName").Value & " : " & Format2((RecT2.Fields("v145").Value * (-1)), 2) & " " & RecT2.Fields("unit").Value & " @ " & Format2(RecT2.Fields("v2").Value, 2) & " = " & Format2(RecT2.Fields("v11").Value, 2)

                        ElseIf RecT2.Fields("trantype").Value = 2 Then
                            If RecT2.Fields("v7").Value = 0 Then
                                value(3) = RecT2.Fields("ItemName").Value & " = " & Format2(RecT2.Fields("v3").Value, 2)
                            Else
                                If RecT2.Fields("v7").Value <> 0 Then value(3) = RecT2.Fields("ItemName").Value & " @ " & Format2(RecT2.Fields("v7").Value, 2) & " % = " & Format2(RecT2.Fields("v3").Value, 2)
                            End If
                        End If

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                        MastList.Items.Add(lvi)
                        RecT2.MoveNext()

                    End While

                    ' This layout's summary amount is the summed v3 of trantype 1 lines with the
                    ' sign reversed, not the tran1 voucher amount. For example, v3 totals of -300
                    ' print as 300.
                    temp2 = "select sum(v145) as totalqty ,sum(v3) as amount from tran2 "
                    temp2 = temp2 & " where trantype = 1 and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                    temp2 = temp2 & " group by vchcode"
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""

                        value(3) = "**** Total Qty = " & Format2((RecT2.Fields("totalqty").Value * (-1)), 2) & " Unit : Amt. = " & Format2((RecT2.Fields("amount").Value * (-1)), 2) & " **** "

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()
                    End While
                End If

                If ReportFilters(11) = "Y" Then
                    'fetching the cheque detail
                    temp2 = "select method,refno,amount,duedate,dc from masteropening "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False

                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        Dim D As Object = 0
                        If RecT2.Fields("dc").Value = 1 Then
                            D = RecT2.Fields("amount").Value & " Dr."
                        Else
                            D = RecT2.Fields("amount").Value & " Cr."
                        End If


                        value(3) = RecT2.Fields("method").Value & " : " & RecT2.Fields("refno").Value & " Amt. " & D & " Due Date : " & RecT2.Fields("duedate").Value

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Blue
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()

                    End While
                End If

                If ReportFilters(9) = "Y" Then 'for optional
                    temp2 = "select srno,caption  from  masteroptional"
                    temp2 = temp2 & " where  mastercode=" & RST.Fields("SeriesCode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    Dim OptSrNo As String = "aaaaaaaaaa"
                    While RecT2.EOF = False

                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        OptSrNo = RecT2.Fields("srno").Value

                        Dim Sql_Optional As String
                        Sql_Optional = "select " & OptSrNo & " as opt from  vchotherinfo"
                        Sql_Optional = Sql_Optional & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                        Dim RstOptional As ADODB.Recordset
                        RstOptional = New ADODB.Recordset
                        RstOptional = QueryExecutor.RunSqlQueryReturn(Sql_Optional, 1)


                        While RstOptional.EOF = False

                            value(3) = RecT2.Fields("caption").Value & " : " & RstOptional.Fields("opt").Value
                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("seriescode").Value & ";" & RST.Fields("vtype").Value & ";"
                            MastList.Items.Add(lvi)

                            RstOptional.MoveNext()
                        End While
                        RecT2.MoveNext()

                    End While
                End If
                RST.MoveNext()
            End While

        ElseIf ReportFilters(6) = "Single Account (Auto)" Then
            ' SrNo holds the running balance of the current account block in this branch.
            Dim SrNo As Double = 0
            Dim sql_Head As String
            Dim temp2 As String
            Dim ac1 As String
            ' Scope conditions are the same as in the full layout. ONE never reaches this branch,
            ' because ONE with this layout takes the branch above.
            ac1 = Change_MultipleString_IntoSeries(ReportFilters(1), False)
            If ReportFilters(0) = "GROUP" Then
                account = " in (select code from master1 where parentgrp in (" & ac1 & "-1) ) "
            ElseIf ReportFilters(0) = "ALL" Then
                account = " in (select code from master1 where mastertype=2) "
            ElseIf ReportFilters(0) = "SELECTED" Then
                account = " in (" & AppGlobals.TempSelectedAccount & ") "
            End If

            ' Returns one row per tran2 line of the chosen accounts, ungrouped. Each row carries
            ' FirstParty, opBal, DrCr, the line's t1, and, as Account, the code of an
            ' opposite-side line of the same voucher.
            sql_Head = " select * from (select SeriesCode,dated,vchtype,vchno,vchcode,"
            sql_Head = sql_Head & " (select Name from master1 where code=tran2.mastercode1) as FirstParty ,(select v12 from master1 where code= tran2.mastercode1) as opBal"
            If DatabaseModel = "Acc_Model" Then
                ' Applies the same counter-line rule as the single-account query, written with
                ' aliased correlated subqueries. The iif and CASE WHEN forms must be kept in step.
                sql_Head = sql_Head & "  , iif(v8<0 ,(select top 1 t1.mastercode1 from tran2 as t1 where t1.v8>0 and t1.trantype = 0 and t1.vchcode=tran2.vchcode),(select top 1 t2.mastercode1 from tran2 as t2 where t2.v8<0 and t2.trantype = 0 and t2.vchcode=tran2.vchcode)) AS Account"
            Else
                sql_Head = sql_Head & "  , CASE WHEN v8<0 THEN (select top 1 t1.mastercode1 from tran2 as t1 where t1.v8>0 and t1.trantype = 0 and t1.vchcode=tran2.vchcode)"
                sql_Head = sql_Head & " else (select top 1 t2.mastercode1 from tran2 as t2 where t2.v8<0 and t2.trantype = 0 and t2.vchcode=tran2.vchcode) End AS Account"
            End If

            sql_Head = sql_Head & " ,v8 as v3,t1,mastercode1 "
            sql_Head = sql_Head & " ,(select v6 from master1 where code=tran2.mastercode1) as DrCr "
            sql_Head = sql_Head & " from tran2 where"
            sql_Head = sql_Head & " dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & " "

            sql_Head = sql_Head & "and mastercode1 " & account & ""

            If ReportFilters(13) = "N" Then sql_Head = sql_Head & " and t3 <>'PDC' "
            ' FirstParty orders the final result; within one account rows follow date, voucher
            ' number and vchcode.
            sql_Head = sql_Head & " order by mastercode1  DESC,dated,vchno,vchcode ) as v order by FirstParty,dated,vchno,vchcode"

            Call Clear_Header_And_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Here Header5 shows formatted dates, while the full layout's multi-account scopes
            ' show them unformatted.
            If AppGlobals.Comp_CompanyDateType = MIX_DATE_FORMAT Then
                Lbl_Header5.Text = "Date From : " & Change_Date_To_Application_FORMAT(ReportFilters(3)) & " To : " & Change_Date_To_Application_FORMAT(ReportFilters(4))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "AccountName : All Account"
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header4.Text = "AccountName : Selected"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "AccountGroup : " & ReportFilters(1)
            End If

            Dim RST As ADODB.Recordset
            RST = New ADODB.Recordset
            RST = QueryExecutor.RunSqlQueryReturn(sql_Head, 1)

            Dim Pre_RefBal As String = ""
            TmpRecCount = 1

            While RST.EOF = False
                PrgressBar.Value = (TmpRecCount / RST.RecordCount) * 100
                TmpRecCount = TmpRecCount + 1

                value(0) = ""
                value(1) = ""
                value(2) = ""
                value(3) = ""
                value(4) = ""
                value(5) = ""
                value(6) = ""
                value(7) = ""

                If prefirst <> RST.Fields("FirstParty").Value Then

                    ' Scope is never ONE in this branch, so only cnt decides whether the previous
                    ' block is closed.
                    If ReportFilters(0) <> "ONE" Then
                        If cnt = 2 Then
                            value(3) = "----------------------------------------"
                            value(4) = ""
                            value(5) = ""
                            value(6) = "----------------"
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                            If ReportFilters(14) = "Y" Then
                                value(3) = "Total/Closing Balance"
                                value(4) = Format2(openingBal, 2)
                                value(5) = Format2(closingBal, 2)
                                ' The closing balance here is SrNo, the running balance of the
                                ' block being closed.
                                value(6) = Curr_2Print(SrNo, LBL11)
                            Else
                                value(3) = "Closing Balance"
                                value(6) = Curr_2Print(SrNo, LBL11)
                            End If
                            SrNo = 0
                            openingBal = 0
                            closingBal = 0
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                            value(3) = "----------------------------------------"
                            value(4) = ""
                            value(5) = ""
                            value(6) = "----------------"
                            lvi = New ListViewItem(value)
                            MastList.Items.Add(lvi)
                        End If
                    End If

                    Dim SQL_RecBal As String
                    ' Earlier movement of the new account under the PDC rule. The GROUP BY on a
                    ' single code returns at most one row.
                    SQL_RecBal = " select  sum(v8) as balance"
                    SQL_RecBal = SQL_RecBal & " from tran2 where "
                    SQL_RecBal = SQL_RecBal & " dated < " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & "" & " "

                    SQL_RecBal = SQL_RecBal & "and mastercode1 =   " & RST.Fields("mastercode1").Value & " "
                    If ReportFilters(13) = "N" Then SQL_RecBal = SQL_RecBal & " and t3 <>'PDC' "
                    SQL_RecBal = SQL_RecBal & " group by mastercode1"

                    Dim RST_RecBal As New ADODB.Recordset
                    RST_RecBal = QueryExecutor.RunSqlQueryReturn(SQL_RecBal, 1)
                    Dim temp1 As Object = 0
                    ' OpeningBalance drives the printed opening row and the block's debit and
                    ' credit sums. SrNo is set to the same opBal plus earlier movement and starts
                    ' the running balance regardless of slot 12.
                    Dim OpeningBalance As Object = RST.Fields("opBal").Value

                    While RST_RecBal.EOF = False
                        temp1 = RST_RecBal.Fields("balance").Value
                        OpeningBalance = OpeningBalance + temp1
                        RST_RecBal.MoveNext()
                    End While

                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(3) = ""
                    value(4) = ""
                    value(5) = ""
                    value(6) = ""
                    value(7) = ""

                    SrNo = RST.Fields("opBal").Value + temp1

                    ' The heading row is printed for every block, because all scopes that reach
                    ' here list several accounts.
                    value(3) = " *** " & RST.Fields("FirstParty").Value & " ***    "

                    lvi = New ListViewItem(value)
                    lvi.ForeColor = Color.Tomato
                    MastList.Items.Add(lvi)

                    value(0) = ""
                    value(1) = ""
                    value(2) = ""
                    value(3) = ""
                    value(4) = ""
                    value(5) = ""
                    value(6) = ""
                    value(7) = ""
                    ' Opening row when slot 12 is N. For example, an opening of -600 shows 600
                    ' under Debit and adds 600 to openingBal.
                    If ReportFilters(12) = "N" Then
                        value(3) = "Opening Balance"
                        If OpeningBalance < 0 Then
                            value(4) = Format2((OpeningBalance * (-1)), 2)
                            openingBal = openingBal + CDbl(OpeningBalance * (-1))
                        Else
                            value(5) = Format2(OpeningBalance, 2)
                            closingBal = closingBal + CDbl(OpeningBalance)
                        End If
                        value(6) = " "

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Blue
                        MastList.Items.Add(lvi)
                    End If
                End If

                value(0) = ""
                value(1) = ""
                value(2) = ""
                value(3) = ""
                value(4) = ""
                value(5) = ""
                value(6) = ""
                value(7) = ""
                ' Marks an open block, so closing lines will be written.
                cnt = 2

                ' Updated after the break test, so the next row compares with this account's name.
                prefirst = RST.Fields("FirstParty").Value

                ' Every line shows its own date, series alias and number, because this layout does
                ' not compare vchcode with the previous row.
                If AppGlobals.Comp_CompanyDateType = MIX_DATE_FORMAT Then
                    value(0) = Change_Date_To_Application_FORMAT(RST.Fields("dated").Value)
                Else
                    value(0) = Format(RST.Fields("dated").Value, "dd-MM-yyyy")
                End If
                value(1) = MasterData.MasterCode2Alias(RST.Fields("SeriesCode").Value)
                value(2) = Trim(RST.Fields("vchno").Value)

                ' The counter-account cell follows the same Name, PrintName or Alias rule as the
                ' single-account layout, and is blank when no opposite line exists.
                If IsDBNull(RST.Fields("account").Value) = True Then
                    If ReportFilters(5) = "Name" Or ReportFilters(5) = "PrintName" Then
                        value(3) = ""
                    ElseIf ReportFilters(5) = "Alias" Then
                        value(3) = ""
                    End If
                Else
                    If ReportFilters(5) = "Name" Or ReportFilters(5) = "PrintName" Then
                        value(3) = MasterData.MasterCode2Name(RST.Fields("account").Value)
                    ElseIf ReportFilters(5) = "Alias" Then
                        value(3) = MasterData.MasterCode2Alias(RST.Fields("account").Value)
                    End If
                End If

                ' Here zero counts as a debit (<=), so a zero line appears as 0 under Debit. A
                ' line of -250 on a balance of 600 leaves 350 and adds 250 to openingBal.
                If RST.Fields("v3").Value <= 0 Then

                    value(4) = Format2((RST.Fields("v3").Value * (-1)), 2)
                    SrNo = SrNo + RST.Fields("v3").Value
                    openingBal = openingBal + CDbl(RST.Fields("v3").Value * (-1))
                    value(5) = " "
                Else
                    value(5) = Format2(RST.Fields("v3").Value, 2)
                    SrNo = RST.Fields("v3").Value + SrNo
                    closingBal = closingBal + CDbl(RST.Fields("v3").Value)
                    value(4) = " "

                End If

                ' Balance after this line, formatted by Curr_2Print.
                value(6) = Curr_2Print(SrNo, LBL11)

                ' t1 is stored even when the short narration column is absent.
                value(7) = RST.Fields("t1").Value


                lvi = New ListViewItem(value)
                lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvi)

                If ReportFilters(7) = "Y" Then 'for narration1

                    temp2 = "select narration1 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)

                    While RecT2.EOF = False
                        If Len(RecT2.Fields("narration1").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT2.Fields("narration1").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvi)
                        End If
                        RecT2.MoveNext()
                    End While


                    temp2 = "select narration2 from tran1 "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT3 As ADODB.Recordset
                    RecT3 = New ADODB.Recordset
                    RecT3 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT3.EOF = False
                        If Len(RecT3.Fields("narration2").Value) > 0 Then
                            value(0) = ""
                            value(1) = ""
                            value(2) = ""
                            value(3) = ""
                            value(4) = ""
                            value(5) = ""
                            value(6) = ""
                            value(7) = ""
                            value(3) = RecT3.Fields("narration2").Value

                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Blue
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvi)
                        End If
                        RecT3.MoveNext()
                    End While
                End If
                '*********************************************************


                If ReportFilters(10) = "Y" Then
                    temp2 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,(select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit, v145, v1, v2,v11, v3,trantype,v7 from tran2 "
                    temp2 = temp2 & " where trantype in (1 , 2) and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                    temp2 = temp2 & " order by trantype,srno"

                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)

                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        If RecT2.Fields("trantype").Value = 1 Then
                            value(3) = RecT2.Fields("ItemName").Value & " : " & Format2((RecT2.Fields("v145").Value * (-1)), 2) & " " & RecT2.Fields("unit").Value & " @ " & Format2(RecT2.Fields("v2").Value, 2) & " = " & Format2(RecT2.Fields("v11").Value, 2)

                        ElseIf RecT2.Fields("trantype").Value = 2 Then
                            If RecT2.Fields("v7").Value = 0 Then
                                value(3) = RecT2.Fields("ItemName").Value & " = " & Format2(RecT2.Fields("v3").Value, 2)
                            Else
                                If RecT2.Fields("v7").Value <> 0 Then value(3) = RecT2.Fields("ItemName").Value & " @ " & Format2(RecT2.Fields("v7").Value, 2) & " % = " & Format2(RecT2.Fields("v3").Value, 2)
                            End If
                        End If

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()

                    End While
                    ' The summary row uses the tran1 voucher amount, as in the full layout.
                    temp2 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode) as amount from tran2 "
                    temp2 = temp2 & " where trantype = 1 and vchcode=" & RST.Fields("vchcode").Value & "  "
                    If ReportFilters(13) = "N" Then temp2 = temp2 & " and t3 <>'PDC' "
                    temp2 = temp2 & " and dated >= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(3)), 0, False) & " and dated <= " & Change_Date_To_SQL_FORMAT(CDate(ReportFilters(4)), 0, False) & ""
                    temp2 = temp2 & " group by vchcode"

                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        value(3) = "**** Total Qty = " & Format2((RecT2.Fields("totalqty").Value * (-1)), 2) & " Unit : Amt. = " & Format2(RecT2.Fields("amount").Value, 2) & " **** "

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()
                    End While
                End If

                If ReportFilters(11) = "Y" Then
                    'fetching the cheque detail
                    temp2 = "select method,refno,amount,duedate,dc from masteropening "
                    temp2 = temp2 & " where  vchcode=" & RST.Fields("vchcode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        Dim D As Object = 0
                        If RecT2.Fields("dc").Value = 1 Then
                            D = RecT2.Fields("amount").Value & " Dr."
                        Else
                            D = RecT2.Fields("amount").Value & " Cr."
                        End If


                        value(3) = RecT2.Fields("method").Value & " : " & RecT2.Fields("refno").Value & " Amt. " & D & " Due Date : " & RecT2.Fields("duedate").Value

                        lvi = New ListViewItem(value)
                        lvi.ForeColor = Color.Blue
                        lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvi)

                        RecT2.MoveNext()

                    End While
                End If

                If ReportFilters(9) = "Y" Then 'for optional
                    temp2 = "select srno,caption  from  masteroptional"
                    temp2 = temp2 & " where  mastercode=" & RST.Fields("SeriesCode").Value & "  "
                    Dim RecT2 As ADODB.Recordset
                    RecT2 = New ADODB.Recordset
                    RecT2 = QueryExecutor.RunSqlQueryReturn(temp2, 1)
                    Dim OptSrNo As String = "aaaaaaaaaa"
                    While RecT2.EOF = False
                        value(0) = ""
                        value(1) = ""
                        value(2) = ""
                        value(3) = ""
                        value(4) = ""
                        value(5) = ""
                        value(6) = ""
                        value(7) = ""
                        OptSrNo = RecT2.Fields("srno").Value


                        Dim Sql_Optional As String
                        Sql_Optional = "select " & OptSrNo & " as opt from  vchotherinfo"
                        Sql_Optional = Sql_Optional & " where  vchcode=" & RST.Fields("vchcode").Value & "  "

                        Dim RstOptional As ADODB.Recordset
                        RstOptional = New ADODB.Recordset
                        RstOptional = QueryExecutor.RunSqlQueryReturn(Sql_Optional, 1)

                        While RstOptional.EOF = False

                            value(3) = RecT2.Fields("caption").Value & " : " & RstOptional.Fields("opt").Value
                            lvi = New ListViewItem(value)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = RST.Fields("vchcode").Value & ";" & RST.Fields("SeriesCode").Value & ";" & RST.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvi)

                            RstOptional.MoveNext()
                        End While

                        RecT2.MoveNext()
                    End While
                End If
                '=====
                RST.MoveNext()
            End While

            ' Closes the last account, since the break only fires on a change of name. This is
            ' skipped when there were no rows.
            If cnt = 2 Then
                value(0) = ""
                value(1) = ""
                value(2) = ""
                value(3) = ""
                value(4) = ""
                value(5) = ""
                value(6) = ""
                value(7) = ""
                value(3) = "----------------------------------------"
                value(4) = ""
                value(5) = ""
                value(6) = "----------------"
                lvi = New ListViewItem(value)
                MastList.Items.Add(lvi)
                ' The last block closes with the same separator and balance lines as at a name
                ' change.
                If ReportFilters(14) = "Y" Then
                    value(3) = "Total/Closing Balance"
                    value(4) = Format2(openingBal, 2)
                    value(5) = Format2(closingBal, 2)
                    value(6) = Curr_2Print(SrNo, LBL11)
                Else
                    value(3) = "Closing Balance"
                    value(6) = Curr_2Print(SrNo, LBL11)
                End If
                SrNo = 0
                openingBal = 0
                closingBal = 0
                lvi = New ListViewItem(value)
                MastList.Items.Add(lvi)
                value(3) = "----------------------------------------"
                value(4) = ""
                value(5) = ""
                value(6) = "----------------"
                lvi = New ListViewItem(value)
                MastList.Items.Add(lvi)
            End If
        End If

        '===============================end
        End If

        ' Reached on both the abort path and the rebuild path. The abort flags are raised, the
        ' progress bar is hidden, and pending window messages are processed.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
