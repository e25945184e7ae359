' Builds a job work order statement in a ListView for one reference, item and party, listing order
' vouchers (method 1) and their adjustment vouchers (method 2) within a date range. A single UNION
' ALL query returns one grouped row per voucher with correlated sums of main, alternate and sub
' quantities and of amount. It reads vchjobdetails for raw material and vchitemref for everything
' else. Each row is written into a shared string array whose slot order must match the columns
' added first, and quantities and amounts are added into Throw_Total_Footer at the same slot
' index. The ReportReload flag, passed by reference, makes a second call with Refresh checked only
' set the abort flags instead of reloading.
Imports GALRAZO.modMain
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters slots read here: 0 party name, 1 item name, 2 refcode (put into the SQL text
    ''' as is), 3 and 4 the from and to dates, 5 the master1 column shown as the party name, 6 the
    ''' unit choice, 7 "Y" to show amounts, 8 "Due" to filter by due date, and 9 "Raw Material" to
    ''' read vchjobdetails.
    ''' </summary>
    Public Sub loadJobWorkOutStatementOrderdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the company date type equals CompanyDateTypeAD, dates in the header and rows go
        ' through DateToCalendarString; otherwise they are formatted dd-MM-yyyy.
        Const CalenderType As String = CompanyDateTypeAD
        Dim ReportRowCounter As Integer

        ' With Refresh checked on an already loaded report, the call only sets the abort flags and
        ' hides the progress bar. Nothing is cleared or rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller's flag is set here and the next call with
            ' Refresh checked takes the branch above.
            ReportReload = True

            ' loopcnt has 41 slots. The widest row uses 11 (3 fixed, 3 order, 3 adjustment,
            ' amount, remarks), and the loop clears only slots 0 to 15 per row.
            Dim loopcnt(40) As String
            Dim lvitem As System.Windows.Forms.ListViewItem
            Dim ind As Integer

            ' salamt holds the current row's amount. It is reassigned inside the first quantity
            ' branch of each row rather than reset at the start of the row.
            Dim salamt As Double = 0
            Dim Postalamt As Double = 0

            LableHading.Text = "Job Work Order Out Statements - Adjustment Details"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The order of these columns is the order in which ind advances in the row loop. For
            ' example, with "All" and amounts shown, Main Ord. Qty. is slot 3, Main Adj. Qty. slot
            ' 6, Amount slot 9 and Remarks slot 10.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch.No./Type", 150, HorizontalAlignment.Center)
            ' "All" adds three order quantity columns here and three adjustment columns below. Any
            ' other unit value adds one of each, and the row loop makes the same choice.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty.", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Adj. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty.", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' The Remarks heading is always added, but every row writes an empty string into this
            ' slot.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)


            ' Lbl_Header3 is not set by this method, while the date range goes into Lbl_Header5.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(6)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)

            If AppGlobals.Comp_CompanyDateType = CalenderType Then
                Lbl_Header5.Text = "From : " & DateToCalendarString(ReportFilters.Item(3)) & " To : " & DateToCalendarString(ReportFilters.Item(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            Dim TrueDateFilter As String
            Dim DueDateFilter As String
            Dim showOrder As Long = -1
            Dim showAdj As Long = -1

            ' "Due" filters on the due date, named duedated in vchjobdetails and duedate in
            ' vchitemref; any other value filters on the voucher date. TrueDateFilter carries the
            ' ip. prefix for the correlated subqueries, and DueDateFilter is the unprefixed form
            ' for the outer query; both use the same range.
            If ReportFilters.Item(8) = "Due" Then
                If ReportFilters.Item(9) = "Raw Material" Then
                    TrueDateFilter = " and ip.duedated>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedated<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
                    DueDateFilter = " and duedated>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    TrueDateFilter = " and ip.duedate>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
                    DueDateFilter = " and duedate>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
            Else
                TrueDateFilter = " and ip.dated>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
                DueDateFilter = " and dated>=" & DateConvert(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & DateConvert(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            Dim rs As ADODB.Recordset
            Dim MySql As String

            showOrder = -1
            ' "Raw Material" reads job rows of rectype 800 from vchjobdetails; any other value
            ' reads rectype 20 rows from vchitemref.
            If ReportFilters.Item(9) = "Raw Material" Then
                ' The party name is read from the master1 column whose name is given in
                ' ReportFilters(5), limited to mastertype 2. The series from tran1 is used only in
                ' the row tag.
                MySql = "select dated,vchno,vchtype,refcode,method,jobid,duedated,mastercode1,mastercode2,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                ' "All" selects three sums, aliased tmqty1, taqty1 and tsqty1, from v3, v8 and
                ' v13. Main, Alternate and Sub each select one sum, always aliased tqty1, so the
                ' loop picks which aliases to read by the same filter.
                If ReportFilters.Item(6) = "All" Then
                    ' Each sum is correlated on vchcode and repeats the refcode, item, party,
                    ' method and date filters, so it totals only the matching lines of that one
                    ' voucher. In this order half, the quantity sums count only vchtype 11 lines.
                    MySql = MySql & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tmqty1,"
                    MySql = MySql & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as taqty1,"
                    MySql = MySql & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    MySql = MySql & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    MySql = MySql & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    MySql = MySql & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype=11   and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                End If
                ' The amount sum counts vchtypes 11, 4, 13 and 39. On the order half it can
                ' therefore include lines that the vchtype 11 quantity sums leave out.
                MySql = MySql & ",(select sum(v15) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as amt"
                ' Grouping by the voucher columns collapses several matching lines of one voucher
                ' into one row. The per-voucher totals come from the subqueries, not from the
                ' grouping.
                MySql = MySql & "  from vchjobdetails where method=1 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 800 & ")" & DueDateFilter & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                MySql = MySql & " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2"
                ' The second half lists adjustment vouchers (method 2) with the same column list,
                ' so UNION ALL lines the columns up by position and keeps duplicate rows.
                MySql = MySql & " union all "
                MySql = MySql & " select dated,vchno,vchtype,refcode,method,jobid,duedated,mastercode1,mastercode2,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    MySql = MySql & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tmqty1,"
                    MySql = MySql & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as taqty1,"
                    MySql = MySql & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    MySql = MySql & " (select sum(v3) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    MySql = MySql & " (select sum(v8) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    MySql = MySql & " (select sum(v13) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                End If

                MySql = MySql & ",(select sum(v15) from vchjobdetails as ip where ip.rectype in (" & 800 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as amt"
                ' The outer adjustment query here leaves out vchtype 11 vouchers. The vchitemref
                ' branch below has no such exclusion.
                MySql = MySql & "  from vchjobdetails where vchtype<>11 and method=2 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 800 & ")" & DueDateFilter & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                ' This ORDER BY sorts the combined result, so order and adjustment rows are
                ' interleaved by date and then vchcode.
                MySql = MySql & " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2 order by dated,vchcode,vchno,refcode"
            Else
                ' Same shape as the raw material query, using mainqty, altqty, subqty and amount
                ' in place of v3, v8, v13 and v15, and itemcode and partycode in place of
                ' mastercode1 and mastercode2. Here the order half's quantity sums have no vchtype
                ' limit.
                MySql = "select dated,vchno,vchtype,refcode,method,refno,duedate,itemcode,partycode,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    MySql = MySql & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode    and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tmqty1,"
                    MySql = MySql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode    and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as taqty1,"
                    MySql = MySql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode    and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    MySql = MySql & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode    and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    MySql = MySql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode   and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    MySql = MySql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchcode=vchitemref.vchcode    and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as tqty1"
                End If
                MySql = MySql & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1" & TrueDateFilter & ") as amt"
                MySql = MySql & "  from vchitemref where method=1 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 20 & ")" & DueDateFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                MySql = MySql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode"
                MySql = MySql & " union all "
                MySql = MySql & " select dated,vchno,vchtype,refcode,method,refno,duedate,itemcode,partycode,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    MySql = MySql & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tmqty1,"
                    MySql = MySql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as taqty1,"
                    MySql = MySql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    MySql = MySql & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    MySql = MySql & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    MySql = MySql & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as tqty1"
                End If

                MySql = MySql & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 20 & ") and ip.vchtype in(11,4,13,39) and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2" & TrueDateFilter & ") as amt"
                MySql = MySql & "  from vchitemref where method=2 and refcode=" & ReportFilters.Item(2) & " and rectype in (" & 20 & ")" & DueDateFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
                MySql = MySql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode order by dated,vchcode,vchno,refcode"

            End If
            rs = New ADODB.Recordset


            ' RecordCount from this recordset is the divisor for the progress bar in the loop.
            rs = QueryExecutor.RunSqlQueryReturn(MySql, 1)

            ' The counter starts at 1, so the last record sets the progress bar to 100.
            ReportRowCounter = 1

            While rs.EOF = False

                If AppGlobals.reportAbort = True Then Exit While
                ' For example, the 3rd of 8 records gives 37.5, which becomes 38 when stored in
                ' the integer Value.
                PrgressBar.Value = ReportRowCounter / rs.RecordCount * 100
                ReportRowCounter = ReportRowCounter + 1

                ' Clearing these slots stops the previous row's values from showing in cells this
                ' row leaves untouched. 16 slots cover the widest layout of 11.
                loopcnt(0) = ""
                loopcnt(1) = ""
                loopcnt(2) = ""
                loopcnt(3) = ""
                loopcnt(4) = ""
                loopcnt(5) = ""
                loopcnt(6) = ""
                loopcnt(7) = ""
                loopcnt(8) = ""
                loopcnt(9) = ""
                loopcnt(10) = ""
                loopcnt(11) = ""
                loopcnt(12) = ""
                loopcnt(13) = ""
                loopcnt(14) = ""
                loopcnt(15) = ""

                ind = 0

                If AppGlobals.Comp_CompanyDateType = CalenderType Then
                    loopcnt(ind) = DateToCalendarString(rs.Fields("dated").Value)
                Else
                    loopcnt(ind) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ind = ind + 1
                ' Party name goes in slot 1, matching the column order above.
                loopcnt(ind) = rs.Fields("pname").Value

                ind = ind + 1
                ' The voucher cell is "vchno/short type name".
                loopcnt(ind) = Trim(rs.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                ind = ind + 1
                ' Order rows fill the order quantity slots. Their adjustment slots are blanked
                ' further down, so each value stays under its own heading.
                If rs.Fields("method").Value = 1 Then
                    If ReportFilters.Item(6) = "All" Then
                        ' A NULL sum leaves the cell blank and adds nothing to the footer, but ind
                        ' still advances, so later cells keep their positions.
                        If IsDBNull(rs.Fields("tmqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                            ' salamt is set in both branches of the first quantity, so every row
                            ' replaces the previous row's amount. A NULL amt gives 0.
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("tmqty1").Value, 2)
                            ' The footer uses the same index as the cell. A blank slot is first
                            ' set to 0, then the stored string and the new value are added as
                            ' numbers and formatted again.
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tmqty1").Value), 2)

                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        End If

                        If IsDBNull(rs.Fields("taqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("taqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("taqty1").Value), 2)

                            ind = ind + 1
                        End If

                        If IsDBNull(rs.Fields("tsqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("tsqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tsqty1").Value), 2)

                            ind = ind + 1
                        End If
                    Else
                        If IsDBNull(rs.Fields("tqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("tqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tqty1").Value), 2)

                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        End If

                    End If
                Else
                    ' Adjustment rows blank the order quantity slots: three for "All" and one
                    ' otherwise.
                    If ReportFilters.Item(6) = "All" Then
                        loopcnt(ind) = ""
                        ind = ind + 1
                        loopcnt(ind) = ""
                        ind = ind + 1
                        loopcnt(ind) = ""
                        ind = ind + 1
                    Else
                        loopcnt(ind) = ""
                        ind = ind + 1
                    End If
                End If

                ' Adjustment rows fill the adjustment quantity slots with their sums negated.
                If rs.Fields("method").Value <> 1 Then

                    If ReportFilters.Item(6) = "All" Then
                        If IsDBNull(rs.Fields("tmqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        Else
                            ' The sign is flipped for both the cell and the footer. A stored sum
                            ' of -15 shows 15.00 and adds 15 to that column's total, while a
                            ' positive sum shows as negative.
                            loopcnt(ind) = RoundFormat(rs.Fields("tmqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tmqty1").Value * -1), 2)

                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        End If

                        If IsDBNull(rs.Fields("taqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("taqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("taqty1").Value * -1), 2)

                            ind = ind + 1
                        End If

                        If IsDBNull(rs.Fields("tsqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("tsqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tsqty1").Value * -1), 2)

                            ind = ind + 1
                        End If
                    Else
                        If IsDBNull(rs.Fields("tqty1").Value) Then
                            loopcnt(ind) = ""
                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        Else
                            loopcnt(ind) = RoundFormat(rs.Fields("tqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                                Throw_Total_Footer(ind) = 0
                            End If
                            Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + CDbl(rs.Fields("tqty1").Value * -1), 2)

                            ind = ind + 1
                            salamt = If(IsDBNull(rs.Fields("amt").Value), 0, CDbl(rs.Fields("amt").Value))
                        End If
                    End If
                Else
                    ' Order rows blank the adjustment slots, using the same three-or-one count as
                    ' the columns.
                    If ReportFilters.Item(6) = "All" Then
                        loopcnt(ind) = ""
                        ind = ind + 1
                        loopcnt(ind) = ""
                        ind = ind + 1
                        loopcnt(ind) = ""
                        ind = ind + 1
                    Else
                        loopcnt(ind) = ""
                        ind = ind + 1
                    End If
                End If

                ' The amount is shown and totalled as a positive value. For example, an amt of
                ' -250 shows 250.00 and adds 250 to the Amount footer.
                If ReportFilters.Item(7) = "Y" Then

                    If salamt < 0 Then
                        loopcnt(ind) = RoundFormat(salamt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                            Throw_Total_Footer(ind) = 0
                        End If
                        Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + (salamt * -1), 2)
                        ind = ind + 1

                    Else
                        loopcnt(ind) = RoundFormat(salamt, 2)
                        If Len(Trim(Throw_Total_Footer(ind))) = 0 Then
                            Throw_Total_Footer(ind) = 0
                        End If
                        Throw_Total_Footer(ind) = RoundFormat(Throw_Total_Footer(ind) + salamt, 2)
                        ind = ind + 1
                    End If

                End If

                ' Remarks slot, written as an empty string on every row.
                loopcnt(ind) = ""
                ind = ind + 1


                lvitem = New ListViewItem(loopcnt)
                ' The tag is "vchcode;series;vchtype;". Series comes before vchtype here, which is
                ' the reverse of the delivery statement's tag.
                lvitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitem)
                rs.MoveNext()

            End While
        End If

        ' These list settings are applied on both the load path and the refresh-abort path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Runs on both paths: it marks the report as finished or aborted and hides the progress
        ' bar.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
