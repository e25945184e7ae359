' Builds a monthly party-wise sales grid in a ListView: one row per party, and for each of twelve
' months counted from the company's books-from date either an amount column or a quantity and
' amount pair, followed by total columns. The ReportFilters list drives the whole report: which
' accounts, items and MC codes are matched, which quantity unit is summed, whether GSTIN and
' quantity columns appear, and what the header labels say. One SQL query returns one row per
' voucher, ordered by party code. The loop folds consecutive rows of the same party into month
' accumulators and into the string array behind the current row, and adds that row to the list
' when the party code changes and once more after the last record. Footer totals are kept as
' strings in Throw_Total_Footer, indexed like the row cells, and grow with every record across all
' parties.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' The ReportFilters positions read here are: 0 account mode, 1 account group, 2 account name
    ''' or category, 3 item mode, 4 item group, 5 item name or category, 6 MC mode, 7 MC group, 8 MC
    ''' name, 9 and 10 the from and to dates, 11 the master1 column used as the party name, 12 the
    ''' quantity unit, 13 the GSTIN switch and 14 the quantity switch. Modes are compared as "ONE",
    ''' "GROUP", "ALL", "SELECTED" or "CATEGORY", and switches as "Y" or "N". ReportReload and
    ''' Throw_Total_Footer are ByRef, so the caller sees the changes made to them.
    ''' </summary>
    Public Sub loadSale_Analysis_PartyWise_Month11(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ReportReload works as a one-shot latch. The first call sets it True in the Else branch.
        ' A later call made while RefreshReport is ticked and the latch is still True does not
        ' rebuild anything: it raises both AppGlobals flags, hides the progress bar and returns,
        ' leaving the list as it was.
        If (RefreshReport.Checked And ReportReload = True) Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else
            ' Setting the latch here, before any work is done, means even a run that later exits
            ' on abort counts as loaded for the check above.
            ReportReload = True : LableHading.Text = "Party Wise Sales (Monthly)"
        End If
        ' This variable is filled only when accounts are chosen by group. It is read only by the
        ' account GROUP filter in the query, where the codes from AccountGroupCodes are placed
        ' inside an IN list.
        Dim ItemGroupList As String = ""
        If ReportFilters.Item(0) = "GROUP" Then
            ItemGroupList = AccountGroupCodes(ReportFilters.Item(1), False)
        End If

        ' Rows and columns are both cleared because the column set depends on the GSTIN and
        ' quantity switches, which can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' loadHeadingHeader receives the four header labels, the four footer labels and the footer
        ' totals array before the columns are built. The specific header labels are then
        ' overwritten further down.
        loadHeadingHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Only slots 0 to 11 of each array are used. MonthArr holds the column captions and
        ' MonthNo holds the calendar month numbers that the query rows are matched against.
        Dim MonthArr(12) As Object, MonthNo(12) As Object
        Dim TmpDate As Date
        ' The twelve report months always start at the books-from date, not at the from date in
        ' the filters.
        TmpDate = AppGlobals.Comp_BooksFrom
        Dim tmpCntr As Integer
        For tmpCntr = 0 To 11
            ' Each slot is the books-from date moved on by tmpCntr months. For a books-from date
            ' in April, slot 0 is captioned with the first three letters of April's name and gets
            ' MonthNo 4, slot 9 gets 1, and slot 11 gets 3. The caption text comes from MonthName,
            ' so it follows the current culture.
            MonthArr(tmpCntr) = Mid(MonthName(Month(DateAdd(DateInterval.Month, tmpCntr, TmpDate))), 1, 3) : MonthNo(tmpCntr) = Month(DateAdd(DateInterval.Month, tmpCntr, TmpDate))
        Next
        Dim fromDate As String
        fromDate = ReportFilters.Item(9)
        Dim fromDateMonth As String
        fromDateMonth = ReportFilters.Item(10)
        Dim ToDate As String
        ToDate = ""
        For tmpCntr = 0 To 11
            If fromDate = MonthName(Month(DateAdd(DateInterval.Month, tmpCntr, TmpDate))) Then
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    ToDate = "(dated >= #" & DateAdd(DateInterval.Month, tmpCntr, TmpDate) & "# "
                Else
                    ToDate = "(dated >= '" & DateAdd(DateInterval.Month, tmpCntr, TmpDate) & "' "
                End If
                Exit For
            End If
        Next
        For tmpCntr = 0 To 11
            If fromDateMonth = MonthName(Month(DateAdd(DateInterval.Month, tmpCntr, TmpDate))) Then
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    ToDate = ToDate & " and dated" & " < #" & DateAdd(DateInterval.Month, tmpCntr + 1, TmpDate) & "# )"
                Else
                    ToDate = ToDate & " and dated" & " < '" & DateAdd(DateInterval.Month, tmpCntr + 1, TmpDate) & "' )"
                End If
                Exit For
            End If
        Next
        Dim RSet As New ADODB.Recordset
        ' Column order must match the tmpstr indexes written in the loop: the name is at 0, GSTIN
        ' (when shown) at 1, and month cells start right after.
        MastList.Columns.Add("Account Name", 180, HorizontalAlignment.Left)
        If ReportFilters.Item(13) = "Y" Then MastList.Columns.Add("GSTIN ", 90, HorizontalAlignment.Left)
        ' In quantity mode, month slot k gets a quantity column and an amount column. Without
        ' GSTIN these are cells 2k+1 and 2k+2, with totals at 25 and 26. With GSTIN everything
        ' moves right by one, so the month cells are 2k+2 and 2k+3 and the totals are 26 and 27.
        If ReportFilters.Item(14) = "Y" Then
            MastList.Columns.Add(MonthArr(0) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(1) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(2) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(3) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(4) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(5) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(6) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(7) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(8) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(9) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(10) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(11) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(14) = "N" Then
            MastList.Columns.Add(MonthArr(0), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(1), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(2), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(3), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(4), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(5), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(6), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(7), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(8), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(9), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(10), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MonthArr(11), 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        End If
        ' Details view is needed for the columns to show, and FullRowSelect makes a click anywhere
        ' on a row select the whole party row.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The settings key is specific to this report. The call is made after all columns exist,
        ' so it can work on the final column set.
        loadMastListSettings("SalesPartyWiseStandardMonthly", MastList)
        ' tmpstr holds the cells of the row being built and is reused for every party. The JAN_ to
        ' DEC_ accumulators stand for month slots 0 to 11 counted from the books-from month, so
        ' with an April start JAN_amt collects April. LastRowQty and LastRowAmt hold the party's
        ' running totals.
        Dim tmpstr(100) As String, tmpList As ListViewItem, TmpQuery As String, LastRowQty As Double, LastRowAmt As Double, JAN_Qty As Double, FEB_Qty As Double, MAR_Qty As Double, APR_Qty As Double, MAY_Qty As Double, JUN_Qty As Double, JUL_Qty As Double, AUG_Qty As Double, SEP_Qty As Double, OCT_Qty As Double, NOV_Qty As Double, DEC_Qty As Double, JAN_amt As Double, FEB_amt As Double, MAR_amt As Double, APR_amt As Double, MAY_amt As Double, JUN_amt As Double, JUL_Amt As Double, AUG_amt As Double, SEP_amt As Double, OCT_amt As Double, NOV_amt As Double, DEC_amt As Double
        ' tmpList starts as an empty item, so it is never Nothing. The loop replaces it with a
        ' fresh item after every record.
        tmpList = New ListViewItem
        loadHeadingHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 4 describes the item selection; each item mode shows the group or name that the
        ' same mode uses in the query filter.
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(5)
        End If
        ' Header 2 describes the account selection. ONE and CATEGORY both take their text from
        ' position 2, and GROUP takes it from position 1.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
        End If
        ' Header 3 describes the MC selection. Only four modes are handled here, and CATEGORY has
        ' no MC text.
        If ReportFilters.Item(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(8)
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters.Item(7)
        ElseIf ReportFilters.Item(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If

        ' Both dates are parsed with CDate from the filter strings. They go through
        ' FormatCompanyDate when the company uses the alternate calendar type, and through a fixed
        ' dd-MM-yyyy pattern otherwise.
        If AppGlobals.Comp_CompanyDateType = AltCalendarType Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters.Item(9))) & " To : " & FormatCompanyDate(CDate(ReportFilters.Item(10)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(10)), "dd-MM-yyyy")

        End If
        TmpQuery = "    select "
        ' The Acc_Model query leaves the month column without an alias. The loop therefore reads
        ' it by position, as Fields(0), so both forms work the same way.
        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            TmpQuery = TmpQuery & "  month(dated), "
        Else
            TmpQuery = TmpQuery & "  month(dated) as m, "
        End If
        ' The party display column is taken from position 11 of the filters and placed into the
        ' subquery as written, so the caller decides which master1 column becomes the row caption.
        ' v1 is returned separately as partycode so that rows can be grouped by code and not by
        ' name.
        TmpQuery = TmpQuery & "  (select  " & ReportFilters.Item(11) & "  from master1 as m where m.code=tran1.v1) as party,v1 as partycode,"
        ' The GSTIN comes from column t10 of the party's master1 row and may be null. The loop
        ' leaves the cell empty in that case.
        TmpQuery = TmpQuery & "  (select t10 from master1 where code=tran1.v1) as gstin,"
        ' The amount is the sum of v151 over all tran2 lines of the voucher. A voucher with no
        ' lines gives null here, and the loop then skips that record's totals.
        TmpQuery = TmpQuery & " (select sum(v151) from tran2 as t where t.vchcode=tran1.vchcode) as amt,"
        ' Position 12 picks which quantity column is summed ("Main" v145, "Alternate" v146, "Sub"
        ' v147). Each is multiplied by -1 in SQL, so a line holding -5 contributes +5 to qty.
        If ReportFilters.Item(12) = "Main" Then
            TmpQuery = TmpQuery & " (select sum(v145 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        ElseIf ReportFilters.Item(12) = "Alternate" Then
            TmpQuery = TmpQuery & "  (select sum(v146 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        ElseIf ReportFilters.Item(12) = "Sub" Then
            TmpQuery = TmpQuery & "  (select sum(v147 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        End If
        ' Only vouchers whose vchtype is 9 or 3 are read. Each later filter is appended with AND.
        TmpQuery = TmpQuery & "  from tran1 where vchtype in(9,3)  "
        If ReportFilters.Item(0) = "ONE" Then 'on accounts
            ' Single quotes in the typed name are doubled before it is placed between quotes, and
            ' both the name and the alias columns are matched, so either one selects the account.
            TmpQuery = TmpQuery & " and v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "')) "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            ' The -1 written after the returned codes gives the IN list a final element. When the
            ' helper returns nothing, the list is just (-1).
            TmpQuery = TmpQuery & " and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & ItemGroupList & " -1 )) "
        ElseIf ReportFilters.Item(0) = "ALL" Then
            TmpQuery = TmpQuery & " "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedAccount is placed into the IN list as it is, so it must already be a
            ' comma-separated code list.
            TmpQuery = TmpQuery & " and v1 in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            ' The category name is turned into a code through MasterName2Code, and the parties are
            ' then taken from mastercategory rows that carry that code.
            TmpQuery = TmpQuery & " and v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ") "
        End If
        ' The item filters also test v1, with master1 rows of mastertype 6, and they are joined to
        ' the account filter with AND. The ALL item mode adds nothing.
        If ReportFilters.Item(3) = "ONE" Then 'on item
            TmpQuery = TmpQuery & "  and v1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "') ) "
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            TmpQuery = TmpQuery & " and v1 in (select code from master1 where mastertype=6 and parentgrp in (" & ItemGroupCodes(ReportFilters.Item(4)) & "-1))  "
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            TmpQuery = TmpQuery & " and v1 in (" & AppGlobals.TempSelectedItem & ")  "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            TmpQuery = TmpQuery & " and v1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 121, 0) & ")"
        End If
        ' The MC filters test column v2 against master1 rows of mastertype 11, using the same
        ' quoting and -1 handling as the account filters.
        If ReportFilters.Item(6) = "ONE" Then
            TmpQuery = TmpQuery & " and  v2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "') ) "
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            TmpQuery = TmpQuery & " and v2 in (select code from master1 where mastertype=11 and parentgrp in (" & McGroupCodes(ReportFilters.Item(7)) _
                     & "-1)) "
        ElseIf ReportFilters.Item(6) = "ALL" Then
            TmpQuery = TmpQuery & ""
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            TmpQuery = TmpQuery & " and v2 in (" & AppGlobals.TempSelectedMC & ") "

        End If
        ' Grouping on vchcode as well as date and party gives one row per voucher. Ordering by v1
        ' keeps each party's vouchers together, which the change-of-party logic in the loop
        ' depends on. The query is run with RunSqlQueryReturn right after this.
        TmpQuery = TmpQuery & " group by dated,v1,vchcode,month(dated) order by v1 "
        'For qty
        RSet = QueryExecutor.RunSqlQueryReturn(TmpQuery, 1)
        ' The variables declared here are not read anywhere else in this method.
        Dim blankText As String = ""
        Dim LastPartyCode As Long
        ' The large literal means that no party has been seen yet. ProgressCounter is not declared
        ' in this method, so it lives elsewhere in the class and is reset to 1 for each run.
        LastPartyCode = 999999999999999999 : Dim blankEmpty As Object = "" : ProgressCounter = 1
        ' With no records nothing is added, and the list keeps only its columns and headers before
        ' the flags are set at the end.
        If RSet.RecordCount <> 0 Then
            Do While RSet.EOF = False
                ' The abort flag is checked once per record. Exiting here skips the pending row,
                ' the final add and the closing flag and progress-bar steps.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' For example, with 200 records the 50th record sets the bar to 25. Because
                ' ProgressCounter starts at 1 and is used before it is increased, the last record
                ' sets exactly 100.
                PrgressBar.Value = ((ProgressCounter / RSet.RecordCount) * 100) : ProgressCounter = ProgressCounter + 1
                ' This runs for the first record and whenever the party code changes. Because rows
                ' are ordered by v1, a change means the previous party has no more vouchers.
                If (LastPartyCode = 999999999999999999 Or LastPartyCode <> RSet.Fields("partycode").Value) Then
                    ' tmpList holds the finished row of the previous party, built after its last
                    ' record, so it is added before the cells are cleared. On the first record
                    ' there is no previous row and nothing is added.
                    If LastPartyCode <> 999999999999999999 Then MastList.Items.Add(tmpList)
                    ' Only cells 0 to 30 are cleared, which covers the widest layout (GSTIN plus
                    ' quantities, which ends at cell 27).
                    tmpstr(0) = "" : tmpstr(1) = "" : tmpstr(2) = "" : tmpstr(3) = "" : tmpstr(4) = "" : tmpstr(5) = "" : tmpstr(6) = "" : tmpstr(7) = "" : tmpstr(8) = "" : tmpstr(9) = "" : tmpstr(10) = "" : tmpstr(11) = "" : tmpstr(12) = "" : tmpstr(13) = "" : tmpstr(14) = "" : tmpstr(15) = "" : tmpstr(16) = "" : tmpstr(17) = "" : tmpstr(18) = "" : tmpstr(19) = "" : tmpstr(20) = "" : tmpstr(21) = "" : tmpstr(22) = "" : tmpstr(23) = "" : tmpstr(24) = "" : tmpstr(25) = "" : tmpstr(26) = "" : tmpstr(27) = "" : tmpstr(28) = "" : tmpstr(29) = "" : tmpstr(30) = ""
                    ' The footer array is not reset here, because footer totals run across all
                    ' parties.
                    LastRowQty = 0 : LastRowAmt = 0 : JAN_Qty = 0 : FEB_Qty = 0 : MAR_Qty = 0 : APR_Qty = 0 : MAY_Qty = 0 : JUN_Qty = 0 : JUL_Qty = 0 : AUG_Qty = 0 : SEP_Qty = 0 : OCT_Qty = 0 : NOV_Qty = 0 : DEC_Qty = 0 : JAN_amt = 0 : FEB_amt = 0 : MAR_amt = 0 : APR_amt = 0 : MAY_amt = 0 : JUN_amt = 0 : JUL_Amt = 0 : AUG_amt = 0 : SEP_amt = 0 : OCT_amt = 0 : NOV_amt = 0 : DEC_amt = 0
                End If
                ' The caption and GSTIN are set only once per party, from its first voucher. Later
                ' vouchers of the same party only update month and total cells.
                If LastPartyCode <> RSet.Fields("partycode").Value Then
                    tmpstr(0) = RSet.Fields("party").Value
                    If ReportFilters.Item(13) = "Y" Then
                        ' A null GSTIN leaves cell 1 as the empty string set by the reset.
                        If Not IsDBNull(RSet.Fields("gstin").Value) Then tmpstr(1) = RSet.Fields("gstin").Value
                    End If
                End If
                ' A voucher without item lines has no quantity or amount, and adds nothing.
                If Not IsDBNull(RSet.Fields("amt").Value) Then
                ' The footer adds what this voucher brings, not the party's running sums.
                Dim SignedAmt As Double = If(ReportFilters.Item(14) = "Y" And RSet.Fields("qty").Value < 0, RSet.Fields("amt").Value * -1, RSet.Fields("amt").Value)
                ' SignedAmt, set just above, is the amount with its sign flipped when quantities
                ' are shown and the voucher's qty is negative; otherwise it is the amount as it
                ' is. The month number in Fields(0) is matched against the twelve slots in order,
                ' and only the matching slot's branch runs. Inside each slot, the GSTIN and
                ' quantity switches choose which cell and footer index are written.
                If RSet.Fields(0).Value = MonthNo(0) Then
                    ' Amount-only without GSTIN: the month cell and its footer take the amount
                    ' with its sign flipped, while LastRowAmt takes it as returned. For slot 0,
                    ' cell 1 and footer 1 are written.
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        JAN_amt = JAN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(1) = ConvDoubleToStr(JAN_amt, 2)
                        ' An empty footer slot is set to 0 first, so that CDbl can read it. Every
                        ' footer write below follows this step.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = ConvDoubleToStr(CDbl(Throw_Total_Footer(1)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' With quantities, qty is added to both the month quantity and the party's
                        ' row quantity. For slot 0 without GSTIN, the quantity goes to cell 1 and
                        ' the amount to cell 2.
                        JAN_Qty = JAN_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        ' The amount follows the sign of the voucher quantity. For example, qty -2
                        ' with amt 500 adds -500 to both the month and the row amount, while qty 3
                        ' with amt 300 adds +300.
                        If RSet.Fields("qty").Value < 0 Then JAN_amt = JAN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JAN_amt = JAN_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(1) = ConvDoubleToStr(JAN_Qty, 2) : If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = ConvDoubleToStr(CDbl(Throw_Total_Footer(1)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(2) = ConvDoubleToStr(JAN_amt, 2) : If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        ' The footer amount uses SignedAmt, so it moves by the same signed value
                        ' as the month cell did for this voucher.
                        Throw_Total_Footer(2) = ConvDoubleToStr(CDbl(Throw_Total_Footer(2)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        ' Amount-only with GSTIN: cell 1 holds the GSTIN, so slot 0's amount goes
                        ' to cell 2 and footer 2.
                        JAN_amt = JAN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(2) = ConvDoubleToStr(JAN_amt, 2) : If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = ConvDoubleToStr(CDbl(Throw_Total_Footer(2)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Quantity and GSTIN: slot 0 uses cell 2 for quantity and cell 3 for
                        ' amount, with footers 2 and 3.
                        JAN_Qty = JAN_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then JAN_amt = JAN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JAN_amt = JAN_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(2) = ConvDoubleToStr(JAN_Qty, 2) : If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = ConvDoubleToStr(CDbl(Throw_Total_Footer(2)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(3) = ConvDoubleToStr(JAN_amt, 2) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = ConvDoubleToStr(CDbl(Throw_Total_Footer(3)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(1) Then
                    ' Slot 1 uses the same four layouts as slot 0, with each cell moved one place
                    ' in amount-only mode and two places in quantity mode.
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        FEB_amt = FEB_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(2) = ConvDoubleToStr(FEB_amt, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = ConvDoubleToStr(CDbl(Throw_Total_Footer(2)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 1 without GSTIN writes quantity to cell 3 and amount to cell 4,
                        ' which is 2k+1 and 2k+2 with k = 1.
                        FEB_Qty = FEB_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then FEB_amt = FEB_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else FEB_amt = FEB_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(3) = ConvDoubleToStr(FEB_Qty, 2) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = ConvDoubleToStr(CDbl(Throw_Total_Footer(3)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(4) = ConvDoubleToStr(FEB_amt, 2) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = ConvDoubleToStr(CDbl(Throw_Total_Footer(4)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        FEB_amt = FEB_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(3) = ConvDoubleToStr(FEB_amt, 2) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = ConvDoubleToStr(CDbl(Throw_Total_Footer(3)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 1 with GSTIN and quantities writes cells 4 and 5.
                        FEB_Qty = FEB_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then FEB_amt = FEB_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else FEB_amt = FEB_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(4) = ConvDoubleToStr(FEB_Qty, 2) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = ConvDoubleToStr(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(5) = ConvDoubleToStr(FEB_amt, 2) : If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = ConvDoubleToStr(CDbl(Throw_Total_Footer(5)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(2) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 2, amount-only without GSTIN, writes cell 3.
                        MAR_amt = MAR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(3) = ConvDoubleToStr(MAR_amt, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = ConvDoubleToStr(CDbl(Throw_Total_Footer(3)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 2 with quantities and no GSTIN writes cells 5 and 6.
                        MAR_Qty = MAR_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then MAR_amt = MAR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else MAR_amt = MAR_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(5) = ConvDoubleToStr(MAR_Qty, 2) : If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = ConvDoubleToStr(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(6) = ConvDoubleToStr(MAR_amt, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDoubleToStr(CDbl(Throw_Total_Footer(6)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        MAR_amt = MAR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(4) = ConvDoubleToStr(MAR_amt, 2) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = ConvDoubleToStr(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 2 with GSTIN and quantities writes cells 6 and 7.
                        MAR_Qty = MAR_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then MAR_amt = MAR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else MAR_amt = MAR_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(6) = ConvDoubleToStr(MAR_Qty, 2) : If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDoubleToStr(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(7) = ConvDoubleToStr(MAR_amt, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = ConvDoubleToStr(CDbl(Throw_Total_Footer(7)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(3) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 3, amount-only without GSTIN, writes cell 4.
                        APR_amt = APR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(4) = ConvDoubleToStr(APR_amt, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = ConvDoubleToStr(CDbl(Throw_Total_Footer(4)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 3 with quantities and no GSTIN writes cells 7 and 8.
                        APR_Qty = APR_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then APR_amt = APR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else APR_amt = APR_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(7) = ConvDoubleToStr(APR_Qty, 2) : If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = ConvDoubleToStr(CDbl(Throw_Total_Footer(7)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(8) = ConvDoubleToStr(APR_amt, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = ConvDoubleToStr(CDbl(Throw_Total_Footer(8)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        APR_amt = APR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(5) = ConvDoubleToStr(APR_amt, 2) : If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = ConvDoubleToStr(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' In this layout slot 3 skips the whole update when qty is null, so
                        ' neither the cells nor the month footers change for that voucher.
                        If Not IsDBNull(RSet.Fields("qty").Value) Then
                            APR_Qty = APR_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                            If RSet.Fields("qty").Value < 0 Then APR_amt = APR_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else APR_amt = APR_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                            tmpstr(8) = ConvDoubleToStr(APR_Qty, 2) : If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = ConvDoubleToStr(CDbl(Throw_Total_Footer(8)) + CDbl(RSet.Fields("qty").Value), 2)
                            tmpstr(9) = ConvDoubleToStr(APR_amt, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = ConvDoubleToStr(CDbl(Throw_Total_Footer(9)) + SignedAmt, 2)
                        End If
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(4) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 4, amount-only without GSTIN, writes cell 5. With GSTIN it writes
                        ' cell 6.
                        MAY_amt = MAY_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(5) = ConvDoubleToStr(MAY_amt, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = ConvDoubleToStr(CDbl(Throw_Total_Footer(5)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 4 with quantities and no GSTIN writes cells 9 and 10.
                        MAY_Qty = MAY_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then MAY_amt = MAY_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else MAY_amt = MAY_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(9) = ConvDoubleToStr(MAY_Qty, 2) : If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = ConvDoubleToStr(CDbl(Throw_Total_Footer(9)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(10) = ConvDoubleToStr(MAY_amt, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = ConvDoubleToStr(CDbl(Throw_Total_Footer(10)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        MAY_amt = MAY_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(6) = ConvDoubleToStr(MAY_amt, 2) : If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDoubleToStr(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 4 with GSTIN and quantities writes cells 10 and 11.
                        MAY_Qty = MAY_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then MAY_amt = MAY_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else MAY_amt = MAY_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(10) = ConvDoubleToStr(MAY_Qty, 2) : If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = ConvDoubleToStr(CDbl(Throw_Total_Footer(10)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(11) = ConvDoubleToStr(MAY_amt, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = ConvDoubleToStr(CDbl(Throw_Total_Footer(11)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(5) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 5, amount-only without GSTIN, writes cell 6. With GSTIN it writes
                        ' cell 7.
                        JUN_amt = JUN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(6) = ConvDoubleToStr(JUN_amt, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = ConvDoubleToStr(CDbl(Throw_Total_Footer(6)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 5 with quantities and no GSTIN writes cells 11 and 12.
                        JUN_Qty = JUN_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then JUN_amt = JUN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JUN_amt = JUN_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(11) = ConvDoubleToStr(JUN_Qty, 2) : If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = ConvDoubleToStr(CDbl(Throw_Total_Footer(11)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(12) = ConvDoubleToStr(JUN_amt, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = ConvDoubleToStr(CDbl(Throw_Total_Footer(12)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        JUN_amt = JUN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value
                        tmpstr(7) = ConvDoubleToStr(JUN_amt, 2) : If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = ConvDoubleToStr(CDbl(Throw_Total_Footer(7)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 5 with GSTIN and quantities writes cells 12 and 13.
                        JUN_Qty = JUN_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then JUN_amt = JUN_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JUN_amt = JUN_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(12) = ConvDoubleToStr(JUN_Qty, 2) : If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = ConvDoubleToStr(CDbl(Throw_Total_Footer(12)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(13) = ConvDoubleToStr(JUN_amt, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = ConvDoubleToStr(CDbl(Throw_Total_Footer(13)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(6) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 6, amount-only without GSTIN, writes cell 7. With GSTIN it writes
                        ' cell 8.
                        JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(7) = ConvDoubleToStr(JUL_Amt, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = ConvDoubleToStr(CDbl(Throw_Total_Footer(7)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 6 with quantities and no GSTIN writes cells 13 and 14.
                        JUL_Qty = JUL_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(13) = ConvDoubleToStr(JUL_Qty, 2) : If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = ConvDoubleToStr(CDbl(Throw_Total_Footer(13)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(14) = ConvDoubleToStr(JUL_Amt, 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                        Throw_Total_Footer(14) = ConvDoubleToStr(CDbl(Throw_Total_Footer(14)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(8) = ConvDoubleToStr(JUL_Amt, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = ConvDoubleToStr(CDbl(Throw_Total_Footer(8)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 6 with GSTIN and quantities writes cells 14 and 15.
                        JUL_Qty = JUL_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else JUL_Amt = JUL_Amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(14) = ConvDoubleToStr(JUL_Qty, 2) : If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                        Throw_Total_Footer(14) = ConvDoubleToStr(CDbl(Throw_Total_Footer(14)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(15) = ConvDoubleToStr(JUL_Amt, 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = ConvDoubleToStr(CDbl(Throw_Total_Footer(15)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(7) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 7, amount-only without GSTIN, writes cell 8. With GSTIN it writes
                        ' cell 9.
                        AUG_amt = AUG_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(8) = ConvDoubleToStr(AUG_amt, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = ConvDoubleToStr(CDbl(Throw_Total_Footer(8)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 7 with quantities and no GSTIN writes cells 15 and 16.
                        AUG_Qty = AUG_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then AUG_amt = AUG_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else AUG_amt = AUG_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(15) = ConvDoubleToStr(AUG_Qty, 2) : If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = ConvDoubleToStr(CDbl(Throw_Total_Footer(15)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(16) = ConvDoubleToStr(AUG_amt, 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = ConvDoubleToStr(CDbl(Throw_Total_Footer(16)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        AUG_amt = AUG_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(9) = ConvDoubleToStr(AUG_amt, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = ConvDoubleToStr(CDbl(Throw_Total_Footer(9)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 7 with GSTIN and quantities writes cells 16 and 17.
                        AUG_Qty = AUG_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then AUG_amt = AUG_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else AUG_amt = AUG_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(16) = ConvDoubleToStr(AUG_Qty, 2) : If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = ConvDoubleToStr(CDbl(Throw_Total_Footer(16)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(17) = ConvDoubleToStr(AUG_amt, 2)
                        If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = ConvDoubleToStr(CDbl(Throw_Total_Footer(17)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(8) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 8, amount-only without GSTIN, writes cell 9. With GSTIN it writes
                        ' cell 10.
                        SEP_amt = SEP_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(9) = ConvDoubleToStr(SEP_amt, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = ConvDoubleToStr(CDbl(Throw_Total_Footer(9)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 8 with quantities and no GSTIN writes cells 17 and 18.
                        SEP_Qty = SEP_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then SEP_amt = SEP_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else SEP_amt = SEP_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(17) = ConvDoubleToStr(SEP_Qty, 2) : If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = ConvDoubleToStr(CDbl(Throw_Total_Footer(17)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(18) = ConvDoubleToStr(SEP_amt, 2)
                        If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                        Throw_Total_Footer(18) = ConvDoubleToStr(CDbl(Throw_Total_Footer(18)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        SEP_amt = SEP_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(10) = ConvDoubleToStr(SEP_amt, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = ConvDoubleToStr(CDbl(Throw_Total_Footer(10)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 8 with GSTIN and quantities writes cells 18 and 19.
                        SEP_Qty = SEP_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then SEP_amt = SEP_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else SEP_amt = SEP_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(18) = ConvDoubleToStr(SEP_Qty, 2) : If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                        Throw_Total_Footer(18) = ConvDoubleToStr(CDbl(Throw_Total_Footer(18)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(19) = ConvDoubleToStr(SEP_amt, 2)
                        If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = ConvDoubleToStr(CDbl(Throw_Total_Footer(19)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(9) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 9, amount-only without GSTIN, writes cell 10. With GSTIN it writes
                        ' cell 11.
                        OCT_amt = OCT_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(10) = ConvDoubleToStr(OCT_amt, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = ConvDoubleToStr(CDbl(Throw_Total_Footer(10)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 9 with quantities and no GSTIN writes cells 19 and 20.
                        OCT_Qty = OCT_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then OCT_amt = OCT_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else OCT_amt = OCT_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(19) = ConvDoubleToStr(OCT_Qty, 2) : If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = ConvDoubleToStr(CDbl(Throw_Total_Footer(19)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(20) = ConvDoubleToStr(OCT_amt, 2)
                        If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                        Throw_Total_Footer(20) = ConvDoubleToStr(CDbl(Throw_Total_Footer(20)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        OCT_amt = OCT_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(11) = ConvDoubleToStr(OCT_amt, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = ConvDoubleToStr(CDbl(Throw_Total_Footer(11)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 9 with GSTIN and quantities writes cells 20 and 21.
                        OCT_Qty = OCT_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then OCT_amt = OCT_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else OCT_amt = OCT_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(20) = ConvDoubleToStr(OCT_Qty, 2) : If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                        Throw_Total_Footer(20) = ConvDoubleToStr(CDbl(Throw_Total_Footer(20)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(21) = ConvDoubleToStr(OCT_amt, 2)
                        If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = ConvDoubleToStr(CDbl(Throw_Total_Footer(21)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(10) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 10, amount-only without GSTIN, writes cell 11. With GSTIN it writes
                        ' cell 12.
                        NOV_amt = NOV_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(11) = ConvDoubleToStr(NOV_amt, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = ConvDoubleToStr(CDbl(Throw_Total_Footer(11)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 10 with quantities and no GSTIN writes cells 21 and 22.
                        NOV_Qty = NOV_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then NOV_amt = NOV_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else NOV_amt = NOV_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(21) = ConvDoubleToStr(NOV_Qty, 2) : If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = ConvDoubleToStr(CDbl(Throw_Total_Footer(21)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(22) = ConvDoubleToStr(NOV_amt, 2)
                        If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                        Throw_Total_Footer(22) = ConvDoubleToStr(CDbl(Throw_Total_Footer(22)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        NOV_amt = NOV_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(12) = ConvDoubleToStr(NOV_amt, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = ConvDoubleToStr(CDbl(Throw_Total_Footer(12)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 10 with GSTIN and quantities writes cells 22 and 23.
                        NOV_Qty = NOV_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then NOV_amt = NOV_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else NOV_amt = NOV_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(22) = ConvDoubleToStr(NOV_Qty, 2) : If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                        Throw_Total_Footer(22) = ConvDoubleToStr(CDbl(Throw_Total_Footer(22)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(23) = ConvDoubleToStr(NOV_amt, 2)
                        If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                        Throw_Total_Footer(23) = ConvDoubleToStr(CDbl(Throw_Total_Footer(23)) + SignedAmt, 2)
                    End If
                ElseIf RSet.Fields(0).Value = MonthNo(11) Then
                    If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                        ' Slot 11 is the twelfth month after the books-from date and the last
                        ' month column. Amount-only without GSTIN, it writes cell 12, right before
                        ' the total at 13.
                        DEC_amt = DEC_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(12) = ConvDoubleToStr(DEC_amt, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = ConvDoubleToStr(CDbl(Throw_Total_Footer(12)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 11 with quantities and no GSTIN writes cells 23 and 24, right
                        ' before the totals at 25 and 26.
                        DEC_Qty = DEC_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then DEC_amt = DEC_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else DEC_amt = DEC_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(23) = ConvDoubleToStr(DEC_Qty, 2) : If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                        Throw_Total_Footer(23) = ConvDoubleToStr(CDbl(Throw_Total_Footer(23)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(24) = ConvDoubleToStr(DEC_amt, 2)
                        If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                        Throw_Total_Footer(24) = ConvDoubleToStr(CDbl(Throw_Total_Footer(24)) + SignedAmt, 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                        DEC_amt = DEC_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + RSet.Fields("amt").Value : tmpstr(13) = ConvDoubleToStr(DEC_amt, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = ConvDoubleToStr(CDbl(Throw_Total_Footer(13)) + CDbl(RSet.Fields("amt").Value * -1), 2)
                    ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                        ' Slot 11 with GSTIN and quantities writes cells 24 and 25, right before
                        ' the totals at 26 and 27.
                        DEC_Qty = DEC_Qty + RSet.Fields("qty").Value : LastRowQty = LastRowQty + RSet.Fields("qty").Value
                        If RSet.Fields("qty").Value < 0 Then DEC_amt = DEC_amt + (RSet.Fields("amt").Value * -1) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value * -1) Else DEC_amt = DEC_amt + (RSet.Fields("amt").Value) : LastRowAmt = LastRowAmt + (RSet.Fields("amt").Value)
                        tmpstr(24) = ConvDoubleToStr(DEC_Qty, 2) : If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                        Throw_Total_Footer(24) = ConvDoubleToStr(CDbl(Throw_Total_Footer(24)) + CDbl(RSet.Fields("qty").Value), 2)
                        tmpstr(25) = ConvDoubleToStr(DEC_amt, 2)
                        If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                        Throw_Total_Footer(25) = ConvDoubleToStr(CDbl(Throw_Total_Footer(25)) + SignedAmt, 2)
                    End If
                End If
                ' The row total cells are rewritten after every record with an amount, so they hold
                ' the running sums for the current party.
                If ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "N" Then
                    ' Amount-only without GSTIN: the total goes to cell 13 from LastRowAmt, and
                    ' footer 13 grows by this voucher's SignedAmt.
                    tmpstr(13) = ConvDoubleToStr(LastRowAmt, 2)
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = ConvDoubleToStr(CDbl(Throw_Total_Footer(13)) + SignedAmt, 2)
                ElseIf ReportFilters.Item(13) = "N" And ReportFilters.Item(14) = "Y" Then
                    ' For example, a party with qty 3 and amt 300 in slot 0 and then qty -1 and
                    ' amt 100 in slot 2 ends with LastRowQty 2 and LastRowAmt 200. Footer 25 grows
                    ' by 3 and then by -1, and footer 26 by 300 and then by -100.
                    tmpstr(25) = ConvDoubleToStr(LastRowQty, 2) : If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                    Throw_Total_Footer(25) = ConvDoubleToStr(CDbl(Throw_Total_Footer(25)) + CDbl(RSet.Fields("qty").Value), 2)
                    tmpstr(26) = ConvDoubleToStr(LastRowAmt, 2) : If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = ConvDoubleToStr(CDbl(Throw_Total_Footer(26)) + SignedAmt, 2)
                ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "N" Then
                    ' Amount-only with GSTIN: the row total is cell 14, matching the Total Amt
                    ' column added after the twelve month columns.
                    tmpstr(14) = ConvDoubleToStr(LastRowAmt, 2)
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = ConvDoubleToStr(CDbl(Throw_Total_Footer(14)) + SignedAmt, 2)
                ElseIf ReportFilters.Item(13) = "Y" And ReportFilters.Item(14) = "Y" Then
                    ' With GSTIN and quantities, the totals move one place right, to cells 26 and
                    ' 27, matching the last two columns.
                    tmpstr(26) = ConvDoubleToStr(LastRowQty, 2) : If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = ConvDoubleToStr(CDbl(Throw_Total_Footer(26)) + CDbl(RSet.Fields("qty").Value), 2)
                    tmpstr(27) = ConvDoubleToStr(LastRowAmt, 2) : If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                    Throw_Total_Footer(27) = ConvDoubleToStr(CDbl(Throw_Total_Footer(27)) + SignedAmt, 2)
                End If
                End If

                ' A new item is built from the whole tmpstr array after every record, including
                ' records whose amount was null. That way tmpList always reflects the party's
                ' latest cumulative cells when a party change or the end of the loop adds it.
                ' Cells past the last column are still carried as subitems but are not shown.
                tmpList = New ListViewItem(tmpstr)
                ' The Tag starts with "partySaleTrans;" and the party name looked up from its
                ' code, each followed by a semicolon. The filters from position 3 onward are then
                ' appended, each followed by a semicolon. For a list of 15 filters, positions 3 to
                ' 14 are added.
                tmpList.Tag = "partySaleTrans;" & MasterData.MasterCode2Name(CLng(RSet.Fields("partycode").Value)) & ";"
                For cnt As Integer = 3 To ReportFilters.Count - 1
                    tmpList.Tag = tmpList.Tag & ReportFilters.Item(cnt) & ";"
                Next
                ' The current code is stored only after the row has been rebuilt, so the next
                ' record's comparison tells whether it belongs to a new party.
                LastPartyCode = RSet.Fields("partycode").Value
                If LastPartyCode = 999999999999999999 Or LastPartyCode <> RSet.Fields("partycode").Value Then MastList.Items.Add(tmpList)
                RSet.MoveNext()
            Loop
            ' The last party has no later change of code to trigger its add, so its row is added
            ' here once the records run out.
            MastList.Items.Add(tmpList)
        End If
        ' On a normal finish both AppGlobals flags are raised and the progress bar is hidden, just
        ' as on the early exit at the top. DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
