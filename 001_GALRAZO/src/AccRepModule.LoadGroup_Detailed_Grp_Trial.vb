' Builds a group-wise trial balance in a ListView, listing child accounts or sub-groups of the
' chosen group with opening, period debit, period credit and closing amounts. The filters first
' become SQL date fragments and a voucher-type exclusion list, and then the method loops over the
' child masters read from master1. Each master is put into one of four balance classes by matching
' group codes from SubGroupCodes, and a per-master query over tran2 or ClosingStockValuenew
' supplies its figures. Running footer totals are kept as strings in Throw_Total_Footer and handed
' to SetGroup after the loop.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the group name, 1 is the mode ("Date-Wise" or
    ''' month-wise), 2 and 4 are the from and to month names, 3 and 5 are the from and to dates, 6
    ''' is the "All Groups" switch, 7 is "Y" to keep zero-closing rows, and 8 is a value copied into
    ''' date-wise account tags. Throw_Total_Footer needs at least six slots, because 2 to 5 hold the
    ''' opening, debit, credit and closing totals. ReportReload is set here and Throw_Total_Footer
    ''' is replaced at the end, and both reach the caller through ByRef.
    ''' </summary>
    Public Sub LoadGroup_Detailed_Grp_Trial(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This acts as a one-shot guard. A call with ReportReload False falls through and sets it
        ' True, so a later call made while RefreshReport is checked stops at once. That early stop
        ' sets the same flags as a finished run and hides the progress bar. With RefreshReport
        ' unchecked, the report rebuilds on every call.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else : ReportReload = True : End If
        LableHading.Text = "Trial Balance "
        ' Items and columns are cleared before anything is added, so a rebuild does not carry rows
        ' or headers over from the previous run of this method.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Select_To_Print(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim adorsThree As ADODB.Recordset
        adorsThree = New ADODB.Recordset
        ' The six columns line up with records(0) to records(5) of each row: name, "Acc" or "Grp",
        ' opening, debit, credit and closing.
        MastList.Columns.Add("Account/Group Detail", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 110, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing", 150, HorizontalAlignment.Right)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        LoadMaster_Grp_Trial("GroupDetailGrpTrial", MastList)
        ' Eleven slots are allocated but only 0 to 5 are filled, so each ListViewItem built from
        ' this array carries five unfilled trailing subitems beyond the six columns.
        Dim records(10) As String
        ' Slot 0 is shown as the group name here and is converted to a code through
        ' MasterName2Code to pick the child masters below.
        Lbl_Header4.Text = "Group Name : " & ReportFilters(0)
        If ReportFilters(1) = "Date-Wise" Then
            ' Date-wise headers show the dates from slots 3 and 5, through indian_date when the
            ' company date type equals DateFormatTag and as dd-MM-yyyy otherwise. Month-wise
            ' headers print the month names from slots 2 and 4 as given. CDate parses slots 3 and
            ' 5 with the current culture, so they must hold dates it can read.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then Lbl_Header5.Text = "From : " & indian_date(CDate(ReportFilters(3))) & " To : " & indian_date(CDate(ReportFilters(5))) Else Lbl_Header5.Text = "From : " & Format((CDate(ReportFilters(3))), "dd-MM-yyyy") & " To : " & Format((CDate(ReportFilters(5))), "dd-MM-yyyy")
        Else : Lbl_Header5.Text = "Month From : " & ReportFilters(2) & " To : " & ReportFilters(4)
        End If
        ' Pdate, Pdate1 and Pdate2 are SQL fragments that begin with " and ", so they can be
        ' pasted straight after an existing WHERE condition. When left empty, they add no date
        ' limit at all.
        Dim Pdate As String = "" : Dim Pdate1 As String = "" : Dim Pdate2 As String = ""
        Dim Openwhere As String : Openwhere = ""
        Dim OpeningExpense As String : OpeningExpense = ""
        Dim AbortBalance As Boolean = False
        Dim fromDate As Date
        Dim ToDate As Date
        Dim booksFrom As Date = ReportState.Comp_BooksFrom
        Dim Debit_Credit As String = ""
        ' fromDate and ToDate are set alongside the fragments and are used only in the Tag of
        ' group rows. In the month-name branch below, both keep the Date default if no month name
        ' matches.
        If ReportFilters(1) = "Date-Wise" Then
            ' Pdate covers everything before the From date. Pdate1 covers only entries from
            ' Comp_BooksFrom_Roman (that day included) to before the From date. Pdate2 is the
            ' report period, inclusive at both ends. Which balance window a master uses
            ' depends on its class below.
            Pdate = " and dated < " & FormatDate(CDate(ReportFilters(3)), 0, False) & " " : Pdate1 = " and dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & FormatDate(CDate(ReportFilters(3)), 0, False) & " " : Pdate2 = " and dated >= " & FormatDate(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & "  " : fromDate = CDate(ReportFilters(3)) : ToDate = CDate(ReportFilters(5))
        Else
            ' When the company date type equals DateFormatTag, the period starts on the day after
            ' the date MonthFromDate returns for slot 2, while fromDate keeps that date itself.
            ' The period ends on MonthToDate of slot 4, and that end date is included.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                ' Example: if MonthFromDate gives 31 March, the opening takes entries before 1
                ' April and the period runs from 1 April up to and including the MonthToDate
                ' result, while fromDate stays 31 March.
                Pdate = " and dated < " & FormatDate(DateAdd(DateInterval.Day, 1, MonthFromDate(ReportFilters(2))), 0, False) & " " : Pdate1 = " and dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & FormatDate(DateAdd(DateInterval.Day, 1, MonthFromDate(ReportFilters(2))), 0, False) & " " : Pdate2 = " and dated >= " & FormatDate(DateAdd(DateInterval.Day, 1, MonthFromDate(ReportFilters(2))), 0, False) & "  and dated <= " & FormatDate(MonthToDate(ReportFilters(4)), 0, False) & "  " : fromDate = CDate(MonthFromDate(ReportFilters(2))) : ToDate = MonthToDate(ReportFilters(4))
            Else
                ' The month name in slot 2 is looked up among the twelve months counted from
                ' Comp_BooksFrom, using MonthName in full form. Example: with books from 1 April,
                ' "June" matches at i = 2, so the opening is before 1 June and the period starts
                ' on 1 June. Pdate2 gets only its lower bound here. If no name matches, Pdate and
                ' Pdate1 stay empty and Pdate2 holds at most the upper bound added next.
                For i As Integer = 0 To 11 : If ReportFilters(2) = MonthName(Month(DateAdd(DateInterval.Month, i, booksFrom)), False) Then Pdate = " and dated < " & FormatDate(DateAdd(DateInterval.Month, i, booksFrom), 0, False) & " " : Pdate1 = " and dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & FormatDate(DateAdd(DateInterval.Month, i, booksFrom), 0, False) & " " : Pdate2 = " and dated >= " & FormatDate(DateAdd(DateInterval.Month, i, booksFrom), 0, False) & "  " : fromDate = DateAdd(DateInterval.Month, i, booksFrom) : Exit For
                Next
                ' The to month is found the same way, and its bound is the first day of the
                ' following month, which is excluded. Example: with books from 1 April, "August"
                ' matches at j = 4, so Pdate2 gains "dated < 1 September" and ToDate becomes 31
                ' August, one day before that bound.
                For j As Integer = 0 To 11 : If ReportFilters(4) = MonthName(Month(DateAdd(DateInterval.Month, j, booksFrom)), False) Then Pdate2 = Pdate2 & " and dated < " & FormatDate(DateAdd(DateInterval.Month, j + 1, booksFrom), 0, False) & "  " : ToDate = DateAdd(DateInterval.Month, j + 1, booksFrom).AddDays(-1) : Exit For
                Next
            End If
        End If
        ' Eight fixed group codes are expanded through SubGroupCodes into comma lists. Six of them
        ' (c1 to c4, d1 and d2) make up Openwhere, while d3 alone marks the stock-value class and
        ' d4 alone marks the drp class.
        Dim OpFieldc1 As String = "" & SubGroupCodes(122) & ""
        Dim OpFieldc2 As String = "" & SubGroupCodes(123) & ""
        Dim OpFieldc3 As String = "" & SubGroupCodes(124) & ""
        Dim OpFieldc4 As String = "" & SubGroupCodes(126) & ""
        Dim OpFieldd1 As String = "" & SubGroupCodes(125) & ""
        Dim OpFieldd2 As String = "" & SubGroupCodes(127) & ""
        Dim OpFieldd3 As String = "" & SubGroupCodes(115) & ""
        Dim OpFieldd4 As String = "" & SubGroupCodes(108) & ""
        OpeningExpense = "" : OpeningExpense &= "" & OpFieldc1 & "" & "" & OpFieldc2 & "" & "" & OpFieldc3 & "" & "" & OpFieldc4 & "" & "" & OpFieldd1 & "" & "" & OpFieldd2 & "" & "" & OpFieldd3 & "" & "" & OpFieldd4 & "" & "" & "-1"
        ' The lists are joined with no separator, so Openwhere splits into proper codes only if
        ' each SubGroupCodes result ends with a comma. The closing "-1" then forms the last piece
        ' of the split, and the class checks below stop before that piece.
        Openwhere = "" : Openwhere &= "" & OpFieldc1 & "" & "" & OpFieldc2 & "" & "" & OpFieldc3 & "" & "" & OpFieldc4 & "" & "" & OpFieldd1 & "" & "" & OpFieldd2 & "" & "-1"
        Dim objrs As ADODB.Recordset
        ' Debit_Credit is a NOT IN filter on Vchtype that is added to every tran2 subquery. Types
        ' 27, 26 and 36 are always left out. Types 11, 4 and 5 are also left out unless pure
        ' inventory vouchers are on and the matching issue, receipt or transfer option is enabled.
        ' Example: with pure inventory on and only material issue enabled, the result is " and
        ' Vchtype not in (27,26,36 ,4,5 ) ".
        Debit_Credit = " and Vchtype not in (" & 27 & "," & 26 & ",36 "
        If InventorySettings.AccountingPureInventoryVch Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then Debit_Credit = Debit_Credit & "," & 11
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then Debit_Credit = Debit_Credit & "," & 4
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then Debit_Credit = Debit_Credit & "," & 5
        Else
            Debit_Credit = Debit_Credit & "," & 11 & "," & 4 & "," & 5
        End If
        Debit_Credit = Debit_Credit & " ) "
        ' With "All Groups", the master query asks for type 2 masters whose direct parent is the
        ' selected group. This branch therefore lists accounts placed directly under that group.
        If ReportFilters(6) = "All Groups" Then
            Dim OpFieldc As String = "Select code,parentgrp,mastertype,name from master1 where  mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")"
            objrs = QueryExecutor.RunSqlQueryReturn(OpFieldc, 1)
            Dim closingPurchDebit As Double = 0, closingPurchCredit As Double = 0, OpAmt As Double = 0
            ' The counter starts at 1 rather than 0, so the bar already shows one row's share
            ' while the first master is processed.
            ProgressCounter = 1


            Dim adorstmpcal As New ADODB.Recordset
            Dim closingAmt As Double = 0
            Dim Openwhere1 As String
            Dim drOp As Boolean = False
            Dim drp As Boolean = False
            Dim drexp As Boolean = False
            Dim drclose As Boolean = False

            While objrs.EOF = False
                ' The abort flag is read before each row. Leaving here returns at once with the
                ' rows added so far, skipping the footer formatting, SetGroup and the progress-bar
                ' hiding done at the end.
                If ReportState.reportAbort = True Then Exit Sub
                ' Progress is the current row number over RecordCount, as a percentage. With 12
                ' masters, the third row sets 3 / 12 * 100 = 25, which is converted implicitly to
                ' the bar's integer Value.
                PrgressBar.Value = ProgressCounter / objrs.RecordCount * 100 : ProgressCounter = ProgressCounter + 1
                ' records(5) is not cleared here, but every row that reaches the list writes it
                ' before the ListViewItem is built.
                records(0) = "" : records(1) = "" : records(2) = "" : records(3) = "" : records(4) = ""
                closingPurchDebit = 0 : closingPurchCredit = 0 : OpAmt = 0
                drp = False : drOp = False : drexp = False : drclose = False
                ' Type 2 masters are single accounts and are classed by their parent group. Any
                ' other master is shown as "Grp", classed by its own code, and totalled over the
                ' accounts under it.
                If objrs.Fields("mastertype").Value = 2 Then
                    ' The four class checks run in a fixed order, and each check is skipped once a
                    ' flag is set, so the first match wins. The order is the stock-value list
                    ' (d3), then the drp list (d4), then Openwhere, with drclose as the fallback.
                    ' A parent found in both d3 and Openwhere is therefore treated as stock value.
                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk1 As String() = Split(OpFieldd3, ",")
                        ' The bound UBound - 1 leaves out the last piece of the split, which after
                        ' a trailing comma is the empty text or, for Openwhere, the appended -1.
                        For i As Integer = 0 To UBound(chk1) - 1
                            If chk1(i) = objrs.Fields("parentgrp").Value Then drexp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk4 As String() = Split(OpFieldd4, ",")
                        For i As Integer = 0 To UBound(chk4) - 1
                            If chk4(i) = objrs.Fields("parentgrp").Value Then drp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk3 As String() = Split(Openwhere, ",")
                        For i As Integer = 0 To UBound(chk3) - 1
                            If chk3(i) = objrs.Fields("parentgrp").Value Then drOp = True
                        Next
                    End If

                    ' A master not found in any of the three lists gets the drclose class, whose
                    ' opening covers every entry before the period rather than only entries from
                    ' Comp_BooksFrom_Roman on.
                    If drp = False And drOp = False And drexp = False And drclose = False Then drclose = True
                    Openwhere1 = " select * from ("

                    ' In the drclose query, bal is the sum of v8 over all tran2 entries before the
                    ' period, debit is the sum of negative v8 inside the period, and credit is the
                    ' sum of positive v8 inside it. v12 from master1 is read alongside and added
                    ' to bal to form the opening. Each sum is limited to trantype 0 and the
                    ' Debit_Credit exclusions, and is NULL when no entry matches.
                    If drclose = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        ' The account's own code limits this query to its master1 row, so all
                        ' three sums belong to this account alone.
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If
                    ' Masters in the Openwhere groups take their balance only from entries
                    ' from Comp_BooksFrom_Roman on and before the From date (Pdate1).
                    If drOp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If

                    ' The drp class builds the same query as the Openwhere class, with the opening
                    ' limited to Pdate1. The two flags differ only in which list matched.
                    If drp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2  and code in (" & objrs.Fields("code").Value & ")"
                    End If

                    ' In the stock-value class, no tran2 figures are read. The opening is the
                    ' amount of the latest ClosingStockValuenew row for this master, and debit,
                    ' credit and v12 are fixed at 0, so the closing comes out equal to the
                    ' opening.
                    If drexp = True Then
                        Openwhere1 = Openwhere1 & " select "
                        Openwhere1 = Openwhere1 & " 0 as v12, "
                        Openwhere1 = Openwhere1 & " (select top 1 amount from ClosingStockValuenew  where "
                        ' The stock-value cut-off is Comp_BooksFrom_Roman, not the report's From
                        ' date, so this figure does not move with the chosen period.
                        Openwhere1 = Openwhere1 & "  dated < " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                        Openwhere1 = Openwhere1 & " and mastercode=master1.code  order by dated desc) as bal "
                        Openwhere1 = Openwhere1 & " ,0 as debit"
                        Openwhere1 = Openwhere1 & " ,0 as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If
                    ' Exactly one of the four blocks has added its SELECT, so the outer query
                    ' wraps a single derived table named v.
                    Openwhere1 = Openwhere1 & " ) as v "
                    adorstmpcal = QueryExecutor.RunSqlQueryReturn(Openwhere1, 1)

                    closingAmt = 0
                    ' The amounts are reset inside the loop, so if more than one row came back
                    ' only the last one would count. A missing row leaves all amounts at 0 from
                    ' the reset at the top of the master.
                    Do Until adorstmpcal.EOF = True
                        OpAmt = 0 : closingPurchDebit = 0 : closingPurchCredit = 0 : closingAmt = 0

                        OpAmt = adorstmpcal.Fields("v12").Value
                        ' Each amount is rounded through FormatAmount2 to CurrencyDecimalPlace
                        ' before it is added. NULL sums, which occur when there are no entries,
                        ' contribute nothing.
                        If Not IsDBNull(adorstmpcal.Fields("bal").Value) = True Then OpAmt = OpAmt + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("bal").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("debit").Value) = True Then closingPurchDebit = CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("debit").Value), DefaultInfoSettings.CurrencyDecimalPlace)) Else closingPurchDebit = 0
                        If Not IsDBNull(adorstmpcal.Fields("credit").Value) = True Then closingPurchCredit = CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("credit").Value), DefaultInfoSettings.CurrencyDecimalPlace)) Else closingPurchCredit = 0
                        adorstmpcal.MoveNext()
                    Loop
                    ' Debit sums are negative and credit sums are positive, so they are simply
                    ' added. Example: v12 of 100 and bal of -40 give an opening of 60, and debit
                    ' -25 with credit 10 give a closing of 60 - 25 + 10 = 45.
                    closingAmt = OpAmt + closingPurchDebit + closingPurchCredit
                    AbortBalance = False
                    ' A row is kept when slot 7 is "Y", or otherwise when its closing amount is
                    ' not zero. A master whose opening and movements cancel to 0 is therefore
                    ' dropped even if it had entries.
                    If ReportFilters(7) = "Y" Then AbortBalance = True Else If closingAmt <> 0 Then AbortBalance = True
                    If AbortBalance = True Then
                        ' records(1) marks the row kind: "Acc" here and "Grp" on the sub-group
                        ' path.
                        records(0) = objrs.Fields("name").Value
                        records(1) = "Acc"
                        records(2) = GetAmntWithSymb(OpAmt, Label11)
                        ' Footer totals are held as strings. A blank slot is set to "0" before
                        ' CDbl reads it, and the new sum is written back as text through
                        ' FormatAmount2.
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        ' Footer totals always use 2 decimals, while the row cells use
                        ' DefaultInfoSettings.CurrencyDecimalPlace.
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + OpAmt, 2)

                        ' The debit column shows the sign-flipped sum, so -25 displays as 25 and
                        ' adds 25 to footer slot 3. Credit is shown and totalled as it is.
                        records(3) = FormatAmount2(closingPurchDebit * -1, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + (closingPurchDebit * -1), 2)
                        records(4) = FormatAmount2(closingPurchCredit, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount2(CDbl(Throw_Total_Footer(4)) + closingPurchCredit, 2)
                        records(5) = GetAmntWithSymb(closingAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        ' The closing total in slot 5 adds the negated closing, while the row cell
                        ' shows it unnegated. A row closing at 45 therefore subtracts 45 from that
                        ' footer, whereas the opening total in slot 2 keeps the sign.
                        Throw_Total_Footer(5) = FormatAmount2(CDbl(Throw_Total_Footer(5)) + (closingAmt * -1), 2)
                        Dim lvItemsc As New ListViewItem(records)
                        ' The Tag is a semicolon-separated string naming Rep5026, the account name
                        ' and the period. Date-wise rows pass the raw date strings from slots 3
                        ' and 5 plus the value in slot 8, followed by fixed "N" flags.
                        If ReportFilters(1) = "Date-Wise" Then

                            lvItemsc.Tag = "Rep5026;" & objrs.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & _
                             "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(8) & ";" & "All Entries;" & _
                             "N;N;N;N;" & "N" & ";"
                        Else
                            ' Month-wise account rows pass the month names from slots 2 and 4 in a
                            ' monthlyAccCloseal string instead of dates.
                            lvItemsc.Tag = "monthlyAccCloseal;" & objrs.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(lvItemsc)
                    End If
                Else
                    ' Sub-group rows are classed by their own code rather than their parent. The
                    ' same lists are checked in the same order as for accounts, so the first match
                    ' again wins.
                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk1 As String() = Split(OpFieldd3, ",")
                        For i As Integer = 0 To UBound(chk1) - 1
                            If chk1(i) = objrs.Fields("code").Value Then drexp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk4 As String() = Split(OpFieldd4, ",")
                        For i As Integer = 0 To UBound(chk4) - 1
                            If chk4(i) = objrs.Fields("code").Value Then drp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk3 As String() = Split(Openwhere, ",")
                        For i As Integer = 0 To UBound(chk3) - 1
                            If chk3(i) = objrs.Fields("code").Value Then drOp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then drclose = True
                    Openwhere1 = " select * from ("

                    If drclose = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        ' A group row covers all accounts whose parent is in the list
                        ' SubGroupCodes returns for it, followed by " -1". A result such as
                        ' "12,15," becomes "in (12,15, -1)", and an empty result gives "in ( -1)".
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If
                    If drOp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If

                    If drp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2  and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If

                    If drexp = True Then
                        Openwhere1 = Openwhere1 & " select "
                        Openwhere1 = Openwhere1 & " 0 as v12, "
                        Openwhere1 = Openwhere1 & " (select top 1 amount from ClosingStockValuenew  where "
                        Openwhere1 = Openwhere1 & "  dated < " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                        Openwhere1 = Openwhere1 & " and mastercode=master1.code  order by dated desc) as bal "
                        Openwhere1 = Openwhere1 & " ,0 as debit"
                        Openwhere1 = Openwhere1 & " ,0 as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If
                    Openwhere1 = Openwhere1 & " ) as v "
                    adorstmpcal = QueryExecutor.RunSqlQueryReturn(Openwhere1, 1)
                    ' Unlike the account path, the loop below sums over every returned account, so
                    ' the group's opening, debit and credit are totals of already-rounded
                    ' per-account figures.
                    OpAmt = 0
                    closingPurchDebit = 0
                    closingPurchCredit = 0
                    closingAmt = 0
                    ' Example: two accounts with openings 60 and -20, debits -25 and 0, and
                    ' credits 10 and 5 give an opening of 40, a debit of -25, a credit of 15 and a
                    ' closing of 30.
                    While adorstmpcal.EOF = False
                        OpAmt = OpAmt + adorstmpcal.Fields("v12").Value

                        If Not IsDBNull(adorstmpcal.Fields("bal").Value) = True Then OpAmt = OpAmt + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("bal").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("debit").Value) = True Then closingPurchDebit = closingPurchDebit + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("debit").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("credit").Value) = True Then closingPurchCredit = closingPurchCredit + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("credit").Value), DefaultInfoSettings.CurrencyDecimalPlace))

                        adorstmpcal.MoveNext()
                    End While
                    closingAmt = OpAmt + closingPurchDebit + closingPurchCredit
                    AbortBalance = False
                    If ReportFilters(7) = "Y" Then AbortBalance = True Else If closingAmt <> 0 Then AbortBalance = True
                    If AbortBalance = True Then
                        records(0) = objrs.Fields("name").Value
                        ' The footer slots are updated the same way as for account rows, so group
                        ' and account rows feed one set of totals.
                        records(1) = "Grp"
                        records(2) = GetAmntWithSymb(OpAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + OpAmt, 2)

                        records(3) = FormatAmount2(closingPurchDebit * -1, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + (closingPurchDebit * -1), 2)
                        records(4) = FormatAmount2(closingPurchCredit, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount2(CDbl(Throw_Total_Footer(4)) + closingPurchCredit, 2)
                        records(5) = GetAmntWithSymb(closingAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount2(CDbl(Throw_Total_Footer(5)) + (closingAmt * -1), 2)
                        Dim lvItemsc As New ListViewItem(records)
                        ' Group rows carry a ClosingTrialAlphabetical string with the group name.
                        ' fromDate and ToDate are turned into text by the default Date-to-String
                        ' conversion, in both date-wise and month-wise mode.
                        lvItemsc.Tag = "ClosingTrialAlphabetical;GROUP;" & objrs.Fields("name").Value & ";;" & fromDate & ";" & ToDate & ";" & "Name;" & "ALL;" & "N;" & "N;" & "N;" & "N;" & "N;"
                        MastList.Items.Add(lvItemsc)
                    End If
                End If

                objrs.MoveNext()


            End While
        Else
            ' Without "All Groups", the master query drops the mastertype filter, so every direct
            ' child of the selected group is read. Accounts take the account path and sub-groups
            ' are totalled, and the loop below mirrors the first loop step for step.
            Dim OpFieldc As String = "Select code,parentgrp,mastertype,name from master1 where  parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")"
            objrs = QueryExecutor.RunSqlQueryReturn(OpFieldc, 1)
            Dim closingPurchDebit As Double = 0, closingPurchCredit As Double = 0, OpAmt As Double = 0
            ProgressCounter = 1


            Dim adorstmpcal As New ADODB.Recordset
            Dim closingAmt As Double = 0
            Dim Openwhere1 As String
            Dim drOp As Boolean = False
            Dim drp As Boolean = False
            Dim drexp As Boolean = False
            Dim drclose As Boolean = False

            While objrs.EOF = False
                ' This is the same per-row abort check as the first loop, so the method can also
                ' leave mid-list here.
                If ReportState.reportAbort = True Then Exit Sub
                PrgressBar.Value = ProgressCounter / objrs.RecordCount * 100
                ProgressCounter = ProgressCounter + 1
                records(0) = "" : records(1) = "" : records(2) = "" : records(3) = "" : records(4) = ""
                closingPurchDebit = 0 : closingPurchCredit = 0 : OpAmt = 0
                drp = False : drOp = False : drexp = False : drclose = False
                If objrs.Fields("mastertype").Value = 2 Then
                    ' Accounts in this loop are classed by parent group exactly as in the first
                    ' loop: d3, then d4, then Openwhere, with drclose as the fallback.
                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk1 As String() = Split(OpFieldd3, ",")
                        For i As Integer = 0 To UBound(chk1) - 1
                            If chk1(i) = objrs.Fields("parentgrp").Value Then drexp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk4 As String() = Split(OpFieldd4, ",")
                        For i As Integer = 0 To UBound(chk4) - 1
                            If chk4(i) = objrs.Fields("parentgrp").Value Then drp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk3 As String() = Split(Openwhere, ",")
                        For i As Integer = 0 To UBound(chk3) - 1
                            If chk3(i) = objrs.Fields("parentgrp").Value Then drOp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then drclose = True
                    Openwhere1 = " select * from ("

                    If drclose = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If
                    If drOp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If

                    If drp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & " and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2  and code in (" & objrs.Fields("code").Value & ")"
                    End If

                    If drexp = True Then
                        Openwhere1 = Openwhere1 & " select "
                        Openwhere1 = Openwhere1 & " 0 as v12, "
                        Openwhere1 = Openwhere1 & " (select top 1 amount from ClosingStockValuenew  where "
                        Openwhere1 = Openwhere1 & "  dated < " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                        Openwhere1 = Openwhere1 & " and mastercode=master1.code  order by dated desc) as bal "
                        Openwhere1 = Openwhere1 & " ,0 as debit"
                        Openwhere1 = Openwhere1 & " ,0 as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and code in (" & objrs.Fields("code").Value & ")"
                    End If
                    Openwhere1 = Openwhere1 & " ) as v "
                    adorstmpcal = QueryExecutor.RunSqlQueryReturn(Openwhere1, 1)

                    closingAmt = 0
                    ' As in the first loop, the amounts are reset on each pass, so only the last
                    ' returned row sets them.
                    Do Until adorstmpcal.EOF = True
                        OpAmt = 0 : closingPurchDebit = 0 : closingPurchCredit = 0 : closingAmt = 0

                        OpAmt = adorstmpcal.Fields("v12").Value
                        If Not IsDBNull(adorstmpcal.Fields("bal").Value) = True Then OpAmt = OpAmt + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("bal").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("debit").Value) = True Then closingPurchDebit = CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("debit").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("credit").Value) = True Then closingPurchCredit = CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("credit").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        adorstmpcal.MoveNext()
                    Loop
                    closingAmt = OpAmt + closingPurchDebit + closingPurchCredit
                    AbortBalance = False
                    ' The zero-closing filter and the footer arithmetic below match the first
                    ' loop, including the negated closing total in slot 5.
                    If ReportFilters(7) = "Y" Then AbortBalance = True Else If closingAmt <> 0 Then AbortBalance = True
                    If AbortBalance = True Then
                        records(0) = objrs.Fields("name").Value
                        records(1) = "Acc"
                        records(2) = GetAmntWithSymb(OpAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + OpAmt, 2)

                        records(3) = FormatAmount2(closingPurchDebit * -1, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + (closingPurchDebit * -1), 2)
                        records(4) = FormatAmount2(closingPurchCredit, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount2(CDbl(Throw_Total_Footer(4)) + closingPurchCredit, 2)
                        records(5) = GetAmntWithSymb(closingAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount2(CDbl(Throw_Total_Footer(5)) + (closingAmt * -1), 2)
                        Dim lvItemsc As New ListViewItem(records)
                        If ReportFilters(1) = "Date-Wise" Then

                            lvItemsc.Tag = "Rep5026;" & objrs.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & _
                             "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(8) & ";" & "All Entries;" & _
                             "N;N;N;N;" & "N" & ";"
                        Else
                            lvItemsc.Tag = "monthlyAccCloseal;" & objrs.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(4) & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(lvItemsc)
                    End If
                Else
                    ' The group's own code is tested against d3, d4 and Openwhere in that order,
                    ' and the first match fixes which opening window all of its accounts share.
                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk1 As String() = Split(OpFieldd3, ",")
                        For i As Integer = 0 To UBound(chk1) - 1
                            If chk1(i) = objrs.Fields("code").Value Then drexp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk4 As String() = Split(OpFieldd4, ",")
                        For i As Integer = 0 To UBound(chk4) - 1
                            If chk4(i) = objrs.Fields("code").Value Then drp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then
                        Dim chk3 As String() = Split(Openwhere, ",")
                        For i As Integer = 0 To UBound(chk3) - 1
                            If chk3(i) = objrs.Fields("code").Value Then drOp = True
                        Next
                    End If

                    If drp = False And drOp = False And drexp = False And drclose = False Then drclose = True
                    Openwhere1 = " select * from ("

                    If drclose = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If
                    If drOp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If

                    If drp = True Then
                        Openwhere1 = Openwhere1 & " select v12"
                        Openwhere1 = Openwhere1 & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Pdate1 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as bal "
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as debit"
                        Openwhere1 = Openwhere1 & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & Pdate2 & "  and  trantype = 0 "
                        Openwhere1 = Openwhere1 & " " & Debit_Credit & "  group by  mastercode1 ) as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2  and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If

                    If drexp = True Then
                        Openwhere1 = Openwhere1 & " select "
                        Openwhere1 = Openwhere1 & " 0 as v12, "
                        Openwhere1 = Openwhere1 & " (select top 1 amount from ClosingStockValuenew  where "
                        Openwhere1 = Openwhere1 & "  dated < " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                        Openwhere1 = Openwhere1 & " and mastercode=master1.code  order by dated desc) as bal "
                        Openwhere1 = Openwhere1 & " ,0 as debit"
                        Openwhere1 = Openwhere1 & " ,0 as credit"
                        Openwhere1 = Openwhere1 & " from master1 where mastertype=2 and parentgrp in (" & SubGroupCodes(objrs.Fields("code").Value) & " -1)"
                    End If
                    Openwhere1 = Openwhere1 & " ) as v "
                    adorstmpcal = QueryExecutor.RunSqlQueryReturn(Openwhere1, 1)
                    OpAmt = 0
                    closingPurchDebit = 0
                    closingPurchCredit = 0
                    closingAmt = 0
                    ' The amounts add up across all accounts under the group, and each figure is
                    ' rounded before it is added.
                    While adorstmpcal.EOF = False
                        OpAmt = OpAmt + adorstmpcal.Fields("v12").Value

                        If Not IsDBNull(adorstmpcal.Fields("bal").Value) = True Then OpAmt = OpAmt + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("bal").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("debit").Value) = True Then closingPurchDebit = closingPurchDebit + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("debit").Value), DefaultInfoSettings.CurrencyDecimalPlace))
                        If Not IsDBNull(adorstmpcal.Fields("credit").Value) = True Then closingPurchCredit = closingPurchCredit + CDbl(FormatAmount2(CDbl(adorstmpcal.Fields("credit").Value), DefaultInfoSettings.CurrencyDecimalPlace))

                        adorstmpcal.MoveNext()
                    End While
                    closingAmt = OpAmt + closingPurchDebit + closingPurchCredit
                    AbortBalance = False
                    If ReportFilters(7) = "Y" Then AbortBalance = True Else If closingAmt <> 0 Then AbortBalance = True
                    If AbortBalance = True Then
                        records(0) = objrs.Fields("name").Value
                        records(1) = "Grp"
                        records(2) = GetAmntWithSymb(OpAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + OpAmt, 2)

                        records(3) = FormatAmount2(closingPurchDebit * -1, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + (closingPurchDebit * -1), 2)
                        records(4) = FormatAmount2(closingPurchCredit, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount2(CDbl(Throw_Total_Footer(4)) + closingPurchCredit, 2)
                        records(5) = GetAmntWithSymb(closingAmt, Label11)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount2(CDbl(Throw_Total_Footer(5)) + (closingAmt * -1), 2)
                        Dim lvItemsc As New ListViewItem(records)
                        lvItemsc.Tag = "ClosingTrialAlphabetical;GROUP;" & objrs.Fields("name").Value & ";;" & fromDate & ";" & ToDate & ";" & "Name;" & "ALL;" & "N;" & "N;" & "N;" & "N;" & "N;"
                        MastList.Items.Add(lvItemsc)
                    End If
                End If
                objrs.MoveNext()
            End While
        End If
        ' Only the opening and closing totals pass through GetAmntWithSymb, while the debit and
        ' credit totals stay as plain numbers rounded to 2 decimals. If no row was added, these
        ' slots hold whatever they had on entry, and CDbl must still be able to read them.
        Throw_Total_Footer(2) = GetAmntWithSymb(CDbl(Throw_Total_Footer(2)), Label11)
        Throw_Total_Footer(5) = GetAmntWithSymb(CDbl(Throw_Total_Footer(5)), Label11)

        ' SetGroup receives the filled list and the footer array, and the array it returns
        ' replaces Throw_Total_Footer, which reaches the caller through ByRef.
        Throw_Total_Footer = SetGroup(MastList, Throw_Total_Footer)

        ' A normal finish sets the same flags as the early exit. reportAbort is left True and this
        ' method never clears it, so it must be reset before the next run reaches the row loop, or
        ' that run returns with only headers and columns.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()

    End Sub

End Class
