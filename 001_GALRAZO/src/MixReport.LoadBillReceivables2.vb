' Fills a ListView with an outstanding bills-receivable report built from masteropening rows: one
' row per open reference, optional adjustment rows under it, a payable section for negative
' amounts, on-account balance rows and footer labels. ReportFilters is read by position. Item 0
' picks a single-account layout ("ONE") or a per-account layout ("ALL", "GROUP", "SELECTED",
' "CATEGORY"); the per-account layout adds a leading Account column and shifts every later column
' one place right. Row builders repeat the column-creation tests to decide which array slot each
' value uses. Throw_Total_Footer belongs to the caller and collects per-column totals as text.
' Both layouts end at EndReport, which raises the global abort and enter flags and hides the
' progress bar.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SQLite
Imports System.Math
Partial Public Class MixReport

    ''' <summary>
    ''' Preconditions: ReportFilters must hold at least 22 items, because items up to index 21 are
    ''' read, and Throw_Total_Footer needs at least 17 elements, because the widest single-account
    ''' row writes a total at index 16. ReportReload is the only argument this method reassigns as a
    ''' whole. It becomes True on every rebuild, and the caller sees that value because the argument
    ''' is ByRef. Lable11 is only handed on to ReverseConvert_Currency.
    ''' </summary>
    Public Sub LoadBillReceivables2(ByRef LableHading As System.Windows.Forms.Label, ByRef Lable11 As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
                                        , ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label _
                                        , ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label _
                                        , ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' i counts rows for the progress bar. Each loop resets it to 1 before it starts, and each
        ' row sets the bar before incrementing i, so the first of n rows already shows 100/n
        ' percent.
        Dim i As Long
        ' AppStartUp is read once on entry. Its EnableGrpRef and SalesManBroker flags decide which
        ' columns exist and also which slots each row fills. If either test is changed in only one
        ' of those places, every later value shifts into the wrong column.
        Dim AppStartUp As ConfigurationInfo.udtAccountConfiguration = AppGlobals.AccountSettings
        ' With RefreshReport checked and a report already loaded, this call does not rebuild. It
        ' raises AppGlobals.reportAbort and tmpentercnt, hides the bar, and then falls through to
        ' EndReport, which repeats the same steps. ReportReload is not cleared here, so a rebuild
        ' needs the caller to set it False or uncheck RefreshReport first.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' The report is marked as loaded before anything is built. A later call with
            ' RefreshReport checked therefore takes the skip path at the top, even if this build
            ' stops early through the abort jump.
            ReportReload = True
            LableHading.Text = "Bills Receivable"
            ' Columns are cleared along with the items because the column set depends on the
            ' filters and the layout. Old columns would leave headers whose positions no longer
            ' match the slots each row writes.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' SetReportProperties receives the header and footer labels and Throw_Total_Footer
            ' before any row is added. The totals below build on whatever it leaves there, and
            ' they treat a blank or whitespace-only element as zero.
            Call SetReportProperties(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' mm is a single reusable row buffer. Each ListViewItem is built from its current
            ' contents, so every row clears the slots it might otherwise inherit from the previous
            ' row before filling them.
            Dim mm() As String
            Dim lst As System.Windows.Forms.ListViewItem
            Dim strCriteria As String
            Dim clsRsData As ADODB.Recordset
            Dim sql As String
            Dim sSql As String
            Dim EndDate As String
            ' Single-account layout. ReportFilters item 2 names the account, and the fixed columns
            ' are Ref. No. at index 0, Type at 1 and Dated at 2.
            If ReportFilters.Item(0) = "ONE" Then
                ' Example with every option on (item 18 "Y", group references with item 3 "ALL",
                ' salesmen, narration, adjustments): Ref. No. 0, Type 1, Dated 2, Org. Bill Amt.
                ' 3, Reference Amt. 4, Pending Amt 5, Due Date 6, Days 7, Reference Group 8, the
                ' salesmen 9 to 11, Narration 12, Adj By 13, Dated 14, Clr. Days 15, Adj. Amt 16.
                ' This is why rows clear mm up to 16. With item 18 off, every index from Reference
                ' Amt. onward drops by one.
                MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("Org. Bill Amt.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Reference Amt.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
                ' Reference Group is added only when group references are enabled and item 3 is
                ' "ALL". With item 3 "ONE" all rows belong to one group, and that group is named
                ' in the third header label instead.
                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                    If ReportFilters.Item(3) = "ALL" Then
                        MastList.Columns.Add("Reference Group", 160, HorizontalAlignment.Left)
                    End If
                End If
                ' The three salesman columns are added together or not at all. Receivable and
                ' adjustment rows fill or blank all three slots whenever SalesManBroker is set,
                ' even for salesmen disabled on a given reference, so the columns stay aligned.
                If AppStartUp.SalesManBroker Then
                    MastList.Columns.Add("Saleman1", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman2", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman3", 160, HorizontalAlignment.Left)
                End If
                If ReportFilters.Item(15) = "Y" Then MastList.Columns.Add("Narration", 200, HorizontalAlignment.Left)
                ' The adjustment columns come after every other optional column. Adjustment rows
                ' depend on this: they step over all earlier slots before writing their four
                ' values.
                If ReportFilters.Item(14) = "Y" Then
                    MastList.Columns.Add("Adj By", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Clr. Days", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
                End If
                ' Called after the last conditional column has been added, so it works on the
                ' column set of this exact filter combination. The per-account layout passes the
                ' same key even though its column set has an extra leading column.
                LoadPreferencesMaster("OutstandingBillsReceivable", MastList)
                ' ReDim gives 21 slots (0 to 20). The widest single-account layout needs 17
                ' columns, so no row index can run past the end of the array.
                ReDim mm(20)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' ledgday is the account's v4 value from master1 and stays 0 when no row comes
                ' back. A row turns red when its age in days exceeds ledgday. For example, with
                ' ledgday 30 an age of 45 is red and an age of 30 is not. With the default 0, any
                ' positive age turns red.
                Dim ledgday As Integer
                ledgday = 0
                strCriteria = "select v4 from master1 where code = " & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ""
                clsRsData = New ADODB.Recordset
                clsRsData = QueryExecutor.RunSqlQueryReturn(strCriteria, 1)
                If clsRsData.RecordCount > 0 Then
                    ledgday = clsRsData.Fields("v4").Value
                End If
                ' EndDate holds the key of the last reference row written, in the form
                ' refno@@@@@currency@@@@@refcode. Its starting value contains no "@@@@@", so it
                ' can never equal a real key, and the first reference is always written in full.
                EndDate = "99999999999.99"
                ' In AD date mode the as-on date in item 9 goes through ADDateToAC; otherwise it
                ' is shown as dd-MM-yyyy. Items 7 and 8, shown on the next header, are also the
                ' inclusive from and to bounds used in every query's dated range below.
                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                    Lbl_Header5.Text = "Report Date As On : " & ADDateToAC(ReportFilters.Item(9))
                Else
                    Lbl_Header5.Text = "Report Date As On : " & Microsoft.VisualBasic.Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
                End If
                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                    Lbl_Header4.Text = "Date From : " & ADDateToAC(ReportFilters.Item(7)) & " To : " & ADDateToAC(ReportFilters.Item(8))
                Else
                    Lbl_Header4.Text = "Date From : " & VB.Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy")
                End If
                ' The header shows the account exactly as given in item 2, while the queries below
                ' turn that text into a code through MasterName2Code.
                Lbl_Header2.Text = ("AccountName : " & ReportFilters.Item(2))
                ' The group header line is written only when group references are enabled. An item
                ' 3 value other than "ALL" or "ONE" leaves whatever text the label already had.
                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                    If ReportFilters.Item(3) = "ALL" Then
                        Lbl_Header3.Text = "All Reference Group "
                    ElseIf ReportFilters.Item(3) = "ONE" Then
                        Lbl_Header3.Text = "Reference Group Name : " & ReportFilters.Item(5)
                    End If
                End If

                ' The main query selects the account's positive-amount entries together with
                ' display helpers: refgrpName, the column named by item 10 (bracket-quoted by
                ' QuotedColumnName), b6 as the multi-currency flag, CurrCode as mulcurr, refcode
                ' and the three salesman names. A subquery that finds nothing yields NULL, which
                ' reaches the row code as DBNull; that is why the group and salesman fields are
                ' tested with IsDBNull.
                sql = "select mastercode,(select name from master1 where code=masteropening.refgrp) as refgrpName,(select " & QuotedColumnName(ReportFilters.Item(10)) & " from master1 where code=masteropening.mastercode)as Account,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                sql = sql & " ,(select m1.b6 from master1 as m1 where m1.code=masteropening.mastercode) as enabmulcurr"
                sql = sql & " ,CurrCode as mulcurr,orginalbillamt,enablesaleman1,enablesaleman2,enablesaleman3,refcode"
                sql = sql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                ' pending sums amount over every masteropening row with the same refno, account
                ' and CurrCode, with no method, sign or date filter. It is therefore the net of
                ' the reference and everything booked against it. Example: a 1,000 reference with
                ' one entry of -400 against it gives 600; entries of -400 and -600 give 0.
                sql = sql & " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                sql = sql & " ,(select s1.name from master1 as s1 where s1.code = masteropening.saleman1) as sm1"
                sql = sql & " ,(select s2.name from master1 as s2 where s2.code = masteropening.saleman2) as sm2"
                sql = sql & " ,(select s3.name from master1 as s3 where s3.code = masteropening.saleman3) as sm3"
                ' Only the listed methods with amount above 0 count as receivable references here.
                ' Negative amounts are read separately by the payable section further down.
                sql = sql & " from masteropening where method in('new ref.','Adj. Ref.','Append Ref.','Advance') and amount>0 "
                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                    If ReportFilters.Item(3) = "ALL" Then
                        sql = sql & ""
                    ElseIf ReportFilters.Item(3) = "ONE" Then
                        ' With item 3 "ONE", the rows are restricted to the reference group named
                        ' in item 5, converted to a code. "ALL" adds no condition.
                        sql = sql & "  and refgrp= " & MasterData.MasterName2Code(ReportFilters.Item(5), 115, 0) & ""
                    End If
                End If
                If AppStartUp.SalesManBroker Then
                    If ReportFilters.Item(16) = "Y" Then
                        ' With SalesManBroker set, item 16 "Y" keeps only references where any of
                        ' the three salesman slots equals the salesman named in item 20. The same
                        ' item 16 also switches on the on-account section further down, whether or
                        ' not SalesManBroker is set.
                        sql = sql & " and (saleman1=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & " or saleman2=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & " or saleman3=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & ") "

                    End If
                End If
                ' Both bounds are inclusive and apply to the entry's own dated, not its due date.
                ' Aging by due date (item 6) can therefore still include entries whose due date
                ' lies outside the range.
                sql = sql & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                ' The duplicate check compares each entry only with the entry just before it.
                ' Repeated keys collapse into one full row only when this ordering places them
                ' next to each other.
                sql = sql & " and mastercode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ") order by dated,refcode,CurrCode "
                Dim mstrClsRs As ADODB.Recordset
                ' intJ is the column cursor for the optional part of a row. Each optional value
                ' advances it only when that value's column exists, mirroring the column-creation
                ' tests.
                Dim intJ As Object
                Dim tmpRef As String
                mstrClsRs = New ADODB.Recordset
                mstrClsRs = QueryExecutor.RunSqlQueryReturn(sql, 1)
                tmpRef = ""
                intJ = 0
                Dim dblTmpAmount As Double = 0
                Dim dblTmpPendAmount As Double = 0
                Dim dblTMPBSAmount As Double = 0
                Dim dblTmpAdjAmount As Double = 0
                Dim tempnum1 As Long = -1
                Dim Strmulcurr As String = ""
                Dim tmpnumber1 As Long = -1
                ' The counter starts at 1 so the progress value is a share of RecordCount rather
                ' than of zero rows done.
                i = 1
                While Not mstrClsRs.EOF

                    ' Only this single-account loop checks the abort flag. EndReport leaves
                    ' AppGlobals.reportAbort True, so it has to be cleared before a run, or this
                    ' loop stops at its first row.
                    If AppGlobals.reportAbort Then GoTo EndReport
                    ' Progress is i as a percentage of RecordCount. With 4 entries the bar shows
                    ' 25, 50, 75 and 100.
                    PrgressBar.Value = (i / mstrClsRs.RecordCount) * 100
                    i = i + 1
                    ' Clearing slots 0 to 16 covers every column this layout can have. Values from
                    ' a fuller previous row therefore never show up in a row that skips those
                    ' columns.
                    mm(0) = ""
                    mm(1) = ""

                    mm(2) = ""
                    mm(3) = ""

                    mm(4) = ""
                    mm(5) = ""
                    mm(6) = ""
                    mm(7) = ""
                    mm(8) = ""
                    mm(9) = ""
                    mm(10) = ""
                    mm(11) = ""
                    mm(12) = ""
                    mm(13) = ""
                    mm(14) = ""
                    mm(15) = ""
                    mm(16) = ""
                    ' When enabmulcurr equals -1, the currency name looked up from mulcurr is
                    ' prefixed to every amount of the row and becomes part of the duplicate key.
                    ' Otherwise the prefix is empty, and amounts start with just the separating
                    ' space.
                    If mstrClsRs.Fields("enabmulcurr").Value = -1 Then
                        Strmulcurr = MasterData.MasterCode2Name(mstrClsRs.Fields("mulcurr").Value)
                    Else
                        Strmulcurr = ""
                    End If
                    If tmpnumber1 <> mstrClsRs.Fields("mulcurr").Value Then
                        dblTmpAmount = 0
                        dblTmpPendAmount = 0
                        dblTMPBSAmount = 0
                    End If
                    tmpnumber1 = mstrClsRs.Fields("mulcurr").Value
                    Dim dayDiff As Object
                    ' Item 6 "Due" ages a reference from its due date; any other value ages it
                    ' from its entry date. Both count up to the as-on date in item 9. Example: a
                    ' due date 15 days before the as-on date gives 15; a due date 5 days after it
                    ' gives -5.
                    If ReportFilters.Item(6) = "Due" Then
                        dayDiff = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("duedate").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Else
                        dayDiff = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    End If
                    ' Entries younger than item 11 produce no row, no adjustment rows and no
                    ' totals. With item 11 at 0, a reference not yet due (age -5) is left out as
                    ' well. dayDiff and the filter item are both Objects, so this comparison is
                    ' resolved at run time.
                    If dayDiff >= ReportFilters.Item(11) Then
                        ' Item 21 picks the mode. "N" lists only references with nonzero pending;
                        ' "Y", handled in the Else branch, lists every reference whatever its
                        ' pending. With item 21 "N" and pending 0, or with any other value of item
                        ' 21, the entry adds nothing.
                        If mstrClsRs.Fields("pending").Value <> 0 And ReportFilters.Item(21) = "N" Then
                            ' An entry whose key equals the previous row's still adds a row, but a
                            ' blank one, and its adjustment rows below are fetched and added
                            ' again. Only a new key writes the reference's own data.
                            If EndDate <> mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value Then
                                mm(0) = mstrClsRs.Fields("refno").Value
                                mm(1) = MasterData.Vchtype2ShortName(mstrClsRs.Fields("vchtype").Value)
                                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                    mm(2) = ADDateToAC(mstrClsRs.Fields("dated").Value)
                                Else
                                    mm(2) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                ' Index 3 is the first slot after the fixed columns. From here
                                ' each value lands at intJ, and intJ moves on only when that
                                ' value's column exists.
                                intJ = 3
                                If ReportFilters.Item(18) = "Y" Then
                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                    ' Each footer slot is kept as text. A blank slot starts at 0;
                                    ' then the row value is added to CDbl of the stored text, and
                                    ' the sum is stored back through FormatAmt with 2 decimals.
                                    ' Example: a stored 100.50 plus a row of 20.25 becomes the
                                    ' formatted 120.75. The slot index equals the column index, so
                                    ' each total belongs to its own column.
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                    intJ = intJ + 1
                                End If
                                ' Reference Amt. is the entry's own amount, while Pending Amt is
                                ' the net from the pending subquery. Both are added to their
                                ' footer slots, so the footer sums original amounts and remaining
                                ' amounts separately.
                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2))
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("amount").Value), 2))
                                intJ = intJ + 1
                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2))
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("pending").Value), 2))
                                intJ = intJ + 1
                                ' The due date follows the same AD-or-dd-MM-yyyy rule as the entry
                                ' date in slot 2.
                                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                    mm(intJ) = ADDateToAC(mstrClsRs.Fields("duedate").Value)
                                Else
                                    mm(intJ) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("duedate").Value, "dd-MM-yyyy")
                                End If
                                intJ = intJ + 1
                                ' Days shows only a positive age. An age of 0 or less is written
                                ' as a single space, so a reference due exactly on the as-on date
                                ' shows an empty-looking Days cell.
                                If dayDiff > 0 Then
                                    mm(intJ) = CStr(dayDiff)
                                    intJ = intJ + 1
                                Else
                                    mm(intJ) = " "
                                    intJ = intJ + 1
                                End If
                                ' A reference without a group has a DBNull group name and gets an
                                ' empty cell. The cursor still advances, so later columns stay in
                                ' place.
                                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                    If ReportFilters.Item(3) = "ALL" Then
                                        If (Not IsDBNull(mstrClsRs.Fields("refgrpName").Value)) = True Then
                                            mm(intJ) = CStr(mstrClsRs.Fields("refgrpName").Value)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    End If
                                End If
                                ' Each salesman slot holds the name only when its enablesaleman
                                ' flag is -1 and the name lookup is not DBNull; otherwise it is
                                ' blank. In every case the cursor moves one place.
                                If AppStartUp.SalesManBroker Then
                                    If mstrClsRs.Fields("enablesaleman1").Value = -1 Then
                                        If (Not IsDBNull(mstrClsRs.Fields("sm1").Value)) = True Then
                                            mm(intJ) = CStr(mstrClsRs.Fields("sm1").Value)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    Else
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    If mstrClsRs.Fields("enablesaleman2").Value = -1 Then
                                        If (Not IsDBNull(mstrClsRs.Fields("sm2").Value)) = True Then
                                            mm(intJ) = CStr(mstrClsRs.Fields("sm2").Value)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    Else
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    If mstrClsRs.Fields("enablesaleman3").Value = -1 Then
                                        If (Not IsDBNull(mstrClsRs.Fields("sm3").Value)) = True Then
                                            mm(intJ) = CStr(mstrClsRs.Fields("sm3").Value)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    Else
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                End If
                                If ReportFilters.Item(15) = "Y" Then
                                    mm(intJ) = CStr(mstrClsRs.Fields("narration").Value)
                                    intJ = intJ + 1
                                End If
                            Else
                                ' For a repeated key, blanks are written into exactly the slots
                                ' the full branch would use. The row added below therefore carries
                                ' no data, but it still gets a colour and a Tag.
                                mm(0) = ""

                                mm(1) = ""
                                mm(2) = ""
                                intJ = 3
                                If ReportFilters.Item(18) = "Y" Then
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                End If
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                If dayDiff > 0 Then
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                Else
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                End If
                                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                    If ReportFilters.Item(3) = "ALL" Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                End If
                                If AppStartUp.SalesManBroker Then
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                End If
                                If ReportFilters.Item(15) = "Y" Then
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                End If
                            End If
                            ' The key is saved after every written row, blank or full, so the next
                            ' entry is compared with this one.
                            EndDate = mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value
                            lst = New System.Windows.Forms.ListViewItem(mm)
                            ' The colour compares the reference's age with the account's ledgday.
                            ' Adjustment rows below reuse the same dayDiff, so they take the
                            ' colour of their reference.
                            If (dayDiff - ledgday) > 0 Then
                                lst.ForeColor = System.Drawing.Color.Red
                            End If
                            ' The Tag is a semicolon-separated string whose fourth and fifth
                            ' fields are the account name and the reference number. Neither value
                            ' is escaped, so a ';' inside either one adds fields for any code that
                            ' splits the Tag.
                            lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                            MastList.Items.Add(lst)
                            ' With item 14 "Y", each written reference row is followed by its Adj.
                            ' Ref. entries, matched on reference number, currency code and account
                            ' code. Apostrophes in the reference number are doubled inside the
                            ' quoted literal; the two codes are inserted as bare numbers.
                            If ReportFilters.Item(14) = "Y" Then
                                sSql = "select vchcode,vchtype,dated,narration,amount "
                                sSql = sSql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                sSql = sSql & "  from masteropening  where refno='" & Replace(mstrClsRs.Fields("refno").Value & "", "'", "''") & "' and CurrCode=" & mstrClsRs.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & mstrClsRs.Fields("mastercode").Value & ""
                                Dim clsRsMast As ADODB.Recordset
                                clsRsMast = New ADODB.Recordset
                                clsRsMast = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                                ' An adjustment row leaves every reference column blank and writes
                                ' only its four adjustment values. These go after all optional
                                ' columns, in the same order the columns were created.
                                While Not clsRsMast.EOF

                                    mm(0) = ""
                                    mm(1) = ""
                                    mm(2) = ""
                                    intJ = 3
                                    If ReportFilters.Item(18) = "Y" Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    ' These four blanks cover Reference Amt., Pending Amt, Due
                                    ' Date and Days, which always exist in this layout.
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                        If ReportFilters.Item(3) = "ALL" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    End If
                                    If AppStartUp.SalesManBroker Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    If ReportFilters.Item(15) = "Y" Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If

                                    ' Adj By shows the short name of the adjusting entry's voucher
                                    ' type.
                                    mm(intJ) = MasterData.Vchtype2ShortName(clsRsMast.Fields("vchtype").Value)
                                    intJ = intJ + 1
                                    If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                        mm(intJ) = ADDateToAC(clsRsMast.Fields("dated").Value)
                                    Else
                                        mm(intJ) = Microsoft.VisualBasic.Format(clsRsMast.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    intJ = intJ + 1
                                    Dim datediff1 As Object
                                    ' Clr. Days counts from the reference's entry date to the
                                    ' adjustment's date. A result of 0 or less shows as a space.
                                    ' Example: an adjustment 12 days after the reference shows 12;
                                    ' one on the same day shows blank.
                                    datediff1 = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(clsRsMast.Fields("dated").Value), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                    If datediff1 > 0 Then
                                        mm(intJ) = CStr(datediff1)
                                        intJ = intJ + 1
                                    Else
                                        mm(intJ) = " "
                                        intJ = intJ + 1
                                    End If
                                    ' The amount is negated for display and for the footer, so an
                                    ' adjustment stored as -400 shows and totals as 400 in the
                                    ' Adj. Amt slot.
                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsMast.Fields("amount").Value * -1), 2))
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsRsMast.Fields("amount").Value * -1), 2))
                                    intJ = intJ + 1
                                    lst = New System.Windows.Forms.ListViewItem(mm)
                                    If dayDiff - ledgday > 0 Then
                                        lst.ForeColor = System.Drawing.Color.Red
                                    End If
                                    ' Adjustment rows carry the same Tag as their reference row,
                                    ' so any code that reads the Tag gets the same account and
                                    ' reference from either row.
                                    lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                    MastList.Items.Add(lst)
                                    clsRsMast.MoveNext()
                                End While
                            End If
                        Else
                            ' Show-all mode builds the same row layout as the nonzero-pending
                            ' branch above. Column changes have to be made in both copies, or the
                            ' two modes will put values under different columns.
                            If ReportFilters.Item(21) = "Y" Then
                                ' The same duplicate key applies here, so a reference repeated in
                                ' consecutive entries again yields one full row followed by blank
                                ' rows.
                                If EndDate <> mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value Then
                                    mm(0) = mstrClsRs.Fields("refno").Value
                                    mm(1) = MasterData.Vchtype2ShortName(mstrClsRs.Fields("vchtype").Value)
                                    If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                        mm(2) = ADDateToAC(mstrClsRs.Fields("dated").Value)
                                    Else
                                        mm(2) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    intJ = 3
                                    If ReportFilters.Item(18) = "Y" Then
                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                        If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                            Throw_Total_Footer(intJ) = CStr(0)
                                        End If
                                        Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                        intJ = intJ + 1
                                    End If
                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2))
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("amount").Value), 2))
                                    intJ = intJ + 1
                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2))
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(mstrClsRs.Fields("pending").Value), 2))
                                    intJ = intJ + 1
                                    If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                        mm(intJ) = ADDateToAC(mstrClsRs.Fields("duedate").Value)
                                    Else
                                        mm(intJ) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("duedate").Value, "dd-MM-yyyy")
                                    End If
                                    intJ = intJ + 1
                                    If dayDiff > 0 Then
                                        mm(intJ) = CStr(dayDiff)
                                        intJ = intJ + 1
                                    Else
                                        mm(intJ) = " "
                                        intJ = intJ + 1
                                    End If
                                    If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                        If ReportFilters.Item(3) = "ALL" Then
                                            If (Not IsDBNull(mstrClsRs.Fields("refgrpName").Value)) = True Then
                                                mm(intJ) = CStr(mstrClsRs.Fields("refgrpName").Value)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        End If
                                    End If
                                    If AppStartUp.SalesManBroker Then
                                        If mstrClsRs.Fields("enablesaleman1").Value = -1 Then
                                            If (Not IsDBNull(mstrClsRs.Fields("sm1").Value)) = True Then
                                                mm(intJ) = CStr(mstrClsRs.Fields("sm1").Value)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        If mstrClsRs.Fields("enablesaleman2").Value = -1 Then
                                            If (Not IsDBNull(mstrClsRs.Fields("sm2").Value)) = True Then
                                                mm(intJ) = CStr(mstrClsRs.Fields("sm2").Value)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        If mstrClsRs.Fields("enablesaleman3").Value = -1 Then
                                            If (Not IsDBNull(mstrClsRs.Fields("sm3").Value)) = True Then
                                                mm(intJ) = CStr(mstrClsRs.Fields("sm3").Value)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    End If
                                    If ReportFilters.Item(15) = "Y" Then
                                        mm(intJ) = CStr(mstrClsRs.Fields("narration").Value)
                                        intJ = intJ + 1
                                    End If
                                Else
                                    mm(0) = ""

                                    mm(1) = ""
                                    mm(2) = ""
                                    intJ = 3
                                    If ReportFilters.Item(18) = "Y" Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    If dayDiff > 0 Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    Else
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                        If ReportFilters.Item(3) = "ALL" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    End If
                                    If AppStartUp.SalesManBroker Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                    If ReportFilters.Item(15) = "Y" Then
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                    End If
                                End If
                                EndDate = mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value
                                lst = New System.Windows.Forms.ListViewItem(mm)
                                If (dayDiff - ledgday) > 0 Then
                                    lst.ForeColor = System.Drawing.Color.Red
                                End If
                                lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                MastList.Items.Add(lst)
                                ' Adjustment rows in show-all mode follow the same layout,
                                ' colouring and footer rules as in the nonzero-pending mode.
                                If ReportFilters.Item(14) = "Y" Then
                                    sSql = "select vchcode,vchtype,dated,narration,amount "
                                    sSql = sSql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                    sSql = sSql & "  from masteropening  where refno='" & Replace(mstrClsRs.Fields("refno").Value & "", "'", "''") & "' and CurrCode=" & mstrClsRs.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & mstrClsRs.Fields("mastercode").Value & ""
                                    Dim clsRsMast As ADODB.Recordset
                                    clsRsMast = New ADODB.Recordset
                                    clsRsMast = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                                    While Not clsRsMast.EOF

                                        mm(0) = ""
                                        mm(1) = ""
                                        mm(2) = ""
                                        intJ = 3
                                        If ReportFilters.Item(18) = "Y" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                            If ReportFilters.Item(3) = "ALL" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        End If
                                        If AppStartUp.SalesManBroker Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        If ReportFilters.Item(15) = "Y" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If

                                        mm(intJ) = MasterData.Vchtype2ShortName(clsRsMast.Fields("vchtype").Value)
                                        intJ = intJ + 1
                                        If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                            mm(intJ) = ADDateToAC(clsRsMast.Fields("dated").Value)
                                        Else
                                            mm(intJ) = Microsoft.VisualBasic.Format(clsRsMast.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        intJ = intJ + 1
                                        Dim datediff1 As Object
                                        datediff1 = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(clsRsMast.Fields("dated").Value), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                        If datediff1 > 0 Then
                                            mm(intJ) = CStr(datediff1)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = " "
                                            intJ = intJ + 1
                                        End If
                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsMast.Fields("amount").Value * -1), 2))
                                        If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                            Throw_Total_Footer(intJ) = CStr(0)
                                        End If
                                        Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsRsMast.Fields("amount").Value * -1), 2))
                                        intJ = intJ + 1
                                        lst = New System.Windows.Forms.ListViewItem(mm)
                                        If dayDiff - ledgday > 0 Then
                                            lst.ForeColor = System.Drawing.Color.Red
                                        End If
                                        lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                        MastList.Items.Add(lst)
                                        clsRsMast.MoveNext()
                                    End While
                                End If
                            End If
                        End If

                    End If

                    mstrClsRs.MoveNext()
                End While
                ' Two fully blank rows separate the receivable rows from the sections that follow.
                ' They are added even when no reference was listed.
                Dim p As Integer
                For p = 0 To 1
                    mm(0) = ""

                    mm(1) = ""
                    mm(2) = ""

                    mm(3) = ""

                    mm(4) = ""
                    mm(5) = ""
                    mm(6) = ""
                    mm(7) = ""
                    mm(8) = ""
                    mm(9) = ""
                    mm(10) = ""
                    mm(11) = ""
                    mm(12) = ""
                    mm(13) = ""
                    mm(14) = ""
                    mm(15) = ""
                    mm(16) = ""
                    lst = New System.Windows.Forms.ListViewItem(mm)
                    MastList.Items.Add(lst)
                Next
                ' Item 17 "Y" adds a payable section listing the account's negative-amount
                ' entries. Unlike the receivable part, it has no pending test and no duplicate
                ' check: every entry that passes the age filter gets its own row.
                If ReportFilters.Item(17) = "Y" Then ' Payable Sides Account
                    dblTmpAmount = 0
                    dblTmpPendAmount = 0
                    dblTMPBSAmount = 0

                    ' The heading text goes into slot 0 while the rest of mm is still blank from
                    ' the spacer rows, so only the first cell shows text. Later rows clear slot 0
                    ' again before use.
                    mm(0) = "Payable Amount : - "
                    lst = New System.Windows.Forms.ListViewItem(mm)
                    lst.ForeColor = System.Drawing.Color.Blue
                    MastList.Items.Add(lst)
                    ' Here the account is matched by name or by alias among mastertype 2 rows, not
                    ' through MasterName2Code. Every such account sharing the name or alias in
                    ' item 2 contributes entries. Apostrophes in the name are doubled.
                    strCriteria = "select mastercode,(select " & QuotedColumnName(ReportFilters.Item(10)) & " from master1 where code=masteropening.mastercode)as account,CurrCode,orginalbillamt,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                    strCriteria = strCriteria & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                    strCriteria = strCriteria & " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                    strCriteria = strCriteria & " from masteropening where method in('new ref.','Adj. Ref.','Append Ref.','Advance') and amount<0 "
                    strCriteria = strCriteria & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                    strCriteria = strCriteria & " and mastercode in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "'))  order by dated,vchcode "
                    clsRsData = New ADODB.Recordset
                    clsRsData = QueryExecutor.RunSqlQueryReturn(strCriteria, 1)
                    i = 1
                    Dim dayDiff As Object
                    While Not clsRsData.EOF

                        ' Progress restarts for this section and runs over its own RecordCount.
                        PrgressBar.Value = (i / clsRsData.RecordCount) * 100
                        i = i + 1
                        mm(0) = ""

                        mm(1) = ""
                        mm(2) = ""
                        mm(3) = ""

                        mm(4) = ""
                        mm(5) = ""
                        mm(6) = ""
                        mm(7) = ""
                        mm(8) = ""
                        mm(9) = ""
                        mm(10) = ""
                        mm(11) = ""
                        mm(12) = ""
                        mm(13) = ""
                        mm(14) = ""
                        mm(15) = ""
                        mm(16) = ""
                        If ReportFilters.Item(6) = "Due" Then
                            dayDiff = DateDiff(DateInterval.Day, CDate(clsRsData.Fields("duedate").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        Else
                            dayDiff = DateDiff(DateInterval.Day, CDate(clsRsData.Fields("dated").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        End If
                        ' Payables use the same aging choice (item 6) and the same minimum-days
                        ' filter (item 11) as receivables.
                        If dayDiff >= ReportFilters.Item(11) Then
                            mm(0) = clsRsData.Fields("refno").Value
                            mm(1) = MasterData.Vchtype2ShortName(clsRsData.Fields("vchtype").Value)
                            If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                mm(2) = ADDateToAC(clsRsData.Fields("dated").Value)
                            Else
                                mm(2) = Microsoft.VisualBasic.Format(clsRsData.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            intJ = 3
                            If ReportFilters.Item(18) = "Y" Then
                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsData.Fields("orginalbillamt").Value), 2))
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsRsData.Fields("orginalbillamt").Value), 2))
                                intJ = intJ + 1
                            End If
                            ' Amount and pending are negated, so a stored -300 shows as 300. These
                            ' positive values are added into the same footer slots that hold the
                            ' receivable amounts, at the same indices.
                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsData.Fields("amount").Value * -1), 2))
                            If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                Throw_Total_Footer(intJ) = CStr(0)
                            End If
                            Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsRsData.Fields("amount").Value * -1), 2))
                            intJ = intJ + 1
                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsData.Fields("pending").Value * -1), 2))
                            If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                Throw_Total_Footer(intJ) = CStr(0)
                            End If
                            Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsRsData.Fields("pending").Value * -1), 2))
                            intJ = intJ + 1
                            If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                mm(intJ) = ADDateToAC(clsRsData.Fields("duedate").Value)
                            Else
                                mm(intJ) = Microsoft.VisualBasic.Format(clsRsData.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            intJ = intJ + 1
                            If dayDiff > 0 Then
                                mm(intJ) = CStr(dayDiff)
                                intJ = intJ + 1
                            Else
                                mm(intJ) = " "
                                intJ = intJ + 1
                            End If
                            ' Payable rows fill no reference-group or salesman slots, so the
                            ' narration is written at the index right after Days.
                            If ReportFilters.Item(15) = "Y" Then
                                mm(intJ) = CStr(clsRsData.Fields("narration").Value)
                                intJ = intJ + 1
                            End If

                            lst = New System.Windows.Forms.ListViewItem(mm)
                            ' Chocolate marks payable rows. The Tag switches to the voucher form
                            ' tempvalue;vchcode;vchtype;seriescode; instead of the reference form
                            ' used for receivables.
                            lst.ForeColor = System.Drawing.Color.Chocolate
                            lst.Tag = "tempvalue;" & clsRsData.Fields("vchcode").Value & ";" & clsRsData.Fields("vchtype").Value & ";" & clsRsData.Fields("seriescode").Value & ";"
                            MastList.Items.Add(lst)

                        End If
                        clsRsData.MoveNext()

                    End While
                    ' A blank row closes the payable section, whether or not any payable entry was
                    ' listed.
                    mm(0) = ""

                    mm(1) = ""
                    mm(2) = ""

                    mm(3) = ""

                    mm(4) = ""
                    mm(5) = ""
                    mm(6) = ""
                    mm(7) = ""
                    mm(8) = ""
                    mm(9) = ""
                    mm(10) = ""
                    mm(11) = ""
                    mm(12) = ""
                    mm(13) = ""
                    mm(14) = ""
                    mm(15) = ""
                    mm(16) = ""
                    lst = New System.Windows.Forms.ListViewItem(mm)
                    MastList.Items.Add(lst)
                End If
                '-------------------------------------------------------------------------------------------------------------------------------
                'For Calulating All Balance Accounts
                '-------------------------------------------------------------------------------------------------------------------------------


                If ReportFilters.Item(16) = "Y" Then

                    ' Item 16 "Y" adds an on-account summary, starting with a blank spacer row.
                    mm(0) = ""

                    mm(1) = ""
                    mm(2) = ""

                    mm(3) = ""

                    mm(4) = ""
                    mm(5) = ""
                    mm(6) = ""
                    mm(7) = ""
                    mm(8) = ""
                    mm(9) = ""
                    mm(10) = ""
                    mm(11) = ""
                    mm(12) = ""
                    mm(13) = ""
                    mm(14) = ""
                    mm(15) = ""
                    mm(16) = ""
                    lst = New System.Windows.Forms.ListViewItem(mm)
                    MastList.Items.Add(lst)
                    ' ParentCode1 receives the opening-plus-new-reference sum in the first loop
                    ' below, and ParentCode2 a voucher's net in the second. The second loop also
                    ' reads ParentCode1, so both start at 0.
                    Dim ParentCode1 As Object = 0
                    Dim ParentCode2 As Object = 0

                    ' For each matching account: opening is v12 from master1; vchamt sums v3 of
                    ' the account's tran2 rows in the date range; refamt sums its masteropening
                    ' entries in range with vchtype above 0; refamt1 sums its vchtype 0 entries
                    ' with no date limit.
                    sql = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                    sql = sql & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                    sql = sql & " ) as vchamt  "
                    sql = sql & "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                    sql = sql & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                    sql = sql & " and vchtype>0) as refamt "
                    sql = sql & "  ,(select sum(amount) from masteropening where mastercode=master1.code  and vchtype=0) as refamt1"
                    sql = sql & "  from master1 where code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "'))"
                    clsRsData = New ADODB.Recordset
                    clsRsData = QueryExecutor.RunSqlQueryReturn(sql, 1)
                    i = 1
                    While Not clsRsData.EOF
                        ' The bar runs over the matched accounts. With a single matching account
                        ' it jumps straight to 100.
                        PrgressBar.Value = (i / clsRsData.RecordCount) * 100
                        i = i + 1
                        mm(0) = ""
                        mm(1) = ""
                        mm(2) = ""
                        mm(3) = ""
                        mm(4) = ""
                        mm(5) = ""
                        mm(6) = ""
                        mm(7) = ""
                        mm(8) = ""
                        mm(9) = ""
                        mm(10) = ""
                        mm(11) = ""
                        mm(12) = ""
                        mm(13) = ""
                        mm(14) = ""
                        mm(15) = ""
                        Dim VchAmt As Object
                        ' A SUM over no rows returns NULL, so each of the four parts falls back to
                        ' 0 before they are added.
                        If Not IsDBNull(clsRsData.Fields("vchamt").Value) Then
                            VchAmt = clsRsData.Fields("vchamt").Value
                        Else
                            VchAmt = 0
                        End If
                        Dim refamt As Object
                        If Not IsDBNull(clsRsData.Fields("refamt").Value) Then
                            refamt = clsRsData.Fields("refamt").Value
                        Else
                            refamt = 0
                        End If
                        Dim refamt1 As Object
                        If Not IsDBNull(clsRsData.Fields("refamt1").Value) Then
                            refamt1 = clsRsData.Fields("refamt1").Value
                        Else
                            refamt1 = 0
                        End If
                        Dim Opening As Object
                        If Not IsDBNull(clsRsData.Fields("opening").Value) Then
                            Opening = clsRsData.Fields("opening").Value
                        Else
                            Opening = 0
                        End If


                        ' The On Account figure is the plain sum of the four parts, passed with
                        ' Lable11 to ReverseConvert_Currency. Example: opening 1,000, vchamt -400,
                        ' refamt 250 and refamt1 0 give 850.
                        mm(0) = "On Account: " & ReverseConvert_Currency(VchAmt + refamt + Opening + refamt1, Lable11)
                        lst = New System.Windows.Forms.ListViewItem(mm)
                        lst.ForeColor = System.Drawing.Color.Blue

                        MastList.Items.Add(lst)


                        clsRsData.MoveNext()


                    End While
                    ' A blue separator row follows the On Account lines. Slot 16 still holds the
                    ' blank left by the spacer row.
                    mm(0) = "=============================="

                    mm(1) = ""
                    mm(2) = ""

                    mm(3) = ""

                    mm(4) = ""
                    mm(5) = ""
                    mm(6) = ""
                    mm(7) = ""
                    mm(8) = ""
                    mm(9) = ""
                    mm(10) = ""
                    mm(11) = ""
                    mm(13) = ""
                    mm(14) = ""
                    mm(15) = ""
                    mm(12) = ""
                    lst = New System.Windows.Forms.ListViewItem(mm)
                    lst.ForeColor = System.Drawing.Color.Blue
                    MastList.Items.Add(lst)

                    ' Lists the account's vchtype 0 entries with method 'new ref.', grouped by
                    ' account and voucher type, with the account's v12 value alongside as opning.
                    sql = " select vchtype,sum(amount) as amt ,mastercode ,(select v12 from master1 where code=masteropening.mastercode) as opning from masteropening where vchtype=0 and mastercode in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "')) and method = 'new ref.' group by mastercode ,vchtype"
                    clsRsData = New ADODB.Recordset
                    clsRsData = QueryExecutor.RunSqlQueryReturn(sql, 1)
                    i = 1
                    While Not clsRsData.EOF
                        PrgressBar.Value = (i / clsRsData.RecordCount) * 100
                        i = i + 1
                        mm(0) = ""
                        mm(1) = ""
                        mm(2) = ""
                        mm(3) = ""
                        mm(4) = ""
                        mm(5) = ""
                        mm(6) = ""
                        mm(7) = ""
                        mm(8) = ""
                        mm(9) = ""
                        mm(10) = ""
                        mm(11) = ""
                        mm(12) = ""
                        mm(13) = ""
                        mm(14) = ""
                        mm(15) = ""
                        ' ParentCode1 adds opning to the grouped sum, and a zero result adds no
                        ' row. The displayed sign is always negative: 500 shows as -500, and -200
                        ' stays -200.
                        ParentCode1 = (clsRsData.Fields("opning").Value + clsRsData.Fields("amt").Value)
                        If ParentCode1 <> 0 Then
                            ' Slots 0 and 1 both show the voucher type's short name, because this
                            ' row has no reference number.
                            mm(0) = MasterData.Vchtype2ShortName(clsRsData.Fields("vchtype").Value)
                            mm(1) = MasterData.Vchtype2ShortName(clsRsData.Fields("vchtype").Value)

                            ' Dated shows GetQuarterEndDate's result for a fixed argument,
                            ' formatted dd-MM-yyyy regardless of the company date mode.
                            mm(2) = Microsoft.VisualBasic.Format(CDate(GetQuarterEndDate("01-01-2010")), "dd-MM-yyyy")
                            If ParentCode1 > 0 Then
                                ' This value uses footer slot 3, which is Org. Bill Amt. when item
                                ' 18 is "Y" and Reference Amt. otherwise.
                                mm(3) = Strmulcurr & " " & CStr(FormatAmt(CDbl(ParentCode1 * -1), 2))
                                intJ = 3
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(ParentCode1 * -1), 2))
                            Else
                                mm(3) = Strmulcurr & " " & CStr(FormatAmt(CDbl(ParentCode1), 2))
                                intJ = 3
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(ParentCode1), 2))
                            End If
                            lst = New System.Windows.Forms.ListViewItem(mm)

                            lst.ForeColor = System.Drawing.Color.Chocolate
                            ' This Tag has the voucher shape but carries vchtype, then mastercode
                            ' twice, instead of vchcode, vchtype and seriescode.
                            lst.Tag = "tempvalue;" & clsRsData.Fields("vchtype").Value & ";" & clsRsData.Fields("mastercode").Value & ";" & clsRsData.Fields("mastercode").Value & ";"
                            MastList.Items.Add(lst)
                        End If
                        clsRsData.MoveNext()

                    End While
                    '------------------------------------------------------------------------------
                    'For Calulating All Advance Balance Payments Accounts
                    '-----------------------------------------------------------------------------
                    Dim sqlhhf As String
                    ' Lists the account's tran2 vouchers in the date range. amt sums masteropening
                    ' entries with the same account, voucher code and voucher type, so it is the
                    ' part of the voucher already spread over references.
                    sqlhhf = " select vchtype,seriescode,vchcode,vchno,dated,v3,mastercode1,(select sum(amount) from masteropening where mastercode=tran2.mastercode1 and vchcode=tran2.vchcode and vchtype=tran2.vchtype) as amt from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "')) "
                    sqlhhf = sqlhhf & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                    Dim clsRsData1 As ADODB.Recordset
                    clsRsData1 = New ADODB.Recordset
                    clsRsData1 = QueryExecutor.RunSqlQueryReturn(sqlhhf, 1)
                    While Not clsRsData1.EOF
                        mm(0) = ""
                        mm(1) = ""
                        mm(2) = ""
                        mm(3) = ""
                        mm(4) = ""
                        mm(5) = ""
                        mm(6) = ""
                        mm(7) = ""
                        mm(8) = ""
                        mm(9) = ""
                        mm(10) = ""
                        mm(11) = ""
                        mm(12) = ""
                        mm(13) = ""
                        mm(14) = ""
                        mm(15) = ""
                        If Not IsDBNull(clsRsData1.Fields("amt").Value) Then
                            ' ParentCode2 is the voucher's v3 plus its reference entries, with a
                            ' NULL sum counted as 0. A zero result means the voucher is fully
                            ' matched, and it gets no row.
                            ParentCode2 = clsRsData1.Fields("v3").Value + clsRsData1.Fields("amt").Value
                        Else
                            ParentCode2 = clsRsData1.Fields("v3").Value + 0
                        End If
                        If ParentCode2 <> 0 Then


                            ' The voucher number is trimmed and shown where reference numbers
                            ' appear in the receivable rows.
                            mm(0) = Trim(clsRsData1.Fields("vchno").Value)
                            mm(1) = MasterData.Vchtype2ShortName(clsRsData1.Fields("vchtype").Value)
                            If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                mm(2) = ADDateToAC(clsRsData1.Fields("dated").Value)
                            Else
                                mm(2) = Microsoft.VisualBasic.Format(clsRsData1.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            ' The sign depends on ParentCode1 as left by the previous loop (0 if
                            ' that loop had no rows), not on ParentCode2. When ParentCode1 is
                            ' positive, ParentCode2 is negated, so -120 shows as 120; otherwise
                            ' ParentCode2 is shown unchanged.
                            If ParentCode1 > 0 Then
                                mm(3) = Strmulcurr & " " & CStr(FormatAmt(CDbl((ParentCode2 * -1)), 2))

                                intJ = 3
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                ' The result is added to footer slot 3, the same slot as the
                                ' new-reference balance above.
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(ParentCode2 * -1), 2))
                            Else
                                mm(3) = Strmulcurr & " " & CStr(FormatAmt((CDbl(ParentCode2)), 2))
                                intJ = 3
                                If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                    Throw_Total_Footer(intJ) = CStr(0)
                                End If
                                Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(ParentCode2), 2))
                            End If
                            lst = New System.Windows.Forms.ListViewItem(mm)

                            lst.ForeColor = System.Drawing.Color.Chocolate
                            lst.Tag = "tempvalue;" & clsRsData1.Fields("vchcode").Value & ";" & clsRsData1.Fields("vchtype").Value & ";" & clsRsData1.Fields("seriescode").Value & ";"
                            MastList.Items.Add(lst)
                        End If

                        clsRsData1.MoveNext()

                    End While
                End If
                ' Item 13 "Y" writes the account's vchtype 14 entry with the highest vchcode into
                ' the fourth footer label. The query asks for one row; even with more, each pass
                ' overwrites the label, so only the last row read would remain.
                If ReportFilters.Item(13) = "Y" Then
                    'Last Receipt

                    sql = "SELECT  top 1 v3 , dated from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2) & "", "'", "''") & "')) and vchtype=14  order by vchcode desc "
                    clsRsData = New ADODB.Recordset
                    clsRsData = QueryExecutor.RunSqlQueryReturn(sql, 1)
                    While Not clsRsData.EOF

                        ' The date is shown in the field's default string form, without the AD
                        ' conversion or the dd-MM-yyyy format used in the rows.
                        Lbl_Footer4.Text = " Last Receipt:" & Strmulcurr & " " & FormatAmt(CDbl(clsRsData.Fields("v3").Value), 2) & " On : " & clsRsData.Fields("dated").Value

                        clsRsData.MoveNext()


                    End While

                End If
                ' Item 12 "Y" shows the account balance up to the end date in item 8. A negative
                ' balance appears as its absolute value followed by Dr; anything else appears as
                ' is, followed by Cr. Example: -750 shows as 750 Dr, and 300 shows as 300 Cr.
                If ReportFilters.Item(12) = "Y" Then

                    Dim dblAmt As Double = MasterData.GetAccountBalance(MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0), ReportFilters.Item(8), 0, True, False)
                    If dblAmt < 0 Then
                        Lbl_Footer3.Text = "(Ledger Balance : " & Strmulcurr & " " & FormatAmt(dblAmt * -1, 2) & " Dr)"
                    Else
                        Lbl_Footer3.Text = "(Ledger Balance : " & Strmulcurr & " " & FormatAmt(dblAmt, 2) & " Cr)"
                    End If
                End If
            ElseIf ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "GROUP" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then
                ' Per-account layout. The Account column comes first, so Ref. No., Type and Dated
                ' move to 1, 2 and 3 and the optional cursor starts at 4. Each section of the
                ' single-account branch runs once per account found.
                MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)

                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("Org. Bill Amt.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Reference Amt.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Days", 100, HorizontalAlignment.Right)
                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                    If ReportFilters.Item(3) = "ALL" Then
                        MastList.Columns.Add("Reference Group", 160, HorizontalAlignment.Left)
                    End If
                End If

                If AppStartUp.SalesManBroker Then
                    MastList.Columns.Add("Saleman1", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman2", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Saleman3", 160, HorizontalAlignment.Left)
                End If
                If ReportFilters.Item(15) = "Y" Then MastList.Columns.Add("Narration", 200, HorizontalAlignment.Left)
                If ReportFilters.Item(14) = "Y" Then
                    MastList.Columns.Add("Adj By", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Clr. Days", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amt", 100, HorizontalAlignment.Right)
                End If


                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' 21 slots still suffice. The widest layout here has 18 columns (indices 0 to 17),
                ' and receivable rows clear up to 17.
                ReDim mm(20)

                LoadPreferencesMaster("OutstandingBillsReceivable", MastList)


                ' As before, the duplicate key starts at a value that cannot match any real key.
                ' It is also reset for every account below.
                EndDate = "99999999999.99"
                Dim StartDate As Double
                StartDate = 0

                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                    Lbl_Header5.Text = "Report Date As On : " & ADDateToAC(ReportFilters.Item(9))
                Else
                    Lbl_Header5.Text = "Report Date As On : " & Microsoft.VisualBasic.Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
                End If
                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                    Lbl_Header4.Text = "Date From : " & ADDateToAC(ReportFilters.Item(7)) & " To : " & ADDateToAC(ReportFilters.Item(8))
                Else
                    Lbl_Header4.Text = "Date From : " & Microsoft.VisualBasic.Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy") & " To : " & Microsoft.VisualBasic.Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy")
                End If
                ' The second header line names the selection mode, with item 1 as the group name
                ' and item 2 as the category name.
                If ReportFilters.Item(0) = "ALL" Then
                    Lbl_Header2.Text = "AccountName   :  All Account"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Lbl_Header2.Text = "AccountGroup Name  : " & ReportFilters.Item(1)
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    Lbl_Header2.Text = "AccountName   :  Selected"
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "AccountCategory  : " & ReportFilters.Item(2)
                End If
                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                    If ReportFilters.Item(3) = "ALL" Then
                        Lbl_Header3.Text = "All Reference Group "
                    ElseIf ReportFilters.Item(3) = "ONE" Then
                        Lbl_Header3.Text = "Reference Group Name : " & ReportFilters.Item(5)
                    End If
                End If

                ' Builds the account list: distinct mastercodes that have entries in
                ' masteropening, with their names, narrowed by item 0. "ALL" adds no filter.
                strCriteria = "select * from (select  mastercode,(select name from master1 where code=masteropening.mastercode) as pname from masteropening "
                If ReportFilters.Item(0) = "ALL" Then
                    strCriteria = strCriteria & " "
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    ' GroupNameToCode's text is followed directly by -1 inside the list, so it
                    ' must end with a comma for the list to parse; "5," gives (5,-1).
                    strCriteria = strCriteria & " where mastercode in (select code from master1 where mastertype=2 and parentgrp in (" & GroupNameToCode(ReportFilters.Item(1), False) & "-1)) "
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedAccount is inserted as is. It must be a non-empty,
                    ' comma-separated list of codes; an empty value gives "in ()".
                    strCriteria = strCriteria & " where mastercode in (" & AppGlobals.TempSelectedAccount & ") "
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    ' Category mode keeps accounts whose mastercategory rows have the catecode of
                    ' the category named in item 2.
                    strCriteria = strCriteria & " where mastercode in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ") "
                End If

                ' Grouping by mastercode lists each account once, and the outer select orders the
                ' accounts by name.
                strCriteria = strCriteria & "  group by mastercode) as v order by pname "

                clsRsData = New ADODB.Recordset

                clsRsData = QueryExecutor.RunSqlQueryReturn(strCriteria, 1)
                ' When no account is found, nothing is added and control falls through to
                ' EndReport.
                If clsRsData.RecordCount > 0 Then

                    ' One pass per account: receivable rows with per-currency subtotals, two
                    ' spacer rows, then the optional payable and on-account sections, each scoped
                    ' to this account's code.
                    While Not clsRsData.EOF
                        Dim strAbstractAccount As String
                        Dim ledgday As Integer
                        ledgday = 0
                        ' ledgday is read again for each account, with the same v4 lookup and
                        ' default of 0 as in the single-account layout.
                        strAbstractAccount = "select v4 from master1 where code = " & clsRsData.Fields("mastercode").Value & ""
                        Dim clsRsMast As ADODB.Recordset
                        clsRsMast = New ADODB.Recordset
                        clsRsMast = QueryExecutor.RunSqlQueryReturn(strAbstractAccount, 1)
                        If clsRsMast.RecordCount > 0 Then
                            ledgday = clsRsMast.Fields("v4").Value
                        End If
                        ' Resetting the key per account makes the first reference of every account
                        ' print in full, even if the previous account ended with the same key.
                        EndDate = "99999999999.99"
                        sql = "select mastercode,(select name from master1 where code=masteropening.refgrp) as refgrpName,(select " & QuotedColumnName(ReportFilters.Item(10)) & " from master1 where code=masteropening.mastercode)as Account,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                        sql = sql & " ,(select m1.b6 from master1 as m1 where m1.code=masteropening.mastercode) as enabmulcurr"
                        sql = sql & " ,CurrCode as mulcurr,orginalbillamt,enablesaleman1,enablesaleman2,enablesaleman3,refcode"
                        sql = sql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                        sql = sql & " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                        sql = sql & " ,(select s1.name from master1 as s1 where s1.code = masteropening.saleman1) as sm1"
                        sql = sql & " ,(select s2.name from master1 as s2 where s2.code = masteropening.saleman2) as sm2"
                        sql = sql & " ,(select s3.name from master1 as s3 where s3.code = masteropening.saleman3) as sm3"
                        sql = sql & " from masteropening where method in('new ref.','Adj. Ref.','Append Ref.','Advance') and amount>0 "
                        If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                            If ReportFilters.Item(3) = "ALL" Then
                                sql = sql & ""
                            ElseIf ReportFilters.Item(3) = "ONE" Then
                                sql = sql & "  and refgrp= " & MasterData.MasterName2Code(ReportFilters.Item(5), 115, 0) & ""
                            End If
                        End If
                        If AppStartUp.SalesManBroker Then
                            If ReportFilters.Item(16) = "Y" Then
                                sql = sql & " and (saleman1=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & " or saleman2=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & " or saleman3=" & MasterData.MasterName2Code(ReportFilters.Item(20), 19, 0) & ") "
                            End If
                        End If
                        sql = sql & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                        ' The account code from the list is inserted directly as a number, so each
                        ' query covers exactly one account.
                        sql = sql & " and mastercode in (" & clsRsData.Fields("mastercode").Value & ") order by dated,refcode,CurrCode "

                        Dim mstrClsRs As ADODB.Recordset
                        Dim intJ As Object
                        Dim tmpRef As String
                        mstrClsRs = New ADODB.Recordset
                        mstrClsRs = QueryExecutor.RunSqlQueryReturn(sql, 1)
                        tmpRef = ""
                        intJ = 0
                        ' These Dims have initializers, so the subtotals, currency trackers and
                        ' Strmulcurr restart at their initial values for every account instead of
                        ' carrying over from the previous one.
                        Dim dblTmpAmount As Double = 0
                        Dim dblTmpPendAmount As Double = 0
                        Dim dblTMPBSAmount As Double = 0
                        Dim dblTmpAdjAmount As Double = 0
                        Dim tempnum1 As Long = -1
                        Dim Strmulcurr As String = ""
                        Dim tmpnumber1 As Long = -1
                        i = 1

                        While Not mstrClsRs.EOF

                            ' Progress restarts at the start of each account's entries and runs
                            ' over that account's own RecordCount.
                            PrgressBar.Value = (i / mstrClsRs.RecordCount) * 100
                            i = i + 1
                            mm(0) = ""
                            mm(1) = ""

                            mm(2) = ""
                            mm(3) = ""

                            mm(4) = ""
                            mm(5) = ""
                            mm(6) = ""
                            mm(7) = ""
                            mm(8) = ""
                            mm(9) = ""
                            mm(10) = ""
                            mm(11) = ""
                            mm(12) = ""
                            mm(13) = ""
                            mm(14) = ""
                            mm(15) = ""
                            mm(16) = ""
                            ' Slot 17 is cleared here because the widest layout in this branch
                            ' reaches index 17.
                            mm(17) = ""
                            If mstrClsRs.Fields("enabmulcurr").Value = -1 Then
                                Strmulcurr = MasterData.MasterCode2Name(mstrClsRs.Fields("mulcurr").Value)
                            Else
                                Strmulcurr = ""
                            End If
                            ' tmpnumber1 holds the previous entry's currency, and a change zeroes
                            ' the three subtotals. By that point the lookahead after MoveNext has
                            ' already written the previous group's Total row, so nothing is lost.
                            If tmpnumber1 <> mstrClsRs.Fields("mulcurr").Value Then
                                dblTmpAmount = 0
                                dblTmpPendAmount = 0
                                dblTMPBSAmount = 0
                            End If
                            tmpnumber1 = mstrClsRs.Fields("mulcurr").Value
                            Dim dayDiff As Object
                            If ReportFilters.Item(6) = "Due" Then
                                dayDiff = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("duedate").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            Else
                                dayDiff = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            End If
                            If dayDiff >= ReportFilters.Item(11) Then
                                If mstrClsRs.Fields("pending").Value <> 0 And ReportFilters.Item(21) = "N" Then
                                    If EndDate <> mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value Then
                                        ' The account name from the list fills slot 0 of every
                                        ' full row, not only the first row of the account.
                                        mm(0) = clsRsData.Fields("pname").Value
                                        mm(1) = mstrClsRs.Fields("refno").Value
                                        mm(2) = MasterData.Vchtype2ShortName(mstrClsRs.Fields("vchtype").Value)
                                        If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                            mm(3) = ADDateToAC(mstrClsRs.Fields("dated").Value)
                                        Else
                                            mm(3) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("dated").Value, "dd-MM-yyyy")
                                        End If

                                        intJ = 4
                                        If ReportFilters.Item(18) = "Y" Then
                                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                            ' In this layout the receivable amounts feed the
                                            ' per-currency subtotals, not Throw_Total_Footer. Each
                                            ' addition uses the FormatAmt-rounded value, so the
                                            ' subtotal equals the sum of what is displayed.
                                            dblTMPBSAmount = dblTMPBSAmount + FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2)
                                            intJ = intJ + 1
                                        End If

                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2))
                                        dblTmpAmount = dblTmpAmount + FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2)
                                        intJ = intJ + 1
                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2))
                                        dblTmpPendAmount = dblTmpPendAmount + FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2)
                                        intJ = intJ + 1
                                        mm(intJ) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("duedate").Value, "dd-MM-yyyy")
                                        intJ = intJ + 1
                                        If dayDiff > 0 Then
                                            mm(intJ) = CStr(dayDiff)
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = " "
                                            intJ = intJ + 1
                                        End If
                                        If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                            If ReportFilters.Item(3) = "ALL" Then
                                                If (Not IsDBNull(mstrClsRs.Fields("refgrpName").Value)) = True Then
                                                    mm(intJ) = CStr(mstrClsRs.Fields("refgrpName").Value)
                                                    intJ = intJ + 1
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            End If
                                        End If
                                        If AppStartUp.SalesManBroker Then
                                            If mstrClsRs.Fields("enablesaleman1").Value = -1 Then
                                                If (Not IsDBNull(mstrClsRs.Fields("sm1").Value)) = True Then
                                                    mm(intJ) = CStr(mstrClsRs.Fields("sm1").Value)
                                                    intJ = intJ + 1
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If

                                            If mstrClsRs.Fields("enablesaleman2").Value = -1 Then
                                                If (Not IsDBNull(mstrClsRs.Fields("sm2").Value)) = True Then
                                                    mm(intJ) = CStr(mstrClsRs.Fields("sm2").Value)
                                                    intJ = intJ + 1
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If

                                            If mstrClsRs.Fields("enablesaleman3").Value = -1 Then
                                                If (Not IsDBNull(mstrClsRs.Fields("sm3").Value)) = True Then
                                                    mm(intJ) = CStr(mstrClsRs.Fields("sm3").Value)
                                                    intJ = intJ + 1
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        End If
                                        If ReportFilters.Item(15) = "Y" Then
                                            mm(intJ) = CStr(mstrClsRs.Fields("narration").Value)
                                            intJ = intJ + 1
                                        End If
                                    Else
                                        mm(0) = ""

                                        mm(1) = ""
                                        mm(2) = ""

                                        mm(3) = ""
                                        intJ = 4
                                        If ReportFilters.Item(18) = "Y" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        mm(intJ) = ""
                                        intJ = intJ + 1
                                        If dayDiff > 0 Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        Else
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                            If ReportFilters.Item(3) = "ALL" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        End If

                                        If AppStartUp.SalesManBroker Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                        If ReportFilters.Item(15) = "Y" Then
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                        End If
                                    End If
                                    EndDate = mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value
                                    lst = New System.Windows.Forms.ListViewItem(mm)
                                    If dayDiff - ledgday > 0 Then
                                        lst.ForeColor = System.Drawing.Color.Red
                                    End If

                                    lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                    MastList.Items.Add(lst)
                                    ' Adjustment rows here are matched exactly as in the
                                    ' single-account layout. They start their cursor at 4 and skip
                                    ' the same optional slots.
                                    If ReportFilters.Item(14) = "Y" Then
                                        sSql = "select vchcode,vchtype,dated,narration,amount "
                                        sSql = sSql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                        sSql = sSql & "  from masteropening  where refno='" & Replace(mstrClsRs.Fields("refno").Value & "", "'", "''") & "' and CurrCode=" & mstrClsRs.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & mstrClsRs.Fields("mastercode").Value & ""
                                        Dim clsRsMast1 As ADODB.Recordset
                                        clsRsMast1 = New ADODB.Recordset
                                        clsRsMast1 = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                                        While Not clsRsMast1.EOF

                                            mm(0) = ""
                                            mm(1) = ""
                                            mm(2) = ""
                                            mm(3) = ""
                                            intJ = 4
                                            If ReportFilters.Item(18) = "Y" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                                If ReportFilters.Item(3) = "ALL" Then
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            End If

                                            If AppStartUp.SalesManBroker Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            If ReportFilters.Item(15) = "Y" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            mm(intJ) = MasterData.Vchtype2ShortName(clsRsMast1.Fields("vchtype").Value)
                                            intJ = intJ + 1
                                            If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                                mm(intJ) = ADDateToAC(clsRsMast1.Fields("dated").Value)
                                            Else
                                                mm(intJ) = Microsoft.VisualBasic.Format(clsRsMast1.Fields("dated").Value, "dd-MM-yyyy")
                                            End If
                                            intJ = intJ + 1
                                            Dim datediff1 As Object
                                            datediff1 = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(clsRsMast1.Fields("dated").Value), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                            If datediff1 > 0 Then
                                                mm(intJ) = CStr(datediff1)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = " "
                                                intJ = intJ + 1
                                            End If
                                            ' Adjustment amounts in this layout are shown negated,
                                            ' but they are added to neither the subtotals nor the
                                            ' footer.
                                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsMast1.Fields("amount").Value * -1), 2))

                                            intJ = intJ + 1


                                            lst = New System.Windows.Forms.ListViewItem(mm)

                                            If (dayDiff) - ledgday > 0 Then
                                                lst.ForeColor = System.Drawing.Color.Red
                                            End If

                                            lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                            MastList.Items.Add(lst)
                                            clsRsMast1.MoveNext()
                                        End While
                                    End If
                                Else
                                    ' Show-all mode again mirrors the nonzero-pending branch,
                                    ' including subtotals and adjustment rows.
                                    If ReportFilters.Item(21) = "Y" Then
                                        If EndDate <> mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value Then
                                            mm(0) = clsRsData.Fields("pname").Value
                                            mm(1) = mstrClsRs.Fields("refno").Value
                                            mm(2) = MasterData.Vchtype2ShortName(mstrClsRs.Fields("vchtype").Value)
                                            If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                                mm(3) = ADDateToAC(mstrClsRs.Fields("dated").Value)
                                            Else
                                                mm(3) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("dated").Value, "dd-MM-yyyy")
                                            End If

                                            intJ = 4
                                            If ReportFilters.Item(18) = "Y" Then
                                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2))
                                                dblTMPBSAmount = dblTMPBSAmount + FormatAmt(CDbl(mstrClsRs.Fields("orginalbillamt").Value), 2)
                                                intJ = intJ + 1
                                            End If

                                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2))
                                            dblTmpAmount = dblTmpAmount + FormatAmt(CDbl(mstrClsRs.Fields("amount").Value), 2)
                                            intJ = intJ + 1
                                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2))
                                            dblTmpPendAmount = dblTmpPendAmount + FormatAmt(CDbl(mstrClsRs.Fields("pending").Value), 2)
                                            intJ = intJ + 1
                                            mm(intJ) = Microsoft.VisualBasic.Format(mstrClsRs.Fields("duedate").Value, "dd-MM-yyyy")
                                            intJ = intJ + 1
                                            If dayDiff > 0 Then
                                                mm(intJ) = CStr(dayDiff)
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = " "
                                                intJ = intJ + 1
                                            End If
                                            If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                                If ReportFilters.Item(3) = "ALL" Then
                                                    If (Not IsDBNull(mstrClsRs.Fields("refgrpName").Value)) = True Then
                                                        mm(intJ) = CStr(mstrClsRs.Fields("refgrpName").Value)
                                                        intJ = intJ + 1
                                                    Else
                                                        mm(intJ) = ""
                                                        intJ = intJ + 1
                                                    End If
                                                End If
                                            End If
                                            If AppStartUp.SalesManBroker Then
                                                If mstrClsRs.Fields("enablesaleman1").Value = -1 Then
                                                    If (Not IsDBNull(mstrClsRs.Fields("sm1").Value)) = True Then
                                                        mm(intJ) = CStr(mstrClsRs.Fields("sm1").Value)
                                                        intJ = intJ + 1
                                                    Else
                                                        mm(intJ) = ""
                                                        intJ = intJ + 1
                                                    End If
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If

                                                If mstrClsRs.Fields("enablesaleman2").Value = -1 Then
                                                    If (Not IsDBNull(mstrClsRs.Fields("sm2").Value)) = True Then
                                                        mm(intJ) = CStr(mstrClsRs.Fields("sm2").Value)
                                                        intJ = intJ + 1
                                                    Else
                                                        mm(intJ) = ""
                                                        intJ = intJ + 1
                                                    End If
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If

                                                If mstrClsRs.Fields("enablesaleman3").Value = -1 Then
                                                    If (Not IsDBNull(mstrClsRs.Fields("sm3").Value)) = True Then
                                                        mm(intJ) = CStr(mstrClsRs.Fields("sm3").Value)
                                                        intJ = intJ + 1
                                                    Else
                                                        mm(intJ) = ""
                                                        intJ = intJ + 1
                                                    End If
                                                Else
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            End If
                                            If ReportFilters.Item(15) = "Y" Then
                                                mm(intJ) = CStr(mstrClsRs.Fields("narration").Value)
                                                intJ = intJ + 1
                                            End If
                                        Else
                                            mm(0) = ""

                                            mm(1) = ""
                                            mm(2) = ""

                                            mm(3) = ""
                                            intJ = 4
                                            If ReportFilters.Item(18) = "Y" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            mm(intJ) = ""
                                            intJ = intJ + 1
                                            If dayDiff > 0 Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            Else
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                                If ReportFilters.Item(3) = "ALL" Then
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                            End If

                                            If AppStartUp.SalesManBroker Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                            If ReportFilters.Item(15) = "Y" Then
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                            End If
                                        End If
                                        ' The key is saved after each written row in this mode as
                                        ' well, so consecutive repeats still collapse into blank
                                        ' rows.
                                        EndDate = mstrClsRs.Fields("refno").Value & "@@@@@" & Strmulcurr & "@@@@@" & mstrClsRs.Fields("refcode").Value
                                        lst = New System.Windows.Forms.ListViewItem(mm)
                                        If dayDiff - ledgday > 0 Then
                                            lst.ForeColor = System.Drawing.Color.Red
                                        End If
                                        lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                        MastList.Items.Add(lst)
                                        If ReportFilters.Item(14) = "Y" Then
                                            sSql = "select vchcode,vchtype,dated,narration,amount "
                                            sSql = sSql & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                                            sSql = sSql & "  from masteropening  where refno='" & Replace(mstrClsRs.Fields("refno").Value & "", "'", "''") & "' and CurrCode=" & mstrClsRs.Fields("mulcurr").Value & " and method = 'Adj. Ref.' and mastercode=" & mstrClsRs.Fields("mastercode").Value & ""
                                            Dim clsRsMast1 As ADODB.Recordset
                                            clsRsMast1 = New ADODB.Recordset
                                            clsRsMast1 = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                                            While Not clsRsMast1.EOF

                                                mm(0) = ""
                                                mm(1) = ""
                                                mm(2) = ""
                                                mm(3) = ""
                                                intJ = 4
                                                If ReportFilters.Item(18) = "Y" Then
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                mm(intJ) = ""
                                                intJ = intJ + 1
                                                If AppStartUp.udtAccountBillByBillConfigDet.EnableGrpRef = True Then
                                                    If ReportFilters.Item(3) = "ALL" Then
                                                        mm(intJ) = ""
                                                        intJ = intJ + 1
                                                    End If
                                                End If
                                                If AppStartUp.SalesManBroker Then
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If

                                                If ReportFilters.Item(15) = "Y" Then
                                                    mm(intJ) = ""
                                                    intJ = intJ + 1
                                                End If
                                                mm(intJ) = MasterData.Vchtype2ShortName(clsRsMast1.Fields("vchtype").Value)
                                                intJ = intJ + 1
                                                If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                                    mm(intJ) = ADDateToAC(clsRsMast1.Fields("dated").Value)
                                                Else
                                                    mm(intJ) = Microsoft.VisualBasic.Format(clsRsMast1.Fields("dated").Value, "dd-MM-yyyy")
                                                End If
                                                intJ = intJ + 1
                                                Dim datediff1 As Object
                                                datediff1 = DateDiff(DateInterval.Day, CDate(mstrClsRs.Fields("dated").Value), CDate(clsRsMast1.Fields("dated").Value), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                                If datediff1 > 0 Then
                                                    mm(intJ) = CStr(datediff1)
                                                    intJ = intJ + 1
                                                Else
                                                    mm(intJ) = " "
                                                    intJ = intJ + 1
                                                End If
                                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsRsMast1.Fields("amount").Value * -1), 2))
                                                intJ = intJ + 1
                                                lst = New System.Windows.Forms.ListViewItem(mm)
                                                If (dayDiff) - ledgday > 0 Then
                                                    lst.ForeColor = System.Drawing.Color.Red
                                                End If

                                                lst.Tag = "tempvalue1;BillReferenceDetails;Y;" & MasterData.MasterCode2Name(mstrClsRs.Fields("mastercode").Value) & ";" & mstrClsRs.Fields("refno").Value & ";" & "Y" & ";"
                                                MastList.Items.Add(lst)
                                                clsRsMast1.MoveNext()
                                            End While
                                        End If
                                    End If

                                End If
                            End If
                            ' Lookahead: after moving on, the next entry's currency is compared
                            ' with the current one, so a Total row can close the currency group
                            ' before the next entry's row. Example: currencies A, A, B give rows
                            ' A, A, Total A, then B, and the final Total after the loop.
                            mstrClsRs.MoveNext()
                            If mstrClsRs.EOF = False Then
                                tempnum1 = mstrClsRs.Fields("mulcurr").Value
                            Else
                                ' At EOF the loop exits here, skipping the lookahead check. The
                                ' last group's total is written after the loop.
                                Exit While
                            End If
                            If tempnum1 <> tmpnumber1 Then
                                ' A group whose three sums are all zero, such as one where every
                                ' entry failed the filters, gets no Total row.
                                If dblTMPBSAmount <> 0 Or dblTmpAmount <> 0 Or dblTmpPendAmount <> 0 Then
                                    ' The Total row puts "Total" in the Account column and the
                                    ' three sums at the indices the rows used, each with the
                                    ' current entry's currency prefix. The remaining slots are
                                    ' blanked so detail text does not leak in.
                                    mm(0) = "Total"

                                    mm(1) = ""
                                    mm(2) = ""
                                    mm(3) = ""
                                    intJ = 4
                                    If ReportFilters.Item(18) = "Y" Then
                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTMPBSAmount, 2))
                                        intJ = intJ + 1
                                    End If
                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTmpAmount, 2))
                                    intJ = intJ + 1

                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTmpPendAmount, 2))
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1
                                    mm(intJ) = ""
                                    intJ = intJ + 1

                                    lst = New System.Windows.Forms.ListViewItem(mm)
                                    lst.ForeColor = System.Drawing.Color.Blue
                                    MastList.Items.Add(lst)
                                End If
                            End If

                        End While
                        ' Writes the total of the last currency group, which the lookahead never
                        ' reaches. An account with no qualifying entries gets none.
                        If dblTMPBSAmount <> 0 Or dblTmpAmount <> 0 Or dblTmpPendAmount <> 0 Then
                            mm(0) = "Total"

                            mm(1) = ""
                            mm(2) = ""
                            mm(3) = ""
                            intJ = 4
                            If ReportFilters.Item(18) = "Y" Then
                                mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTMPBSAmount, 2))
                                intJ = intJ + 1
                            End If
                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTmpAmount, 2))
                            intJ = intJ + 1

                            mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(dblTmpPendAmount, 2))
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1
                            mm(intJ) = ""
                            intJ = intJ + 1

                            lst = New System.Windows.Forms.ListViewItem(mm)
                            lst.ForeColor = System.Drawing.Color.Blue
                            MastList.Items.Add(lst)
                        End If
                        Dim p As Integer
                        ' Two blank spacer rows follow each account's receivables, before its
                        ' optional sections.
                        For p = 0 To 1
                            mm(0) = ""

                            mm(1) = ""
                            mm(2) = ""

                            mm(3) = ""

                            mm(4) = ""
                            mm(5) = ""
                            mm(6) = ""
                            mm(7) = ""
                            mm(8) = ""
                            mm(9) = ""
                            mm(10) = ""
                            mm(11) = ""
                            mm(12) = ""
                            mm(13) = ""
                            mm(14) = ""
                            mm(15) = ""
                            mm(16) = ""
                            lst = New System.Windows.Forms.ListViewItem(mm)
                            MastList.Items.Add(lst)
                        Next
                        ' Per-account payable section. The subtotals are zeroed first, so the
                        ' Total row below covers payables alone. Unlike the receivable rows of
                        ' this layout, payable amounts are also added to Throw_Total_Footer, at
                        ' the indices the receivable columns use.
                        If ReportFilters.Item(17) = "Y" Then ' Payable Sides Account
                            dblTmpAmount = 0
                            dblTmpPendAmount = 0
                            dblTMPBSAmount = 0

                            mm(0) = "Payable Amount : - "
                            lst = New System.Windows.Forms.ListViewItem(mm)
                            lst.ForeColor = System.Drawing.Color.Blue
                            MastList.Items.Add(lst)
                            strCriteria = "select mastercode,(select " & QuotedColumnName(ReportFilters.Item(10)) & " from master1 where code=masteropening.mastercode)as account,CurrCode,orginalbillamt,vchcode,vchtype,refno,dated,duedate,amount,narration   "
                            strCriteria = strCriteria & " ,(select seriescode from tran1 where vchcode=masteropening.vchcode ) as seriescode "
                            strCriteria = strCriteria & " ,(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "
                            strCriteria = strCriteria & " from masteropening where method in('new ref.','Adj. Ref.','Append Ref.','Advance') and amount<0 "
                            strCriteria = strCriteria & "  and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                            ' Here the account is selected by its code, not by name or alias as in
                            ' the single-account payable query.
                            strCriteria = strCriteria & " and mastercode in (" & clsRsData.Fields("mastercode").Value & ")  order by dated,vchcode "
                            Dim clsrsdata1 As ADODB.Recordset
                            clsrsdata1 = New ADODB.Recordset
                            clsrsdata1 = QueryExecutor.RunSqlQueryReturn(strCriteria, 1)
                            i = 1


                            While Not clsrsdata1.EOF

                                PrgressBar.Value = (i / clsrsdata1.RecordCount) * 100
                                i = i + 1
                                mm(0) = ""

                                mm(1) = ""
                                mm(2) = ""
                                mm(3) = ""

                                mm(4) = ""
                                mm(5) = ""
                                mm(6) = ""
                                mm(7) = ""
                                mm(8) = ""
                                mm(9) = ""
                                mm(10) = ""
                                mm(11) = ""
                                mm(12) = ""
                                mm(13) = ""
                                mm(14) = ""
                                mm(15) = ""
                                mm(16) = ""
                                Dim dayDiff As Object
                                If ReportFilters.Item(6) = "Due" Then
                                    dayDiff = DateDiff(DateInterval.Day, CDate(clsrsdata1.Fields("duedate").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                Else
                                    dayDiff = DateDiff(DateInterval.Day, CDate(clsrsdata1.Fields("dated").Value), CDate(ReportFilters.Item(9)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                End If
                                If dayDiff >= ReportFilters.Item(11) Then
                                    ' Payable rows leave the Account column empty and start at
                                    ' Ref. No.
                                    mm(1) = clsrsdata1.Fields("refno").Value
                                    mm(2) = MasterData.Vchtype2ShortName(clsrsdata1.Fields("vchtype").Value)
                                    If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                        mm(3) = ADDateToAC(clsrsdata1.Fields("dated").Value)
                                    Else
                                        mm(3) = Microsoft.VisualBasic.Format(clsrsdata1.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    intJ = 4
                                    If ReportFilters.Item(18) = "Y" Then
                                        mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsrsdata1.Fields("orginalbillamt").Value), 2))

                                        dblTMPBSAmount = dblTMPBSAmount + FormatAmt(CDbl(clsrsdata1.Fields("orginalbillamt").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                            Throw_Total_Footer(intJ) = CStr(0)
                                        End If
                                        Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsrsdata1.Fields("orginalbillamt").Value), 2))
                                        intJ = intJ + 1
                                    End If

                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsrsdata1.Fields("amount").Value * -1), 2))
                                    ' Each payable amount is negated before it goes into both the
                                    ' subtotal and the footer, so a stored -300 adds 300 to each.
                                    dblTmpAmount = dblTmpAmount + FormatAmt(CDbl(clsrsdata1.Fields("amount").Value * -1), 2)
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsrsdata1.Fields("amount").Value * -1), 2))
                                    intJ = intJ + 1

                                    mm(intJ) = Strmulcurr & " " & CStr(FormatAmt(CDbl(clsrsdata1.Fields("pending").Value * -1), 2))
                                    dblTmpPendAmount = dblTmpPendAmount + FormatAmt(CDbl(clsrsdata1.Fields("pending").Value * -1), 2)
                                    If Len(Trim(Throw_Total_Footer(intJ))) = 0 Then
                                        Throw_Total_Footer(intJ) = CStr(0)
                                    End If
                                    Throw_Total_Footer(intJ) = CStr(FormatAmt(CDbl(Throw_Total_Footer(intJ)) + CDbl(clsrsdata1.Fields("pending").Value * -1), 2))
                                    intJ = intJ + 1

                                    mm(intJ) = Microsoft.VisualBasic.Format(clsrsdata1.Fields("duedate").Value, "dd-MM-yyyy")
                                    intJ = intJ + 1
                                    If dayDiff > 0 Then
                                        mm(intJ) = CStr(dayDiff)
                                        intJ = intJ + 1
                                    Else
                                        mm(intJ) = " "
                                        intJ = intJ + 1
                                    End If
                                    If ReportFilters.Item(15) = "Y" Then
                                        mm(intJ) = CStr(clsrsdata1.Fields("narration").Value)
                                        intJ = intJ + 1
                                    End If


                                    lst = New System.Windows.Forms.ListViewItem(mm)

                                    lst.ForeColor = System.Drawing.Color.Chocolate
                                    ' Payable rows carry the voucher-form Tag, as in the
                                    ' single-account layout.
                                    lst.Tag = "tempvalue;" & clsrsdata1.Fields("vchcode").Value & ";" & clsrsdata1.Fields("vchtype").Value & ";" & clsrsdata1.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(lst)

                                End If
                                clsrsdata1.MoveNext()

                            End While
                            ' The payable Total label sits in the Ref. No. column, and its amounts
                            ' carry no currency prefix, unlike the receivable Total rows.
                            If dblTMPBSAmount <> 0 Or dblTmpAmount <> 0 Or dblTmpPendAmount <> 0 Then
                                mm(1) = "Total"

                                mm(2) = ""
                                mm(3) = ""
                                intJ = 4
                                If ReportFilters.Item(18) = "Y" Then
                                    mm(intJ) = FormatAmt(dblTMPBSAmount, 2)
                                    intJ = intJ + 1
                                End If
                                mm(intJ) = FormatAmt(dblTmpAmount, 2)
                                intJ = intJ + 1

                                mm(intJ) = FormatAmt(dblTmpPendAmount, 2)
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""
                                intJ = intJ + 1
                                mm(intJ) = ""

                                lst = New System.Windows.Forms.ListViewItem(mm)
                                lst.ForeColor = System.Drawing.Color.Blue
                                MastList.Items.Add(lst)
                            End If

                            ' A blank row closes this account's payable section.
                            mm(0) = ""

                            mm(1) = ""
                            mm(2) = ""

                            mm(3) = ""

                            mm(4) = ""
                            mm(5) = ""
                            mm(6) = ""
                            mm(7) = ""
                            mm(8) = ""
                            mm(9) = ""
                            mm(10) = ""
                            mm(11) = ""
                            mm(12) = ""
                            mm(13) = ""
                            mm(14) = ""
                            mm(15) = ""
                            mm(16) = ""
                            lst = New System.Windows.Forms.ListViewItem(mm)

                            MastList.Items.Add(lst)
                        End If
                        '-------------------------------------------------------------------------------------------------------------------------------
                        'For Calulating All Balance Accounts
                        '-------------------------------------------------------------------------------------------------------------------------------

                        If ReportFilters.Item(16) = "Y" Then

                            ' Per-account on-account section. It uses the same four-part formula
                            ' as the single-account branch, but is keyed on this account's code
                            ' rather than on name or alias.
                            mm(0) = ""

                            mm(1) = ""
                            mm(2) = ""

                            mm(3) = ""

                            mm(4) = ""
                            mm(5) = ""
                            mm(6) = ""
                            mm(7) = ""
                            mm(8) = ""
                            mm(9) = ""
                            mm(10) = ""
                            mm(11) = ""
                            mm(12) = ""
                            mm(13) = ""
                            mm(14) = ""
                            mm(15) = ""
                            mm(16) = ""
                            lst = New System.Windows.Forms.ListViewItem(mm)
                            MastList.Items.Add(lst)
                            Dim ParentCode1 As Object = 0
                            Dim ParentCode2 As Object = 0

                            sql = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                            sql = sql & " and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                            sql = sql & ") as vchamt  "
                            sql = sql & "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                            sql = sql & " and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                            sql = sql & "and vchtype>0) as refamt "
                            sql = sql & "  ,(select sum(amount) from masteropening where mastercode=master1.code  and vchtype=0) as refamt1"
                            sql = sql & "  from master1 where code in (" & clsRsData.Fields("mastercode").Value & ")"
                            Dim clsRsOnAccount As ADODB.Recordset
                            clsRsOnAccount = New ADODB.Recordset
                            clsRsOnAccount = QueryExecutor.RunSqlQueryReturn(sql, 1)
                            i = 1
                            While Not clsRsOnAccount.EOF
                                PrgressBar.Value = (i / clsRsOnAccount.RecordCount) * 100
                                i = i + 1
                                mm(0) = ""
                                mm(1) = ""
                                mm(2) = ""
                                mm(3) = ""
                                mm(4) = ""
                                mm(5) = ""
                                mm(6) = ""
                                mm(7) = ""
                                mm(8) = ""
                                mm(9) = ""
                                mm(10) = ""
                                mm(11) = ""
                                mm(12) = ""
                                mm(13) = ""
                                mm(14) = ""
                                mm(15) = ""
                                Dim VchAmt As Object
                                If Not IsDBNull(clsRsOnAccount.Fields("vchamt").Value) Then
                                    VchAmt = clsRsOnAccount.Fields("vchamt").Value
                                Else
                                    VchAmt = 0
                                End If
                                Dim refamt As Object
                                If Not IsDBNull(clsRsOnAccount.Fields("refamt").Value) Then
                                    refamt = clsRsOnAccount.Fields("refamt").Value
                                Else
                                    refamt = 0
                                End If
                                Dim refamt1 As Object
                                If Not IsDBNull(clsRsOnAccount.Fields("refamt1").Value) Then
                                    refamt1 = clsRsOnAccount.Fields("refamt1").Value
                                Else
                                    refamt1 = 0
                                End If
                                Dim Opening As Object
                                If Not IsDBNull(clsRsOnAccount.Fields("opening").Value) Then
                                    Opening = clsRsOnAccount.Fields("opening").Value
                                Else
                                    Opening = 0
                                End If


                                ' The On Account figure is computed exactly as in the
                                ' single-account branch, once for this account.
                                mm(0) = "On Account: " & ReverseConvert_Currency(VchAmt + refamt + Opening + refamt1, Lable11)
                                lst = New System.Windows.Forms.ListViewItem(mm)
                                lst.ForeColor = System.Drawing.Color.Blue

                                MastList.Items.Add(lst)


                                clsRsOnAccount.MoveNext()


                            End While
                            mm(0) = "=============================="

                            mm(1) = ""
                            mm(2) = ""

                            mm(3) = ""

                            mm(4) = ""
                            mm(5) = ""
                            mm(6) = ""
                            mm(7) = ""
                            mm(8) = ""
                            mm(9) = ""
                            mm(10) = ""
                            mm(11) = ""
                            mm(13) = ""
                            mm(14) = ""
                            mm(15) = ""
                            mm(12) = ""
                            lst = New System.Windows.Forms.ListViewItem(mm)
                            lst.ForeColor = System.Drawing.Color.Blue
                            MastList.Items.Add(lst)

                            ' The new-reference balance query is keyed on this account's code.
                            sql = " select vchtype,sum(amount) as amt ,mastercode ,(select v12 from master1 where code=masteropening.mastercode) as opning from masteropening where vchtype=0 and mastercode in (" & clsRsData.Fields("mastercode").Value & ") and method = 'new ref.' group by mastercode ,vchtype"
                            clsRsOnAccount = New ADODB.Recordset
                            clsRsOnAccount = QueryExecutor.RunSqlQueryReturn(sql, 1)
                            i = 1
                            While Not clsRsOnAccount.EOF
                                PrgressBar.Value = (i / clsRsOnAccount.RecordCount) * 100
                                i = i + 1
                                mm(0) = ""
                                mm(1) = ""
                                mm(2) = ""
                                mm(3) = ""
                                mm(4) = ""
                                mm(5) = ""
                                mm(6) = ""
                                mm(7) = ""
                                mm(8) = ""
                                mm(9) = ""
                                mm(10) = ""
                                mm(11) = ""
                                mm(12) = ""
                                mm(13) = ""
                                mm(14) = ""
                                mm(15) = ""
                                ' Same sign rule as the single-account version, but the value goes
                                ' to slot 4 and is not added to Throw_Total_Footer.
                                ParentCode1 = (clsRsOnAccount.Fields("opning").Value + clsRsOnAccount.Fields("amt").Value)
                                If ParentCode1 <> 0 Then
                                    mm(0) = ""
                                    ' Slots 1 and 2 both show the voucher type's short name, so
                                    ' the Account column stays empty.
                                    mm(1) = MasterData.Vchtype2ShortName(clsRsOnAccount.Fields("vchtype").Value)

                                    mm(2) = MasterData.Vchtype2ShortName(clsRsOnAccount.Fields("vchtype").Value)
                                    mm(3) = Microsoft.VisualBasic.Format(CDate(GetQuarterEndDate("01-01-2010")), "dd-MM-yyyy")
                                    If ParentCode1 > 0 Then
                                        mm(4) = Strmulcurr & " " & CStr(FormatAmt(CDbl(ParentCode1 * -1), 2))
                                    Else
                                        mm(4) = Strmulcurr & " " & CStr(FormatAmt(CDbl(ParentCode1), 2))
                                    End If
                                    lst = New System.Windows.Forms.ListViewItem(mm)

                                    lst.ForeColor = System.Drawing.Color.Chocolate
                                    lst.Tag = "tempvalue;" & clsRsOnAccount.Fields("vchtype").Value & ";" & clsRsOnAccount.Fields("mastercode").Value & ";" & clsRsOnAccount.Fields("mastercode").Value & ";"
                                    MastList.Items.Add(lst)
                                End If
                                clsRsOnAccount.MoveNext()

                            End While
                            '------------------------------------------------------------------------------
                            'For Calulating All Advance Balance Payments Accounts
                            '-----------------------------------------------------------------------------
                            Dim sqlhhf As String
                            ' The voucher query for advances is keyed on this account's code, with
                            ' the same date range.
                            sqlhhf = " select vchtype,seriescode,vchcode,vchno,dated,v3,mastercode1,(select sum(amount) from masteropening where mastercode=tran2.mastercode1 and vchcode=tran2.vchcode and vchtype=tran2.vchtype) as amt from tran2 where mastercode1 in (" & clsRsData.Fields("mastercode").Value & ") "
                            sqlhhf = sqlhhf & " and dated >= " & FormatSDate(CDate(ReportFilters.Item(7)), 0, False) & " and dated <= " & FormatSDate(CDate(ReportFilters.Item(8)), 0, False) & ""
                            Dim clsRsData1 As ADODB.Recordset
                            clsRsData1 = New ADODB.Recordset
                            clsRsData1 = QueryExecutor.RunSqlQueryReturn(sqlhhf, 1)
                            While Not clsRsData1.EOF
                                mm(0) = ""
                                mm(1) = ""
                                mm(2) = ""
                                mm(3) = ""
                                mm(4) = ""
                                mm(5) = ""
                                mm(6) = ""
                                mm(7) = ""
                                mm(8) = ""
                                mm(9) = ""
                                mm(10) = ""
                                mm(11) = ""
                                mm(12) = ""
                                mm(13) = ""
                                mm(14) = ""
                                mm(15) = ""
                                If Not IsDBNull(clsRsData1.Fields("amt").Value) Then
                                    ParentCode2 = clsRsData1.Fields("v3").Value + clsRsData1.Fields("amt").Value
                                Else
                                    ParentCode2 = clsRsData1.Fields("v3").Value + 0
                                End If
                                If ParentCode2 <> 0 Then

                                    mm(0) = ""
                                    mm(1) = Trim(clsRsData1.Fields("vchno").Value)
                                    mm(2) = MasterData.Vchtype2ShortName(clsRsData1.Fields("vchtype").Value)
                                    If AppGlobals.Comp_CompanyDateType = strCDT_AD Then
                                        mm(3) = ADDateToAC(clsRsData1.Fields("dated").Value)
                                    Else
                                        mm(3) = Microsoft.VisualBasic.Format(clsRsData1.Fields("dated").Value, "dd-MM-yyyy")
                                    End If

                                    ' Again the sign follows ParentCode1 as left by the preceding
                                    ' loop, not ParentCode2 itself. Nothing here is added to the
                                    ' footer.
                                    If ParentCode1 > 0 Then
                                        mm(4) = Strmulcurr & " " & CStr(FormatAmt(CDbl((ParentCode2 * -1)), 2))
                                    Else
                                        mm(4) = Strmulcurr & " " & CStr(FormatAmt((CDbl(ParentCode2)), 2))
                                    End If
                                    lst = New System.Windows.Forms.ListViewItem(mm)

                                    lst.ForeColor = System.Drawing.Color.Chocolate
                                    lst.Tag = "tempvalue;" & clsRsData1.Fields("vchcode").Value & ";" & clsRsData1.Fields("vchtype").Value & ";" & clsRsData1.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(lst)
                                End If

                                clsRsData1.MoveNext()

                            End While
                        End If
                        ' The loop moves to the next account only after all of this account's
                        ' sections have been written.
                        clsRsData.MoveNext()

                    End While


                End If


            End If
        End If
' Reached by falling out of either layout, by the skip path and by the abort jump from the
' single-account loop. In every case it sets both global flags to True, hides the bar and lets
' pending window messages run before returning.
EndReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps the column name in square brackets and doubles any ']' inside it, so the name stays a
    ''' single identifier when spliced into SQL: name gives [name], and a]b gives [a]]b].
    ''' </summary>
    Private Shared Function QuotedColumnName(ByVal columnName As Object) As String
        Return "[" & Replace(CStr(columnName) & "", "]", "]]") & "]"
    End Function

End Class
