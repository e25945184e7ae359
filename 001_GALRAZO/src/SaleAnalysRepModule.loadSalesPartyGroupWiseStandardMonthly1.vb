' Builds a monthly sales report for customer groups in a ListView by reading the group list and
' then, for each group with customers on sales lines, one parameterised query of that group's
' vouchers of types 9 and 3 in the twelve months from the books start. Each voucher row is folded
' into one row per group. Twenty-four month accumulators, MastArr and MonthNumber carry the state
' from voucher to voucher, and are reset whenever a new row starts. Throw_Total_Footer gathers
' grand totals across every group. The RefreshReport and ReportReload pair decides whether a call
' rebuilds the list or stops at once.
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' Fills MastList with one row per customer group and one column per month of the financial
    ''' year, starting at AppGlobals.Comp_BooksFrom. ReportFilters(3) = "Y" shows quantity and amount
    ''' for each month, and "N" shows amount only; any other value adds only the name column. Footer
    ''' totals accumulate in Throw_Total_Footer, using the same indexes as the columns.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardMonthly1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ProgressStep counts groups from 1, so the last group sets the bar to 100. Dividing a
        ' Long by a Long with the / operator gives a Double, which is then rounded when it is
        ' assigned to the bar.
        Dim ProgressStep As Long
        ' With the box checked, the first call finds ReportReload False, goes to the Else and sets
        ' it True, and any later call takes the stop path and leaves the list as it is. With the
        ' box unchecked, every call rebuilds the report. And does not short-circuit, so both sides
        ' are evaluated, which changes nothing here.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' The stop path sets the same two flags and hides the bar as the normal ending does,
            ' so the caller sees one finished state whichever way the method returns.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form handle the pending repaint of the hidden bar before control
            ' goes back to the caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ' The caller sees this value through ByRef. The method never sets it back to False, so
            ' resetting it is the caller's job.
            ReportReload = True
        End If
        LableHading.Text = "Party Group Wise Sales (Monthly)"
        Dim filter As String
        filter = ""
        If (ReportFilters(0) = "GROUP") Then
            filter = GroupCodeList(ReportFilters(1), False)
        End If

        ' Rows and columns are both cleared because the column set depends on ReportFilters(3). A
        ' run in "N" mode after one in "Y" mode must not keep the 27 quantity-and-amount columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' ResetHeaderFooter receives every header and footer label and Throw_Total_Footer. It is
        ' called again once the columns are built, still before any footer slot is written.
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim MonthCaption() As Object
        Dim MonthNumber() As Object
        Dim StartYear As Date
        ' ReDim with an upper bound of 12 gives thirteen slots, 0 through 12. The loop fills only
        ' 0 through 11, and every later lookup uses just those twelve.
        ReDim MonthCaption(12)
        ReDim MonthNumber(12)
        ' StartYear holds the full books start date. It seeds both the month captions and the two
        ' query parameters, so the columns and the voucher window always cover the same twelve
        ' months.
        StartYear = AppGlobals.Comp_BooksFrom
        Dim i As Integer = 0
        Do While i <= 11
            ' The caption is the first three characters of the full name of the month lying i
            ' months after StartYear. With books from 1 April, i = 0 gives "Apr", i = 9 gives
            ' "Jan" and i = 11 gives "Mar". MonthName uses the current culture, so the captions
            ' follow the user's language.
            MonthCaption(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, StartYear)), False), 1, 3)
            ' Only the calendar month number is stored. The voucher query keeps to these twelve
            ' months, so each number stands for one month of the books year.
            MonthNumber(i) = Month(DateAdd(DateInterval.Month, i, StartYear))
            i += 1
        Loop
        ' The name column is index 0 in both layouts. Every MastArr slot written later fills the
        ' column with the same index.
        MastList.Columns.Add("Account Name", 180, System.Windows.Forms.HorizontalAlignment.Left)
        ' In "Y" mode, month position k gets a quantity column at 2k+1 and an amount column at
        ' 2k+2, so the first month sits at 1 and 2. The two totals take 25 and 26, for 27 columns
        ' in all. Only the quantity header carries the month caption; its amount partner is headed
        ' "Amt.".
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add(MonthCaption(0) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(1) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(2) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(3) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(4) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(5) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(6) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(7) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(8) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(9) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(10) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(11) & " Qty.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, System.Windows.Forms.HorizontalAlignment.Right)
            ' The totals follow straight on from the last month pair at 23 and 24, so their
            ' indexes are 25 and 26.
            MastList.Columns.Add("Total Qty", 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, System.Windows.Forms.HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add(MonthCaption(0), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(1), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(2), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(3), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(4), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(5), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(6), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(7), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(8), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(9), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(10), 70, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(MonthCaption(11), 70, System.Windows.Forms.HorizontalAlignment.Right)
            ' The total column is 100 wide instead of 70 because it holds the sum of all twelve
            ' months.
            MastList.Columns.Add("Total Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
        End If
        ' Details view is what shows column headers and subitems at all. The other two settings
        ' only change how rows look and how they are selected.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' This runs only after every column has been added, so whatever it applies under this
        ' report key meets the final column set.
        LoadColumnWidths("SalesPartyGroupWiseStandardMonthly", MastList)
        ' The twelve Qty and twelve Value variables hold one row's running sums per month
        ' position, not per calendar month. They are zeroed here and again each time a new row
        ' starts.
        Dim Jan_Sales_Qty, Feb_Sales_Qty, Mar_Sales_Qty, Apr_Sales_Qty, May_Sales_Qty, Jun_Sales_Qty, Jul_Sales_Qty, Aug_Sales_Qty, Sep_Sales_Qty As Double
        Dim Oct_Sales_Qty, Nov_Sales_Qty, Dec_Sales_Qty As Double
        Dim Jan_Sales_Value, Feb_Sales_Value, Mar_Sales_Value, Apr_Sales_Value, May_Sales_Value, Jun_Sales_Value, Jul_Sales_Value, Aug_Sales_Value, Sep_Sales_Value As Double
        Dim Oct_Sales_Value, Nov_Sales_Value, Dec_Sales_Value As Double
        Jan_Sales_Qty = 0
        Feb_Sales_Qty = 0
        Mar_Sales_Qty = 0
        Apr_Sales_Qty = 0
        May_Sales_Qty = 0
        Jun_Sales_Qty = 0
        Jul_Sales_Qty = 0
        Aug_Sales_Qty = 0
        Sep_Sales_Qty = 0
        Oct_Sales_Qty = 0
        Nov_Sales_Qty = 0
        Dec_Sales_Qty = 0
        Jan_Sales_Value = 0
        Feb_Sales_Value = 0
        Mar_Sales_Value = 0
        Apr_Sales_Value = 0
        May_Sales_Value = 0
        Jun_Sales_Value = 0
        Jul_Sales_Value = 0
        Aug_Sales_Value = 0
        Sep_Sales_Value = 0
        Oct_Sales_Value = 0
        Nov_Sales_Value = 0
        Dec_Sales_Value = 0
        ' MastArr holds the text of the row being built, one slot per column. It is shared by all
        ' groups and is blanked only in slots 0 through 30 between rows.
        Dim MastArr() As String
        ' 101 slots, while the widest layout uses indexes 0 through 26. Slots beyond 30 are never
        ' written.
        ReDim MastArr(100)
        Dim mItem As System.Windows.Forms.ListViewItem
        ' mItem starts as an empty item and is replaced by a new one on every voucher. After a
        ' group's voucher loop it holds that group's finished row.
        mItem = New System.Windows.Forms.ListViewItem
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReportFilters(4) = "ALL" selects every group, and any other value selects the single
        ' group named in ReportFilters(5). ReportFilters(0) = "Y" adds the MC given in
        ' ReportFilters(1) to the header, and the same value narrows the voucher query below.
        If ReportFilters(4) = "ALL" Then
            If ReportFilters(0) = "Y" Then ' Groupwise
                Lbl_Header4.Text = "All Groups , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "All Groups , All MCs "
            End If
        Else
            If ReportFilters(0) = "Y" Then ' Groupwise
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , All MCs "
            End If
        End If
        Lbl_Header5.Text = "Monthly"
        Dim ACGroupQuery As String
        Dim ACGroupRecordSet As ADODB.Recordset
        ' The group query matches the header choice. It takes either every master of type 1 with a
        ' non-zero parent group, sorted by name, or the one whose code MasterName2Code returns for
        ' the name in ReportFilters(5). That code is pasted into the SQL text.
        If ReportFilters(4) = "ALL" Then
            ACGroupQuery = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name"
        Else
            ACGroupQuery = "select code, name from master1 where mastertype=1 and parentgrp<>0 and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 1, 0) & " order by name"
        End If
        ACGroupRecordSet = New ADODB.Recordset
        ACGroupRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(ACGroupQuery, 1)
        ' Starting at 1 means the first group already shows a share. With four groups the bar
        ' reads 25, 50, 75 and 100.
        ProgressStep = 1
        ' Each pass handles one group and moves to the next at its end. The customer and voucher
        ' recordsets are created anew for every group.
        Do Until ACGroupRecordSet.EOF
            ' A True flag ends the run at once. The rows added so far stay in the list and the bar
            ' stays visible, because the early exit skips the ending that hides it.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (ProgressStep / (ACGroupRecordSet.RecordCount) * 100)
            ProgressStep = ProgressStep + 1
            Dim ACQuery As String
            ' Returns the group's type-2 accounts that appear as v150 on any tran2 line with
            ' trantype 1 and voucher type 9 or 3, over all dates. The result only decides whether
            ' the group is processed and supplies the code on its current row for the party
            ' subqueries.
            ACQuery = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (9,3)) and parentgrp in (" & ACGroupRecordSet("code").Value & ") order by code"
            Dim ACRecordSet As ADODB.Recordset
            ACRecordSet = New ADODB.Recordset
            ACRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(ACQuery, 1)
            ' A group with no such customers produces no row at all, not a row of zeros. The same
            ' happens when it has customers but no vouchers in the window.
            If ACRecordSet.RecordCount > 0 Then
                    Dim sstr As String
                    ' The SELECT is built by concatenation, so each piece needs its leading space
                    ' and trailing comma. Dropping a space would run two keywords together.
                    sstr = "    select vchtype,"
                    ' Under AppName "Acc_Model" the month column has no alias. The loop reads it
                    ' by position, rsrcs(1), so both forms work as long as vchtype stays first and
                    ' the month second.
                    If AppName = "Acc_Model" Then
                        sstr = sstr & " month(dated),"
                    Else
                        sstr = sstr & " month(dated) as m,"
                    End If
                    ' The vouchers are those of all the group's customers (tran1.v1), so the group
                    ' gets one row. This subquery and partycode below depend only on its first
                    ' account code, not on tran1, so every row carries the same party name and code.
                    sstr = sstr & " (select name from master1 as m where m.code in (" & ACRecordSet("code").Value & ")) as party,"
                    ' amt is the sum of v151 over all tran2 lines of the voucher, computed
                    ' separately for each tran1 row.
                    sstr = sstr & " (select sum(v151) from tran2 as t where t.vchcode=tran1.vchcode) as amt,"
                    ' qty is the negated sum of v145. A voucher whose lines total 5 in v145
                    ' reports qty = -5, and in "Y" mode the sign of qty then decides the sign
                    ' given to amt.
                    sstr = sstr & " (select sum(v145 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty, "
                    sstr = sstr & " (select code from master1 as m where m.code in(" & ACRecordSet("code").Value & ")) as partycode"
                    ' Vouchers are taken from tran1 when their v1 is a type-2 master of this group
                    ' and their type is 9 or 3, the same two types the customer test uses.
                    sstr = sstr & " from tran1 where vchtype in (9,3) and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & ACGroupRecordSet("code").Value & "))"
                    If ReportFilters(0) = "Y" Then 'Groupwise
                        ' The MC filter narrows v1 further, to the code MasterName2Code gives for
                        ' ReportFilters(1) with type 11. That value is pasted into the SQL text,
                        ' not passed as a parameter.
                        sstr = sstr & "  and v1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                    End If
                    ' Only vouchers of the twelve months from StartYear are read. Grouping by
                    ' vchcode yields one row per voucher. month(dated) and vchtype are in the key so
                    ' they can be selected alongside the correlated sums.
                    sstr = sstr & "  and dated >= ? and dated < ? group by month(dated),vchcode,vchtype"
                    Dim rsrcs As ADODB.Recordset
                    rsrcs = New ADODB.Recordset
                    ' The two values fill the ? markers in order. StartYear is the inclusive lower
                    ' bound, and the date twelve months later is the exclusive upper bound. With
                    ' books from 1 April, vouchers dated from that 1 April up to the end of the
                    ' following 31 March are read, and one dated the next 1 April is not. Inside
                    ' this window no calendar month occurs twice.
                    rsrcs = AccountingVoucherUDT.RunParamQuery(sstr, New Object() {StartYear, DateAdd(DateInterval.Month, 12, StartYear)})

                    Dim Stitle_Str As String = ""
                    ' The sentinel marks that no row has been started for this group yet. It
                    ' fits in a Long, whose maximum is about 9.22 × 10^18. Because the declaration
                    ' has an initializer, it is reset on every pass of the group loop.
                    Dim Sitem_Code As Long = 999999999999999999
                    Dim TempVariable As Object = ""
                    ' These two hold the row's all-month totals. They have no initializer, but
                    ' they are zeroed whenever a new row starts, and that always happens on the
                    ' group's first voucher while the sentinel is set.
                    Dim Total_Sales_AC_Qty, Total_Sales_AC_Value As Double
                    ' VchStep has an initializer, so it starts again at 1 for each group and the
                    ' bar restarts with every group's vouchers.
                    Dim VchStep As Integer = 1
                    ' A RecordCount of 0 means the group's customers had no vouchers in the
                    ' window. No row is built, and the add after the loop is skipped by the same
                    ' test.
                    If rsrcs.RecordCount <> 0 Then
                        Do While Not rsrcs.EOF
                            ' This check runs once per voucher, so an abort is seen even in the
                            ' middle of a long group.
                            If AppGlobals.reportAbort = True Then Exit Sub
                            ' From here the bar tracks the voucher rows, counting from 1 for each
                            ' group. Row 3 of 8 gives 3 / 8 * 100 = 37.5, which the Integer
                            ' Value property receives as 38.
                            PrgressBar.Value = (VchStep / (rsrcs.RecordCount) * 100)
                            VchStep = VchStep + 1
                            ' A new display row begins on the group's first voucher, while the
                            ' sentinel is still in Sitem_Code, or when the stored group code
                            ' differs from the current one.
                            If Sitem_Code = 999999999999999999 Or Sitem_Code <> ACGroupRecordSet("code").Value Then
                                ' Within one group's loop, Sitem_Code holds the sentinel whenever
                                ' this block runs, so this add is passed over. The finished row is
                                ' added after the voucher loop instead.
                                If Not Sitem_Code = 999999999999999999 Then 'Not first row
                                    MastList.Items.Add(mItem)
                                End If
                                ' Slots 0 to 30 cover both layouts, up to index 26 in "Y" mode.
                                ' Blanking them leaves a month with no vouchers as an empty cell
                                ' instead of showing the previous group's figure.
                                MastArr(0) = ""
                                MastArr(1) = ""
                                MastArr(2) = ""
                                MastArr(3) = ""
                                MastArr(4) = ""
                                MastArr(5) = ""
                                MastArr(6) = ""
                                MastArr(7) = ""
                                MastArr(8) = ""
                                MastArr(9) = ""
                                MastArr(10) = ""
                                MastArr(11) = ""
                                MastArr(12) = ""
                                MastArr(13) = ""
                                MastArr(14) = ""
                                MastArr(15) = ""
                                MastArr(16) = ""
                                MastArr(17) = ""
                                MastArr(18) = ""
                                MastArr(19) = ""
                                MastArr(20) = ""
                                MastArr(21) = ""
                                MastArr(22) = ""
                                MastArr(23) = ""
                                MastArr(24) = ""
                                MastArr(25) = ""
                                MastArr(26) = ""
                                MastArr(27) = ""
                                MastArr(28) = ""
                                MastArr(29) = ""
                                MastArr(30) = ""
                                ' The row totals and all twenty-four month accumulators return to
                                ' zero together, so each row's sums start from nothing.
                                Total_Sales_AC_Qty = 0
                                Total_Sales_AC_Value = 0
                                Jan_Sales_Qty = 0
                                Feb_Sales_Qty = 0
                                Mar_Sales_Qty = 0
                                Apr_Sales_Qty = 0
                                May_Sales_Qty = 0
                                Jun_Sales_Qty = 0
                                Jul_Sales_Qty = 0
                                Aug_Sales_Qty = 0
                                Sep_Sales_Qty = 0
                                Oct_Sales_Qty = 0
                                Nov_Sales_Qty = 0
                                Dec_Sales_Qty = 0
                                Jan_Sales_Value = 0
                                Feb_Sales_Value = 0
                                Mar_Sales_Value = 0
                                Apr_Sales_Value = 0
                                May_Sales_Value = 0
                                Jun_Sales_Value = 0
                                Jul_Sales_Value = 0
                                Aug_Sales_Value = 0
                                Sep_Sales_Value = 0
                                Oct_Sales_Value = 0
                                Nov_Sales_Value = 0
                                Dec_Sales_Value = 0
                            End If
                            ' The name is written on the group's first voucher. Later vouchers
                            ' keep it because MastArr(0) is not blanked again until a new row
                            ' starts.
                            If Sitem_Code <> ACGroupRecordSet("code").Value Then
                                MastArr(0) = ACGroupRecordSet("name").Value
                            End If
                            ' Jan_ through Dec_ hold the first through twelfth months of the
                            ' financial year, not calendar months, because the match is made
                            ' against MonthNumber. With books starting in April, the Jan_
                            ' variables and the first month columns collect April, and the Dec_
                            ' ones collect March.
                            ' The footer adds what this voucher brings, not the row's running sums.
                            Dim SignedAmt As Double = If(ReportFilters(3) = "Y" And rsrcs("qty").Value < 0, rsrcs("amt").Value * -1, rsrcs("amt").Value)
                            ' Field 1 is the month of the voucher date, compared in turn against
                            ' MonthNumber(0) through (11). The twelve numbers are distinct, so at
                            ' most one branch runs. With books from April, a June voucher (6)
                            ' matches MonthNumber(2).
                            If rsrcs(1).Value = MonthNumber(0) Then
                                ' The "Y" branch sends the quantity to column 1 and the signed
                                ' amount to column 2, and the row totals collect the same values.
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Jan_Sales_Qty = Jan_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    ' The month value follows the sign of qty just as SignedAmt
                                    ' does, so the cells and the footer agree. A voucher with qty
                                    ' -5 and amt 1000 lowers the month value by 1000.
                                    If rsrcs("qty").Value < 0 Then
                                        Jan_Sales_Value = Jan_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Jan_Sales_Value = Jan_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    ' The cell shows the month's running sum after this voucher.
                                    ' Later vouchers of the same month overwrite it with the
                                    ' updated sum.
                                    MastArr(1) = NumberFormat.treatcurvalue(Jan_Sales_Qty, 2)
                                    ' A blank slot is set to 0 before its first use so CDbl has a
                                    ' number to read. The footer is kept as text and read back
                                    ' with CDbl on every addition, so whatever treatcurvalue
                                    ' returns must stay readable by CDbl.
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    ' Throw_Total_Footer is not reset between groups. This slot
                                    ' therefore ends up holding the first month's quantity over
                                    ' every group shown.
                                    Throw_Total_Footer(1) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(1)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(2) = NumberFormat.treatcurvalue(Jan_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(2)) + SignedAmt, 2)
                                Else
                                    ' Outside "Y" mode the amount is added as it comes, with no
                                    ' sign change, to the month value and the row total.
                                    Jan_Sales_Value = Jan_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    ' In this layout month position k lands at index k+1, so the
                                    ' first month goes to 1, the slot that holds a quantity in "Y"
                                    ' mode.
                                    MastArr(1) = NumberFormat.treatcurvalue(Jan_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(1)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(1) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Feb_Sales_Qty = Feb_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Feb_Sales_Value = Feb_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Feb_Sales_Value = Feb_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    ' Second month in "Y" mode: the quantity goes to 3 and the
                                    ' amount to 4, with footer slots of the same numbers.
                                    MastArr(3) = NumberFormat.treatcurvalue(Feb_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(3)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(4) = NumberFormat.treatcurvalue(Feb_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(4)) + SignedAmt, 2)
                                Else
                                    Feb_Sales_Value = Feb_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    ' In the other layout the second month goes to index 2, which
                                    ' in "Y" mode is the first month's amount column. The layouts
                                    ' share footer slot numbers but not their meaning.
                                    MastArr(2) = NumberFormat.treatcurvalue(Feb_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(2)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(2) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Mar_Sales_Qty = Mar_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Mar_Sales_Value = Mar_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Mar_Sales_Value = Mar_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(5) = NumberFormat.treatcurvalue(Mar_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(5)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(6) = NumberFormat.treatcurvalue(Mar_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                    Throw_Total_Footer(6) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(6)) + SignedAmt, 2)
                                Else
                                    Mar_Sales_Value = Mar_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(3) = NumberFormat.treatcurvalue(Mar_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    ' Here the footer adds the raw amt, not SignedAmt. Outside "Y"
                                    ' mode the two are equal, so the total comes out the same as
                                    ' in the other months.
                                    Throw_Total_Footer(3) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(3)) + CDbl(rsrcs("amt").Value), 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(3) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Apr_Sales_Qty = Apr_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Apr_Sales_Value = Apr_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Apr_Sales_Value = Apr_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(7) = NumberFormat.treatcurvalue(Apr_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                    Throw_Total_Footer(7) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(7)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(8) = NumberFormat.treatcurvalue(Apr_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                    Throw_Total_Footer(8) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(8)) + SignedAmt, 2)
                                Else
                                    Apr_Sales_Value = Apr_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(4) = NumberFormat.treatcurvalue(Apr_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(4)) + CDbl(rsrcs("amt").Value), 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(4) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    May_Sales_Qty = May_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        May_Sales_Value = May_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        May_Sales_Value = May_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(9) = NumberFormat.treatcurvalue(May_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                    Throw_Total_Footer(9) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(9)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(10) = NumberFormat.treatcurvalue(May_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                    Throw_Total_Footer(10) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(10)) + SignedAmt, 2)
                                Else
                                    May_Sales_Value = May_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(5) = NumberFormat.treatcurvalue(May_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(5)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(5) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Jun_Sales_Qty = Jun_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Jun_Sales_Value = Jun_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Jun_Sales_Value = Jun_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(11) = NumberFormat.treatcurvalue(Jun_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                    Throw_Total_Footer(11) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(11)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(12) = NumberFormat.treatcurvalue(Jun_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                    Throw_Total_Footer(12) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(12)) + SignedAmt, 2)
                                Else
                                    Jun_Sales_Value = Jun_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(6) = NumberFormat.treatcurvalue(Jun_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                    Throw_Total_Footer(6) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(6)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(6) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Jul_Sales_Qty = Jul_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Jul_Sales_Value = Jul_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Jul_Sales_Value = Jul_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(13) = NumberFormat.treatcurvalue(Jul_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                    Throw_Total_Footer(13) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(13)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(14) = NumberFormat.treatcurvalue(Jul_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                    Throw_Total_Footer(14) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(14)) + SignedAmt, 2)
                                Else
                                    Jul_Sales_Value = Jul_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(7) = NumberFormat.treatcurvalue(Jul_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                    Throw_Total_Footer(7) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(7)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(7) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Aug_Sales_Qty = Aug_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Aug_Sales_Value = Aug_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Aug_Sales_Value = Aug_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(15) = NumberFormat.treatcurvalue(Aug_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                                    Throw_Total_Footer(15) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(15)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(16) = NumberFormat.treatcurvalue(Aug_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                                    Throw_Total_Footer(16) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(16)) + SignedAmt, 2)
                                Else
                                    Aug_Sales_Value = Aug_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(8) = NumberFormat.treatcurvalue(Aug_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                    Throw_Total_Footer(8) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(8)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(8) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Sep_Sales_Qty = Sep_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Sep_Sales_Value = Sep_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Sep_Sales_Value = Sep_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(17) = NumberFormat.treatcurvalue(Sep_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                                    Throw_Total_Footer(17) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(17)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(18) = NumberFormat.treatcurvalue(Sep_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                                    Throw_Total_Footer(18) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(18)) + SignedAmt, 2)
                                Else
                                    Sep_Sales_Value = Sep_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(9) = NumberFormat.treatcurvalue(Sep_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                    Throw_Total_Footer(9) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(9)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(9) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Oct_Sales_Qty = Oct_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Oct_Sales_Value = Oct_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Oct_Sales_Value = Oct_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(19) = NumberFormat.treatcurvalue(Oct_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                                    Throw_Total_Footer(19) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(19)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(20) = NumberFormat.treatcurvalue(Oct_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                                    Throw_Total_Footer(20) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(20)) + SignedAmt, 2)
                                Else
                                    Oct_Sales_Value = Oct_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(10) = NumberFormat.treatcurvalue(Oct_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                    Throw_Total_Footer(10) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(10)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(10) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Nov_Sales_Qty = Nov_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Nov_Sales_Value = Nov_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Nov_Sales_Value = Nov_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(21) = NumberFormat.treatcurvalue(Nov_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                                    Throw_Total_Footer(21) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(21)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(22) = NumberFormat.treatcurvalue(Nov_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                                    Throw_Total_Footer(22) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(22)) + SignedAmt, 2)
                                Else
                                    Nov_Sales_Value = Nov_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(11) = NumberFormat.treatcurvalue(Nov_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                    Throw_Total_Footer(11) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(11)) + SignedAmt, 2)
                                End If
                            ElseIf rsrcs(1).Value = MonthNumber(11) Then
                                If ReportFilters(3) = "Y" Then ' Qty wise
                                    Dec_Sales_Qty = Dec_Sales_Qty + rsrcs("qty").Value
                                    Total_Sales_AC_Qty = Total_Sales_AC_Qty + rsrcs("qty").Value
                                    If rsrcs("qty").Value < 0 Then
                                        Dec_Sales_Value = Dec_Sales_Value + rsrcs("amt").Value * -1
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value * -1
                                    Else
                                        Dec_Sales_Value = Dec_Sales_Value + rsrcs("amt").Value
                                        Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    End If
                                    MastArr(23) = NumberFormat.treatcurvalue(Dec_Sales_Qty, 2)
                                    If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                                    Throw_Total_Footer(23) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(23)) + CDbl(rsrcs("qty").Value), 2)
                                    MastArr(24) = NumberFormat.treatcurvalue(Dec_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                                    Throw_Total_Footer(24) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(24)) + SignedAmt, 2)
                                Else
                                    Dec_Sales_Value = Dec_Sales_Value + rsrcs("amt").Value
                                    Total_Sales_AC_Value = Total_Sales_AC_Value + rsrcs("amt").Value
                                    MastArr(12) = NumberFormat.treatcurvalue(Dec_Sales_Value, 2)
                                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                    Throw_Total_Footer(12) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(12)) + SignedAmt, 2)
                                End If
                            End If
                            ' The total cells are rewritten on every voucher from the running row
                            ' totals, so the last voucher leaves the group's full-window figure.
                            If ReportFilters(3) = "Y" Then ' Qty wise
                                MastArr(25) = NumberFormat.treatcurvalue(Total_Sales_AC_Qty, 2)
                                If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                                ' Slots 25 and 26 grow with each voucher across all groups, giving
                                ' the grand quantity and signed amount for the window.
                                Throw_Total_Footer(25) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(25)) + CDbl(rsrcs("qty").Value), 2)
                                MastArr(26) = NumberFormat.treatcurvalue(Total_Sales_AC_Value, 2)
                                If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                                Throw_Total_Footer(26) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(26)) + SignedAmt, 2)
                            Else
                                ' The total column sits at 13 in this layout. Its footer adds
                                ' SignedAmt, which outside "Y" mode is the raw amount.
                                MastArr(13) = NumberFormat.treatcurvalue(Total_Sales_AC_Value, 2)
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = NumberFormat.treatcurvalue(CDbl(Throw_Total_Footer(13)) + SignedAmt, 2)
                            End If
                            ' A new item is built from the current MastArr on every voucher. The
                            ' constructor turns each string into a subitem, so blanking MastArr
                            ' for the next group does not change an item that is already built.
                            mItem = New System.Windows.Forms.ListViewItem(MastArr)
                            ' The Tag is the key SalesPartyGroupWiseStandardMonthly2, then
                            ' ReportFilters 0 to 3, then the group name looked up from its code,
                            ' then "Y", each followed by a semicolon. Filters "Y", "A", "B", "N"
                            ' and group "G1" give
                            ' "SalesPartyGroupWiseStandardMonthly2;Y;A;B;N;G1;Y;". Splitting it on
                            ' ";" therefore yields an empty last field.
                            mItem.Tag = "SalesPartyGroupWiseStandardMonthly2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & AppGlobals.MasterData.MasterCode2Name(ACGroupRecordSet("code").Value) & ";" & "Y" & ";"
                            ' Storing the group code ends the sentinel state. The remaining
                            ' vouchers of this group skip the new-row test and add to the same
                            ' sums.
                            Sitem_Code = ACGroupRecordSet("code").Value
                            If Sitem_Code = 999999999999999999 Or Sitem_Code <> ACGroupRecordSet("code").Value Then
                                MastList.Items.Add(mItem)
                            End If
                            ' Moving on is the last step, so every voucher updates both the cells
                            ' and the footer exactly once.
                            rsrcs.MoveNext()

                        Loop
                    End If
                    ' After the loop, mItem holds the item built from the last voucher, which
                    ' carries all of the group's sums, and it is added once. This is where each
                    ' group's row enters the list.
                    If rsrcs.RecordCount <> 0 Then MastList.Items.Add(mItem) 'last one
            End If
            ' The next group starts again from the sentinel, so its first voucher opens a fresh
            ' row.
            ACGroupRecordSet.MoveNext()

        Loop
        ' This method never sets AppGlobals.reportAbort back to False, and both this ending and the
        ' stop path at the top leave it True. The caller has to clear it before the next run.
        ' Otherwise the check inside the group loop leaves on the first group and no rows are
        ' added.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden only here and on the stop path. An abort exit inside the loops leaves
        ' it visible at its last value.
        PrgressBar.Visible = False
        ' DoEvents lets the hidden bar and the filled list repaint before control returns to the
        ' caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
