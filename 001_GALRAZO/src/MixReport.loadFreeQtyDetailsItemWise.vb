' Builds the item-wise free-quantity report into a ListView. It lays out columns from the
' positional ReportFilters list and writes the header labels. It then builds one SQL statement
' over tran2 whose columns are correlated sums of quantities and amounts per item, optionally
' split per v150 party, and walks the recordset to fill rows and running footer totals. The column
' layout, the cell cursor K and the Throw_Total_Footer indexes must stay in step, because each
' total is keyed only by column position. ReportReload together with RefreshReport decides whether
' a call rebuilds or only finishes.
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), 1 and 2 are the item group and item or category name, 3 to 5 are the MC scope, MC
    ''' group and MC name, 6 and 7 are the date bounds, 8 is the master1 column shown as the item
    ''' name, 9 is the unit mode (All, Main, Alternate, Sub), 10 switches amount columns and 11
    ''' switches the party split. Every parameter is ByRef, so the caller sees ReportReload and the
    ''' rebuilt Throw_Total_Footer.
    ''' </summary>
    Sub loadFreeQtyDetailsItemWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows read so far, used only to drive the progress bar; it is bumped
        ' after each percentage is computed.
        Dim rptint As Integer
        Dim ReadW As String
        Dim ArrayHead() As String
        Dim ListItem As ListViewItem
        Dim K As Integer
        ' Code of the last item whose name was written into the first column; it lets repeated
        ' party rows of the same item show a blank name cell.
        Dim Iname1 As Long
        Dim SaleQty, SaleAmt, Puramt, salamt As Double

        Dim rs As ADODB.Recordset
        Dim Condstr As String
        Dim Cond As String
        Dim Val1 As Long
        ' A rebuild is skipped only when the refresh box is ticked and an earlier call has already
        ' set ReportReload. In that case the method just raises the stop flags, hides the progress
        ' bar and falls through to the shared footer, view and header steps below, so the list
        ' keeps its current rows.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            ' Raising reportAbort also ends any fill loop that checks this flag, because the loop
            ' below tests it before each row.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded before any work starts means the next call, with the
            ' refresh box ticked, takes the short path above instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Free Quantity Details ( Item - Wise )"
            ' Rows and columns are both cleared because the column set depends on the unit mode,
            ' party and amount filters and may differ from the previous run; the explicit Refresh
            ' repaints the empty list before the long query runs.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the totals array are handed to ReloadFooter before
            ' any cell is written, so the running totals below start from whatever state that call
            ' leaves in Throw_Total_Footer.
            ReloadFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ReloadFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The only difference between the two filter pairs is whether voucher type 39 is
            ' excluded; with the job-work transfer setting on, those rows stay in the sums. Both
            ' pairs also drop rows with type 4 and any voucher that has a tran2 row with
            ' adjrectype 25 or 8 under vchtype 9 or 2.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ' Condstr carries the ip prefix because it is spliced into the correlated
                ' subqueries, where the inner tran2 is aliased ip; Cond holds the same tests
                ' unprefixed for the outer query. The nested lookup aliases tran2 as t so its
                ' columns bind neither to ip nor to the outer row.
                Condstr = " and ip.vchtype not in(12,13,26,27,30,31,32,5,36) and ip.type<>4 and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                Cond = " and vchtype not in(12,13,26,27,30,31,32,5,36) and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
            Else
                Condstr = " and ip.vchtype not in(12,13,26,27,30,31,32,39,5,36) and ip.type<>4 and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
                Cond = " and vchtype not in(12,13,26,27,30,31,32,39,5,36) and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) "
            End If
            ' The date range is appended to Condstr only, so every correlated sum is limited to
            ' the chosen period; the outer query gets the same bounds separately further down,
            ' after Cond.
            Condstr = Condstr & " and ip.dated >= " & GetSQLDate1(CDate(ReportFilters(6)), 0, False) & " and ip.dated <= " & GetSQLDate1(CDate(ReportFilters(7)), 0, False) & " "
            ' These four scopes can produce more than one item, so an Item Details column is added
            ' first; with a single item (ONE) the item is shown in the header label instead, and
            ' every later column starts one position earlier.
            If (ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY") Then
                MastList.Columns.Add("Item Details", 330, System.Windows.Forms.HorizontalAlignment.Left)
                ' The Party column sits right after the item column; the fill loop always advances
                ' K past it in the multi-item branch so the quantity cells land under the correct
                ' headers.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Party", 200, System.Windows.Forms.HorizontalAlignment.Left)
                End If
                ' Unit mode All repeats the same block three times, for the main, alternate and
                ' sub units: a unit name, four quantity columns and, when amounts are on, two
                ' amount columns. With party and amounts on that is 1 + 1 + 3 × 7 = 23 columns,
                ' which fits inside the 41-slot row array sized below.
                If ReportFilters(9) = "All" Then
                    MastList.Columns.Add("Units(Main)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    ' The amount pair is added inside each unit block rather than once at the end,
                    ' so the column count grows by two per block; the fill code writes the amounts
                    ' at the same positions inside each block.
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Units(Alt)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Units(Sub)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                Else
                    ' Any unit mode other than All shows a single block; which unit it is comes
                    ' from the query, which selects the matching quantity columns and unit name
                    ' under the shared aliases sqty1, stqty1, pqty1, ptqty1 and unit.
                    MastList.Columns.Add("Units", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                End If

            Else
                ' This layout serves the ONE item scope and mirrors the one above minus the Item
                ' Details column, so column indexes here are one lower than in the multi-item
                ' layout.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Party", 200, System.Windows.Forms.HorizontalAlignment.Left)
                End If
                If ReportFilters(9) = "All" Then
                    MastList.Columns.Add("Units(Main)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Units(Alt)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Units(Sub)", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                Else
                    MastList.Columns.Add("Units", 70, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Billed Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, System.Windows.Forms.HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    End If
                End If
            End If
            ' With the calendar-financial date setting the dates go through FormatCalFinDate;
            ' otherwise they are printed as day-month-year, for example a start of 1 April and end
            ' of 31 March become 01-04-… and 31-03-…, with the year from the filter.
            If AppGlobals.Comp_CompanyDateType = CalFin Then
                Lbl_Header2.Text = "Date From : " & FormatCalFinDate(CDate(ReportFilters(6))) & " To : " & FormatCalFinDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")

            End If
            ' Header4 describes the item scope; for CATEGORY the category name is read from the
            ' same slot 2 that holds the item name for ONE.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If
            ' Any MC scope other than ALL or GROUP, including ONE and SELECTED, is labelled with
            ' the MC name from slot 5.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            AddLine(MastList)
            ' Forty-one cells (indexes 0 to 40) leave room above the largest layout of 23 columns;
            ' ListViewItem takes the whole array, so unused trailing cells become empty subitems
            ' beyond the visible columns.
            ReDim ArrayHead(40)
            ' Minus one acts as a "no previous item" marker, so the first record always counts as
            ' a new item and shows its name, provided no item code equals -1.
            Iname1 = -1
            Dim Add_Fld As String
            ' With the party split on, every correlated sum also matches ip.v150 to the outer
            ' row's v150, so each sum covers one item and one party, matching the outer grouping
            ' by mastercode1 and v150.
            If ReportFilters(11) = "Y" Then
                Add_Fld = " and ip.v150=tran2.v150"
            Else
                Add_Fld = ""
            End If
            ' The item name column is spliced from slot 8 as a master1 column name, so the slot
            ' must name a real column of master1. The outer query is wrapped as a derived table so
            ' the later order by can use the Iname alias.
            If ReportFilters(11) = "Y" Then
                ReadW = "select * from(select mastercode1,(select name from master1 as m where m.code=tran2.v150) as pname,(select " & ReportFilters(8) & " from master1 as m where m.code=tran2.mastercode1)as Iname,"
            Else
                ReadW = "select * from(select mastercode1,(select " & ReportFilters(8) & " from master1 as m where m.code=tran2.mastercode1)as Iname,"
            End If
            ' With one MC chosen, each subquery pins ip.mastercode2 to the code looked up from the
            ' MC name with master type 11. The same lookup is repeated in every subquery string,
            ' so a maintainer changing the match must change every line of this branch.
            If ReportFilters(3) = "ONE" Then
                If ReportFilters(9) = "All" Then
                    ' Each unit has a pair of tran2 columns, v66 with v145 for main, v69 with v146
                    ' for alternate and v72 with v147 for sub, and each is summed twice, once over
                    ' rows below zero and once over rows above zero. For example, rows of +10, +5
                    ' and -3 give 15 for the positive sum and -3 for the negative one.
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as msqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as mstqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as mpqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as mptqty1,"
                    ' The unit name is resolved in two steps: the item's master1 row (type 6)
                    ' holds a unit code in v1, and that code is looked up again in master1 for its
                    ' name. The alternate and sub units below use v4 and v8 in the same way.
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as asqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as astqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as apqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as aptqty1,"
                    ' The trailing comma here and after munit keeps the select list continuous;
                    ' the sub block ends without a comma because the amount columns appended after
                    ' the unit branch begin with their own leading comma.
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as ssqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as sstqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as spqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as sptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit "
                ElseIf ReportFilters(9) = "Main" Then
                    ' In single-unit modes the column aliases carry no m, a or s prefix, so the
                    ' fill loop reads the same field names whichever unit was chosen; only the
                    ' summed tran2 columns and the unit lookup field differ between these three
                    ' branches.
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Alternate" Then
                    ' Alternate mode sums v69 and v146 and names its unit from v4, under the
                    ' shared single-unit aliases.
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Sub" Then
                    ' Sub mode sums v72 and v147 and takes its unit name from the item's v8.
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                End If
                ' The amount v151 is summed over rows where any of v145, v146 or v147 is negative;
                ' a row with v145 of +2 and v146 of -1 satisfies both this and the next condition,
                ' so its amount counts in samt and in pamt. The amounts are not split by unit.
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as samt "
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & ") as pamt "

            ElseIf ReportFilters(3) = "GROUP" Then
                If ReportFilters(9) = "All" Then
                    ' For an MC group, subqueries take every type-11 master whose parentgrp is in
                    ' the group code list; the list from GroupName2Codes is followed directly by
                    ' -1, so it has to end in a comma for the IN list to read, for example 4,9,
                    ' then -1.
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as msqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as mstqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as mpqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as mptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as asqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as astqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as apqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as aptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as ssqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as sstqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as spqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as sptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit "
                ElseIf ReportFilters(9) = "Main" Then
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as sqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as stqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as pqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Alternate" Then
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as sqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as stqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as pqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Sub" Then
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as sqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as stqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as pqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                End If
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as samt "
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))) as pamt "
            ElseIf ReportFilters(3) = "SELECTED" Then
                If ReportFilters(9) = "All" Then
                    ' For a hand-picked set, AppGlobals.TempSelectedMC is spliced as the IN list,
                    ' so it must already hold comma-separated MC codes before this method runs.
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as msqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mstqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mpqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as asqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as astqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as apqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as aptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ssqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sstqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as spqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit "
                ElseIf ReportFilters(9) = "Main" Then
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Alternate" Then
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Sub" Then
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                End If
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as samt "
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pamt "
            Else
                If ReportFilters(9) = "All" Then
                    ' With no MC restriction the subqueries match only on item, the common filters
                    ' and the optional party, so all MCs contribute to each sum.
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as msqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as mstqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as mpqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as mptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as asqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as astqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as apqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as aptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as ssqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as sstqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as spqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as sptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit "
                ElseIf ReportFilters(9) = "Main" Then
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Alternate" Then
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                ElseIf ReportFilters(9) = "Sub" Then
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as sqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as stqty1,"
                    ReadW = ReadW & " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as pqty1,"
                    ReadW = ReadW & " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as ptqty1,"
                    ReadW = ReadW & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit "
                End If
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as samt "
                ReadW = ReadW & ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & Condstr & " and ip.mastercode1=tran2.mastercode1" & Add_Fld & ") as pamt "
            End If
            ' The outer query picks the item rows that appear in the report; only type-1 rows
            ' passing Cond form groups, while the column values come from the correlated
            ' subqueries above.
            ReadW = ReadW & "  from tran2 where trantype=1 " & Cond & " "
            ' The outer date bounds mirror those in Condstr so an item shows up only if it has
            ' qualifying rows in the same period its sums cover.
            ReadW = ReadW & "  and dated >= " & GetSQLDate1(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & GetSQLDate1(CDate(ReportFilters(7)), 0, False) & "  "

            ' Item scope ALL adds nothing, so every item with qualifying rows gets a line.
            If ReportFilters(0) = "ALL" Then
                ReadW = ReadW + ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' Item groups use ItemGroupName2Codes with the same trailing -1 convention as the
                ' MC group list, and match on the master's parentgrp without a master type test.
                ReadW = ReadW & "  and  mastercode1 in (select code from master1 where parentgrp in (" & ItemGroupName2Codes(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' A single item is matched by the code that MasterName2Code returns for its name
                ' with master type 6.
                ReadW = ReadW + "  and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ReadW = ReadW & "  and mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' Category scope goes through mastercategory, keeping items whose catecode is the
                ' code of the named category (master type 121).
                ReadW = ReadW + "  and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
            End If
            ' The MC scope is applied a second time here on the outer rows, so an item is listed
            ' only if it has at least one row for the chosen MCs in the period.
            If ReportFilters(3) = "ALL" Then
                ReadW = ReadW + ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ReadW = ReadW & "  and mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & GroupName2Codes(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                ' Unlike the subqueries, the outer single-MC test matches the name or alias text
                ' directly; single quotes are doubled so a name such as O'Neil stays a valid SQL
                ' literal, and appending an empty string guards against a null slot.
                ReadW = ReadW & "  and mastercode2 in (select code from master1 where  mastertype=11   and (name='" & Replace(ReportFilters(5) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(5) & "", "'", "''") & "') )"
            ElseIf ReportFilters(3) = "SELECTED" Then
                ReadW = ReadW & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' Grouping by mastercode1 alone gives one row per item; adding v150 gives one row per
            ' item and party, and ordering by Iname keeps an item's party rows together when item
            ' names are distinct.
            If ReportFilters(11) = "Y" Then
                ReadW = ReadW & " group by mastercode1,v150) as v  order by Iname"
            Else
                ReadW = ReadW & " group by mastercode1) as v  order by Iname"
            End If
            SaleQty = 0
            SaleAmt = 0
            Puramt = 0
            salamt = 0
            rs = New ADODB.Recordset
            ' The whole report comes from this one recordset; everything after it is formatting
            ' and totalling on the client.
            rs = QueryExecutor.RunSqlQueryReturn(ReadW, 1)
            rptint = 1
            Dim Val As Long
            Dim Val2 As Long


            ' Rows are processed strictly in query order, which the blank-name logic depends on: a
            ' repeated item is recognised only when its rows follow each other.
            Do While rs.EOF = False
                ' The flag is checked before each row, so a stop request leaves the rows already
                ' added and still runs the footer step after the loop.
                If AppGlobals.reportAbort = True Then Exit Do
                ' The percentage uses the one-based counter before it is bumped: with 8 records
                ' the first row gives 1 / 8 × 100 = 12.5 and the last gives 100, so the bar ends
                ' full.
                PrgressBar.Value = ((rptint / rs.RecordCount) * 100)
                rptint = rptint + 1
                ' Cells from the previous record are cleared so values not written for this row,
                ' such as a null party name, do not carry over.
                ArrayHead(0) = ""
                ArrayHead(1) = ""
                ArrayHead(2) = ""
                ArrayHead(3) = ""
                ArrayHead(4) = ""
                ArrayHead(5) = ""
                ArrayHead(6) = ""
                ArrayHead(7) = ""
                ArrayHead(8) = ""
                ArrayHead(9) = ""
                ArrayHead(10) = ""
                ArrayHead(11) = ""
                ArrayHead(12) = ""
                ArrayHead(13) = ""
                ArrayHead(14) = ""
                ArrayHead(15) = ""
                ' K is the column cursor for this row; every branch must advance it exactly once
                ' per layout column, even when it leaves a cell blank, or later values and their
                ' footer totals shift under the wrong headers.
                K = 0
                ' The test matches the column-layout test, so rows for multi-item scopes start
                ' with the Item Details cell and ONE-item rows do not.
                If (ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY") Then
                    ' A new item code writes its name; a row for the same item as the previous
                    ' one, which only happens with the party split, falls to the branch that
                    ' leaves the name cell blank.
                    If Iname1 <> rs.Fields("mastercode1").Value Then
                        ArrayHead(K) = rs.Fields("Iname").Value
                        K = K + 1
                        ' The party cell is advanced past even when the name is null, keeping the
                        ' quantity cells aligned with the Party column.
                        If ReportFilters(11) = "Y" Then
                            If Not IsDBNull((rs.Fields("pname").Value)) Then
                                ArrayHead(K) = rs.Fields("pname").Value
                            End If
                            K = K + 1
                        End If
                        ' In All mode the row is filled as three unit blocks in the same order as
                        ' the headers: main, alternate, sub, each with unit name, four quantities
                        ' and optional amounts.
                        If ReportFilters(9) = "All" Then
                            ArrayHead(K) = rs.Fields("munit").Value
                            K = K + 1
                            ' Each block fills its four quantity cells in this order: the positive
                            ' sum of the second column of the pair (v145 here), the positive sum
                            ' of the first (v66), then the negated negative sums of the same two.
                            ' When the first positive sum is null, both of the pair's cells stay
                            ' blank and neither total moves.
                            If Not IsDBNull(rs.Fields("mptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                                ' Footer slots are strings and start empty; a blank slot is seeded
                                ' with zero so the CDbl on the next line does not fail on an empty
                                ' string.
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                ' The running total is parsed, increased and reformatted on every
                                ' row: a stored 12.5 plus a row value of 3 is passed as 15.5 to
                                ' FormatDecimal with the quantity decimal setting and stored back
                                ' at the same index as the cell.
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("mpqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ' Both cells of the positive pair are skipped together, which
                                ' advances K by two, the same distance as the filled path, so the
                                ' alignment holds.
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' The negative sums are multiplied by -1 so outward quantities print
                            ' as positive numbers: a v145 sum of -7 shows as 7 and adds 7 to the
                            ' footer.
                            If Not IsDBNull(rs.Fields("mstqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                ' Here the second negative cell is left as it is when its sum is
                                ' null, and K still advances after the test, so a missing v66
                                ' value leaves an empty cell without moving later columns.
                                If Not IsDBNull(rs.Fields("msqty1").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                End If
                                K = K + 1
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' With amounts on, the incoming amount (pamt) is written before the
                            ' outgoing one (samt), matching the Amt. In then Amt. Out headers; K
                            ' advances even when the amount is null.
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), 2)
                                End If
                                K = K + 1
                            End If
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                End If
                                K = K + 1
                            End If
                            ' The alternate unit name may be null for items without a second unit,
                            ' so IIf turns it into an empty cell; both IIf branches are evaluated,
                            ' which is harmless here because reading the field has no side effect.
                            ArrayHead(K) = IIf(IsDBNull(rs.Fields("aunit").Value), "", rs.Fields("aunit").Value)
                            K = K + 1
                            ' The alternate block repeats the main pattern on v146 and v69:
                            ' positive v146 sum, positive v69 sum, then the two negated negative
                            ' sums.
                            If Not IsDBNull(rs.Fields("aptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("aptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("aptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("apqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Outward alternate quantities are negated the same way, so a v146 sum
                            ' of -2.5 appears as 2.5.
                            If Not IsDBNull(rs.Fields("astqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If Not IsDBNull(rs.Fields("asqty1").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                End If
                                K = K + 1
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' The same pamt and samt figures are written into every unit block,
                            ' because the query computes amounts per item rather than per unit;
                            ' each block's amount footer therefore holds the same total.
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                End If
                                K = K + 1
                            End If
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                End If
                                K = K + 1
                            End If
                            ' The sub block closes the All layout and follows the same layout on
                            ' v147 and v72, with its unit name blanked when null.
                            ArrayHead(K) = IIf(IsDBNull(rs.Fields("sunit").Value), "", rs.Fields("sunit").Value)
                            K = K + 1
                            ' A null positive v147 sum blanks both inward sub cells together,
                            ' exactly as in the main and alternate blocks.
                            If Not IsDBNull(rs.Fields("sptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("spqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Outward sub quantities are negated, then totalled under their own
                            ' column indexes, which follow the alternate block's amount cells.
                            If Not IsDBNull(rs.Fields("sstqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sstqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sstqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If Not IsDBNull(rs.Fields("ssqty1").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ssqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ssqty1").Value * -1), InventorySettings.QtyDecimal)
                                End If
                                K = K + 1
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' The last amount pair of the row; with amounts off these tests add
                            ' nothing and K ends after the sub unit's outward cells.
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                End If
                                K = K + 1
                            End If
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                End If
                                K = K + 1
                            End If
                        Else
                            ' Single-unit modes read the prefix-free aliases, so this block serves
                            ' Main, Alternate and Sub alike, and its column positions follow the
                            ' single Units header block.
                            ArrayHead(K) = rs.Fields("unit").Value
                            K = K + 1
                            ' The inward pair follows the All-mode order: the positive sum of the
                            ' second column (ptqty1) first, then the first column (pqty1).
                            If Not IsDBNull(rs.Fields("ptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("pqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Outward quantities in single-unit mode are negated and totalled the
                            ' same way; when stqty1 is null both outward cells stay blank.
                            If Not IsDBNull(rs.Fields("stqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("sqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' In this layout a null amount writes an empty cell and advances K
                            ' inside each branch, so each amount column is stepped over exactly
                            ' once.
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                        End If
                    Else
                        ' A repeated item row leaves the name cell empty but still advances K, so
                        ' its values fall under the same headers as the row that showed the name.
                        ArrayHead(K) = ""
                        K = K + 1
                        ' The party name of a repeated row is what tells it apart from the row
                        ' above.
                        If ReportFilters(11) = "Y" Then
                            If Not IsDBNull(rs.Fields("pname").Value) Then
                                ArrayHead(K) = rs.Fields("pname").Value
                            End If
                            K = K + 1
                        End If
                        ' The remaining cells of a repeated row are filled exactly as for a first
                        ' row, and their values are added to the same footer totals, so each
                        ' party's quantities count once in the report totals.
                        If ReportFilters(9) = "All" Then
                            ArrayHead(K) = rs.Fields("munit").Value
                            K = K + 1
                            If Not IsDBNull(rs.Fields("mptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("mpqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Unlike the first-row path, a null outward v66 sum here blanks its
                            ' cell and advances K inside each branch; the number of cells stepped
                            ' over is the same either way.
                            If Not IsDBNull(rs.Fields("mstqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("msqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Amounts for a repeated row are totalled as well, so with three
                            ' parties for one item the Amt. In footer receives all three pamt
                            ' values.
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            ' The alternate block of a repeated row starts with the unit name,
                            ' blanked when the item has no alternate unit.
                            ArrayHead(K) = IIf(IsDBNull(rs.Fields("aunit").Value), "", rs.Fields("aunit").Value)
                            K = K + 1
                            If Not IsDBNull(rs.Fields("aptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("aptqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("aptqty1").Value), 2)
                                K = K + 1
                                If IsDBNull(rs.Fields("apqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Negated outward alternate quantities are added to the same footer
                            ' indexes the first row of this item used.
                            If Not IsDBNull(rs.Fields("astqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("asqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            ' The sub block of a repeated row uses the same column indexes as the
                            ' sub block of any other row in this layout.
                            ArrayHead(K) = IIf(IsDBNull(rs.Fields("sunit").Value), "", rs.Fields("sunit").Value)
                            K = K + 1
                            If Not IsDBNull(rs.Fields("sptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("spqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' A null outward v147 sum blanks both outward sub cells; otherwise
                            ' each sum is negated before display and totalling.
                            If Not IsDBNull(rs.Fields("sstqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sstqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sstqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("ssqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ssqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ssqty1").Value * -1), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Repeated-row amounts in the sub block again repeat the item-level
                            ' pamt and samt.
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), 2)
                                    K = K + 1
                                End If
                            End If
                        Else
                            ' A repeated row in a single-unit mode reuses the same fill order:
                            ' unit, inward pair, outward pair, optional amounts.
                            ArrayHead(K) = rs.Fields("unit").Value
                            K = K + 1
                            If Not IsDBNull(rs.Fields("ptqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                                If IsDBNull(rs.Fields("pqty1").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                    K = K + 1
                                End If
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Here a null sqty1 leaves its cell empty, and K advances once after
                            ' the test for either outcome.
                            If Not IsDBNull(rs.Fields("stqty1").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                                If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                End If
                                K = K + 1
                            Else
                                ArrayHead(K) = ""
                                K = K + 1
                                ArrayHead(K) = ""
                                K = K + 1
                            End If
                            ' Both amount cells of a repeated single-unit row are skipped over
                            ' when null, keeping the amount headers aligned.
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("pamt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                            If ReportFilters(10) = "Y" Then
                                If IsDBNull(rs.Fields("samt").Value) Then
                                    ArrayHead(K) = ""
                                    K = K + 1
                                Else
                                    ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                        Throw_Total_Footer(K) = 0
                                    End If
                                    Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                    K = K + 1
                                End If
                            End If
                        End If
                    End If
                    ' ListViewItem turns the array into the row: cell 0 becomes the item text and
                    ' the rest become subitems in column order.
                    ListItem = New ListViewItem(ArrayHead)
                    ' The tag is a semicolon-joined descriptor: StockLedgerItemWise, the item
                    ' name, filter slots 3 to 8, three Y/N flags for the main, alternate and sub
                    ' units (Y;Y;Y for All, Y;N;N for Main, N;Y;N for Alternate, N;N;Y for Sub),
                    ' the amount flag, then fixed flags. Field order is positional, so inserting a
                    ' value shifts every later field.
                    If ReportFilters(9) = "All" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Main" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Alternate" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Sub" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    End If

                    ' Iname1 is updated only after the row is added, so the next record is
                    ' compared with this item's code.
                    MastList.Items.Add(ListItem)
                    Iname1 = rs.Fields("mastercode1").Value
                Else
                    If ReportFilters(11) = "Y" Then
                        If Not IsDBNull(rs.Fields("pname").Value) Then
                            ArrayHead(K) = rs.Fields("pname").Value
                            K = K + 1
                        End If
                    End If
                    ' All-unit rows for a single item use the same three-block order, shifted one
                    ' column left compared with the multi-item layout.
                    If ReportFilters(9) = "All" Then
                        ArrayHead(K) = rs.Fields("munit").Value
                        K = K + 1
                        ' The inward main pair is written only when the positive v145 sum exists;
                        ' otherwise both cells are blank and K moves by two.
                        If Not IsDBNull(rs.Fields("mptqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mptqty1").Value), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("mpqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mpqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' Outward main quantities are negated and summed into their footer slots,
                        ' as in the multi-item layout.
                        If Not IsDBNull(rs.Fields("mstqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("mstqty1").Value * -1), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("msqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("msqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' The amount pair is stepped over even when null, keeping the alternate
                        ' block in its columns.
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("pamt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                            End If
                            K = K + 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("samt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                            End If
                            K = K + 1
                        End If
                        ' The alternate unit name is blanked when the item has no alternate unit.
                        ArrayHead(K) = IIf(IsDBNull(rs.Fields("aunit").Value), "", rs.Fields("aunit").Value)
                        K = K + 1
                        If Not IsDBNull(rs.Fields("aptqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("aptqty1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("aptqty1").Value), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("apqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("apqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' The outward alternate pair follows the same null rule: if the v146 sum
                        ' is missing, both cells stay empty.
                        If Not IsDBNull(rs.Fields("astqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("astqty1").Value * -1), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("asqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("asqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("pamt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                            End If
                            K = K + 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("samt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), 2)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), 2)
                            End If
                            K = K + 1
                        End If
                        ' The sub unit block for a single item, with its name blanked when null.
                        ArrayHead(K) = IIf(IsDBNull(rs.Fields("sunit").Value), "", rs.Fields("sunit").Value)
                        K = K + 1
                        If Not IsDBNull(rs.Fields("sptqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sptqty1").Value), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("spqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("spqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' The outward sub pair is negated before display and totalling, so -4
                        ' becomes 4 in both the cell and the footer.
                        If Not IsDBNull(rs.Fields("sstqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sstqty1").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sstqty1").Value * -1), 2)
                            K = K + 1
                            If IsDBNull(rs.Fields("ssqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ssqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ssqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' The final amount pair of a single-item All row; K then points past the
                        ' last column.
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("pamt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pamt").Value), CurSettings.CurrencyDecimalPlace)
                            End If
                            K = K + 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rs.Fields("samt").Value) Then
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("samt").Value), CurSettings.CurrencyDecimalPlace)
                            End If
                            K = K + 1
                        End If
                    Else
                        ' Single-unit rows for a single item start with the unit name in the first
                        ' cell when the party split is off.
                        ArrayHead(K) = rs.Fields("unit").Value
                        K = K + 1
                        If Not IsDBNull(rs.Fields("ptqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("ptqty1").Value), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("pqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("pqty1").Value), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        If Not IsDBNull(rs.Fields("stqty1").Value) Then
                            ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("stqty1").Value * -1), InventorySettings.QtyDecimal)
                            K = K + 1
                            If IsDBNull(rs.Fields("sqty1").Value) Then
                                ArrayHead(K) = ""
                                K = K + 1
                            Else
                                ArrayHead(K) = FormatDecimal(CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                    Throw_Total_Footer(K) = 0
                                End If
                                Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(rs.Fields("sqty1").Value * -1), InventorySettings.QtyDecimal)
                                K = K + 1
                            End If
                        Else
                            ArrayHead(K) = ""
                            K = K + 1
                            ArrayHead(K) = ""
                            K = K + 1
                        End If
                        ' In this branch a missing amount is treated as zero, so the cell shows a
                        ' formatted zero rather than being left empty, and the footer still
                        ' receives a value.
                        If ReportFilters(10) = "Y" Then
                            Dim Mptqty As Double = 0
                            If Not IsDBNull(rs.Fields("pamt").Value) Then
                                Mptqty = CDbl(rs.Fields("pamt").Value)
                            End If
                            ArrayHead(K) = FormatDecimal(CDbl(Mptqty), CurSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(Mptqty), CurSettings.CurrencyDecimalPlace)
                            K = K + 1
                        End If
                        ' The outgoing amount follows the same zero default, written after the
                        ' incoming one to match the Amt. In and Amt. Out order.
                        If ReportFilters(10) = "Y" Then
                            Dim Mstqty As Double = 0
                            If Not IsDBNull(rs.Fields("samt").Value) Then
                                Mstqty = CDbl(rs.Fields("samt").Value)
                            End If
                            ArrayHead(K) = FormatDecimal(CDbl(Mstqty), CurSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then
                                Throw_Total_Footer(K) = 0
                            End If
                            Throw_Total_Footer(K) = FormatDecimal(CDbl(Throw_Total_Footer(K)) + CDbl(Mstqty), CurSettings.CurrencyDecimalPlace)
                            K = K + 1
                        End If
                    End If
                    ' ListItemList receives the filled row array together with its fixed flag
                    ' arguments before the tagged item is built from the same array.
                    Call ListItemList(MastList, ArrayHead, 0, 1, 1, 1, 0)
                    ' The tag is built as in the multi-item path, so any drill-down from a
                    ' single-item row carries the same filter fields.
                    ListItem = New ListViewItem(ArrayHead)
                    If ReportFilters(9) = "All" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Main" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Alternate" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    ElseIf ReportFilters(9) = "Sub" Then
                        ListItem.Tag = "StockLedgerItemWise;" & rs.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & ReportFilters(10) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    End If


                    MastList.Items.Add(ListItem)

                End If
                Val1 = rs.Fields("mastercode1").Value
                ' Advancing at the end of the iteration means an Exit Do on abort leaves the
                ' cursor at the unprocessed row.
                rs.MoveNext()
            Loop
        End If
        ' Both the rebuild and the skip path reach this point; the totals array is replaced by
        ' what Add_Footer_Totals returns, and because the parameter is ByRef the caller sees the
        ' new array.
        Throw_Total_Footer = Add_Footer_Totals(MastList, Throw_Total_Footer)
        ' Details view is needed for the columns and subitems to appear; grid lines and full-row
        ' selection only affect presentation.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The report key passed here names this report; the list is handed over after its columns,
        ' rows and footer are complete.
        Call Write_Report_Data_Header("FreeQtyDetailsItemWise", MastList)

        ' The stop flags are raised on completion too, so a later call that fills rows needs
        ' reportAbort cleared first, or its loop would stop at the first record; DoEvents lets the
        ' hidden progress bar repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
