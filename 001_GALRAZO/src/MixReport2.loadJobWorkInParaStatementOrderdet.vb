' Fills a ListView with an order-and-adjustment statement for one item, party and order reference,
' limited to one combination of up to five parameter values and a date range. The parameter
' configuration found for the item's group decides how many parameter columns appear. For each
' configuration row the method lays out the columns, builds one grouped SQL query and writes one
' list row per result row. Method 1 rows fill the order-quantity columns, method 2 rows fill the
' adjustment-quantity columns, and an optional amount is derived from the order's total amount and
' total quantity. Per-column totals build up in the caller's footer array at the same index as
' their column, and two flags outside the method, tmpentercnt and reportAbort, coordinate repeated
' loads and abort.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 order reference code (placed
    ''' unquoted into SQL), 3 and 4 the from and to dates, 5 a master1 column used for the party's
    ''' display text, 6 the unit ("All", "Main", "Alternate" or "Sub"), 7 "Y" to show amounts, 8 to
    ''' 12 the five parameter values, 13 "Due" for due-date filtering, and 14 "Raw Material" to read
    ''' job details instead of item references. Throw_Total_Footer must reach index 14 for the
    ''' widest layout.
    ''' </summary>
    Public Sub loadJobWorkInParaStatementOrderdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim Cnt As Integer
        Dim i As Integer
        Dim lvit As ListViewItem
        Dim vchagnscd As Integer
        Dim j As Integer
        Dim refcd As Long

        ' If RefreshReport is ticked and ReportReload is already True from an earlier call,
        ' nothing is rebuilt: both flags are raised, the bar is hidden and control jumps to the
        ' closing list settings, so the existing columns and rows stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form handle pending paint messages, so the progress bar is seen to
            ' vanish before the jump.
            System.Windows.Forms.Application.DoEvents()
            GoTo outofcontrol
        End If
        ' ReportReload is ByRef, so setting it here tells the caller that a load has started, and
        ' it arms the guard above for the next call while RefreshReport is ticked.
        ReportReload = True

        Dim tmpAmount As Double = 0
        Dim tmprate As Double = 0

        Dim tmpyeardatefilter As String
        Dim tmpdatefilter As String
        Dim tmpsql As String
        Dim rs1 As ADODB.Recordset
        Dim parentcode As Long
        Dim par As String
        Dim rsGetParCfg As ADODB.Recordset
        Dim tmpSql1 As String
        Dim paramcnt As Long
        Dim tmpItemParent As MasterConfig.udtMasterItemGrp

        LableHading.Text = "Job Work Order In Statements with Parameters - Adjustment Details"
        ' Both items and columns are removed because the column set is rebuilt from the parameter
        ' configuration on every load, and stale columns would shift every cell index used below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' cleardata receives the extra header and footer labels and the totals array, and runs
        ' before any row adds to Throw_Total_Footer.
        Call cleardata(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call cleardata(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The code for the item named in Item(1) is mapped to its parent group, and that group's
        ' master record supplies ParameterConfigType, which picks the parameterconfig row the next
        ' query reads.
        tmpItemParent = Master1Con.LoadItemGrpMaster(Master1S.MasterCode2ParGrpCode(Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0)))
        ' For item-group-level configuration the row stored under itemgrpcode -1 is used.
        ' Otherwise the configuration of the parent group of the item named by Item(1) is used.
        If tmpItemParent.ParameterConfigType = UdtParameterConfigType.ItemGroupLevel Then
            tmpsql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            tmpsql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & ")"
        End If

        rsGetParCfg = New ADODB.Recordset
        rsGetParCfg = RsSql.RunSqlQueryReturn(tmpsql, 1)
        ' Each configuration row returned appends a full set of columns and runs the whole row
        ' query once. If no row is returned, the list is left with no columns and no items.
        Do While rsGetParCfg.EOF = False
            ' The first three columns are fixed at indices 0, 1 and 2, matching the date, party
            ' and voucher cells written first in every row.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch.No./Type", 100, HorizontalAlignment.Center)

            ' A numberofparameter from 1 to 5 adds that many parameter columns, each headed with
            ' the configured name from p1 to p5. Any other value adds none, and the row loop then
            ' writes no parameter cells either, so cells and columns stay aligned.
            If rsGetParCfg.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & rsGetParCfg.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf rsGetParCfg.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & rsGetParCfg.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & rsGetParCfg.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf rsGetParCfg.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & rsGetParCfg.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & rsGetParCfg.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & rsGetParCfg.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf rsGetParCfg.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & rsGetParCfg.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & rsGetParCfg.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & rsGetParCfg.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & rsGetParCfg.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf rsGetParCfg.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & rsGetParCfg.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & rsGetParCfg.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & rsGetParCfg.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & rsGetParCfg.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & rsGetParCfg.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If

            ' With unit "All" the ordered quantity is split into main, alternate and sub columns,
            ' while a single unit gets one column. This test, the one for the adjustment columns
            ' and the ones in the row loop must agree, because cell positions are counted by k,
            ' not looked up by name.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
            End If

            ' The adjustment columns follow the order columns with the same three-or-one split, so
            ' their first index is three or one past the first order column.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column exists only when Item(7) is exactly "Y", which is the same test
            ' used before the amount cell is written.
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Remarks is always the last column, and every row leaves it empty.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' The header labels repeat the filters: unit, item name and date range. The dates go
            ' through Format_Date when the company date type is FinDateType, and are shown as
            ' dd-MM-yyyy otherwise.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(6)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            If Comp_CompanyDateType = FinDateType Then
                Lbl_Header5.Text = "From : " & Format_Date(ReportFilters.Item(3)) & " To : " & Format_Date(ReportFilters.Item(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            ' rowdetail is reused for every row. In the widest layout (five parameters, unit All,
            ' amounts on) it fills indices 0 to 15: three leading cells, parameters at 3 to 7,
            ' order quantities at 8 to 10, adjustments at 11 to 13, amount at 14 and remarks at
            ' 15.
            Dim rowdetail(40) As String
            Dim lvi As ListViewItem
            Dim k As Integer

            Dim mainParentCode As Long = -1
            Dim childCode As Long = -1

            ' Two copies of the date filter are built. tmpyeardatefilter uses the ip alias for the
            ' correlated subqueries, and tmpdatefilter is unqualified for the outer query. "Due"
            ' filters on the due date, which is the duedated column in vchjobdetails and duedate
            ' in vchitemref. Both bounds are inclusive.
            If ReportFilters.Item(13) = "Due" Then
                If ReportFilters.Item(14) = "Raw Material" Then
                    tmpyeardatefilter = " and ip.duedated>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedated<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
                    tmpdatefilter = " and duedated>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    tmpyeardatefilter = " and ip.duedate>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
                    tmpdatefilter = " and duedate>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
            Else
                ' Any value other than "Due" filters on the voucher date, which has the same
                ' column name, dated, in both tables.
                tmpyeardatefilter = " and ip.dated>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
                tmpdatefilter = " and dated>=" & Get_Date(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Get_Date(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            parentcode = -1
            ' "Raw Material" reads vchjobdetails, matching item and party on mastercode1 and
            ' mastercode2 and summing v3, v8 and v13 into the main, alternate and sub columns and
            ' v15 into amt. Any other value reads vchitemref with itemcode, partycode, mainqty,
            ' altqty, subqty and amount. Both branches give the computed columns the same aliases,
            ' so one row loop reads either.
            If ReportFilters.Item(14) = "Raw Material" Then
                ' pname fetches the party's display text from the column named by Item(5),
                ' restricted to masters of type 2. series takes the voucher's seriescode from
                ' tran1, and it feeds the row Tag.
                tmpsql = "select dated,vchno,vchtype,refcode,jobid,method,duedated,mastercode1,mastercode2,para1,para2,para3,para4,para5,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchjobdetails.mastercode2 and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    ' The subqueries aliased mqty1, aqty1 and sqty1 carry ip.vchcode =
                    ' vchjobdetails.vchcode, so they sum only the method 2 lines of the current
                    ' voucher. That gives the per-voucher adjusted quantity.
                    tmpsql = tmpsql + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as mqty1,"
                    tmpsql = tmpsql + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as aqty1,"
                    tmpsql = tmpsql + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as sqty1,"
                    ' The subqueries with a t prefix have no voucher condition, so they sum method
                    ' 1 lines across the whole order reference in the date range. Every result row
                    ' therefore gets the same order-wide totals.
                    tmpsql = tmpsql + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tmqty1,"
                    tmpsql = tmpsql + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as taqty1,"
                    tmpsql = tmpsql + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' For a single unit only qty1 (per-voucher, method 2) and tqty1 (order-wide,
                    ' method 1) are selected, both taken from that unit's column. The row loop
                    ' reads these names whenever the unit is not "All".
                    tmpsql = tmpsql + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    ' Alternate uses v8 for both the per-voucher and the order-wide sum.
                    tmpsql = tmpsql + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    ' Sub uses v13 for both sums.
                    tmpsql = tmpsql + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ") and ip.vchcode=vchjobdetails.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                End If
                ' amt is the order-wide sum of v15 on method 1 lines, not tied to the current
                ' voucher. The row loop divides it by an order-wide quantity to get a rate per
                ' unit.
                tmpsql = tmpsql + ",(select sum(v15) from vchjobdetails as ip where ip.rectype in(" & 802 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as amt"
                ' The outer filter repeats the order reference, rectype, item, party and five
                ' parameter values used in the subqueries, so each row and its sums describe the
                ' same order, item, party and parameters. Single quotes in parameter values are
                ' doubled so each value stays one SQL string literal.
                tmpsql = tmpsql + "  from vchjobdetails where refcode=" & ReportFilters.Item(2) & " and rectype in(" & 802 & ")" & tmpdatefilter & " and mastercode1=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and mastercode2=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                ' Grouping on the voucher and line keys gives one row per distinct combination of
                ' those keys, such as voucher and method. Rows come out in date order, then
                ' voucher code and number.
                tmpsql = tmpsql + " group by mastercode1,refcode,jobid,vchcode,vchno,vchtype,duedated,dated,method,mastercode2,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
            Else
                ' The item-reference branch selects refno and duedate where the job branch has
                ' jobid and duedated. The party text and series are fetched the same way, keyed on
                ' partycode and vchcode.
                tmpsql = "select dated,vchno,vchtype,refcode,refno,method,duedate,itemcode,partycode,para1,para2,para3,para4,para5,(select " & ReportFilters.Item(5) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(6) = "All" Then
                    ' This follows the job-details structure, with mainqty, altqty and subqty in
                    ' place of v3, v8 and v13 and rectype 4 in place of 802.
                    tmpsql = tmpsql + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as mqty1,"
                    tmpsql = tmpsql + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as aqty1,"
                    tmpsql = tmpsql + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "' " & tmpyeardatefilter & ") as sqty1,"
                    tmpsql = tmpsql + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tmqty1,"
                    tmpsql = tmpsql + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as taqty1,"
                    tmpsql = tmpsql + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tsqty1"
                ElseIf ReportFilters.Item(6) = "Main" Then
                    ' For a single unit the per-voucher and order-wide sums both read mainqty,
                    ' altqty or subqty, chosen by Item(6).
                    tmpsql = tmpsql + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    tmpsql = tmpsql + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    tmpsql = tmpsql + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 4 & ") and ip.vchcode=vchitemref.vchcode  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=2 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as qty1,"
                    tmpsql = tmpsql + " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as tqty1"
                End If
                ' amt here is the order-wide sum of the amount column on method 1 lines, used
                ' exactly as in the job branch.
                tmpsql = tmpsql + ",(select sum(amount) from vchitemref as ip where ip.rectype in(" & 4 & ")  and ip.refcode=" & ReportFilters.Item(2) & " and ip.itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.method=1 and ip.para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and ip.para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and ip.para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and ip.para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and ip.para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'" & tmpyeardatefilter & ") as amt"
                tmpsql = tmpsql + "  from vchitemref where refcode=" & ReportFilters.Item(2) & " and rectype in(" & 4 & ")" & tmpdatefilter & " and itemcode=" & Master1S.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & Master1S.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and para1='" & Replace(ReportFilters.Item(8), "'", "''") & "' and para2='" & Replace(ReportFilters.Item(9), "'", "''") & "' and para3='" & Replace(ReportFilters.Item(10), "'", "''") & "' and para4='" & Replace(ReportFilters.Item(11), "'", "''") & "' and para5='" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                ' The grouping matches the job branch, using this table's column names.
                tmpsql = tmpsql + " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,method,partycode,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
            End If

            rs1 = New ADODB.Recordset
            ' The same recordset variable is reused for every configuration row, so each pass
            ' reads a freshly run query.
            rs1 = RsSql.RunSqlQueryReturn(tmpsql, 1)
            Cnt = 1
            Do While rs1.EOF = False
                ' reportAbort is checked before each row, so a handler that sets it stops the fill
                ' at the next row, and the rows already added stay in the list.
                If reportAbort Then GoTo outofcontrol
                ' Cnt starts at 1, so the bar reaches 100 on the last row: with 4 rows the values
                ' are 25, 50, 75 and 100. The Double quotient is converted to the Integer Value,
                ' so row 1 of 3 gives 33.
                PrgressBar.Value = Cnt / rs1.RecordCount * 100
                Cnt = Cnt + 1

                ' Only indices 0 to 15 are cleared, which covers the widest row, and k never goes
                ' past 15.
                rowdetail(0) = ""
                rowdetail(1) = ""
                rowdetail(2) = ""
                rowdetail(3) = ""
                rowdetail(4) = ""
                rowdetail(5) = ""
                rowdetail(6) = ""
                rowdetail(7) = ""
                rowdetail(8) = ""
                rowdetail(9) = ""
                rowdetail(10) = ""
                rowdetail(11) = ""
                rowdetail(12) = ""
                rowdetail(13) = ""
                rowdetail(14) = ""
                rowdetail(15) = ""

                'date
                k = 0
                ' The date is formatted with the same FinDateType rule as the header range.
                If Comp_CompanyDateType = FinDateType Then
                    rowdetail(k) = Format_Date(rs1.Fields("dated").Value)
                Else
                    rowdetail(k) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                End If
                'name
                k = k + 1
                rowdetail(k) = rs1.Fields("pname").Value
                'vch.no./Type
                k = k + 1
                ' The voucher number is trimmed and joined by a slash to the short name
                ' Vchtype2ShortName returns for the voucher type.
                rowdetail(k) = Trim(rs1.Fields("vchno").Value) & "/" & Master1S.Vchtype2ShortName(rs1.Fields("vchtype").Value)

                ' k now points at the first parameter column. Each stored parameter code is turned
                ' into a name, and k advances once per cell, so it ends on the first
                ' order-quantity column. Example: with two parameters, cells 3 and 4 are written
                ' and k leaves at 5.
                k = k + 1
                If rsGetParCfg.Fields("numberofparameter").Value = 1 Then
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para1").Value)
                    k = k + 1
                ElseIf rsGetParCfg.Fields("numberofparameter").Value = 2 Then
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para1").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para2").Value)
                    k = k + 1
                ElseIf rsGetParCfg.Fields("numberofparameter").Value = 3 Then
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para1").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para2").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para3").Value)
                    k = k + 1
                ElseIf rsGetParCfg.Fields("numberofparameter").Value = 4 Then
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para1").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para2").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para3").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para4").Value)
                    k = k + 1
                ElseIf rsGetParCfg.Fields("numberofparameter").Value = 5 Then
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para1").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para2").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para3").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para4").Value)
                    k = k + 1
                    rowdetail(k) = Master1S.MasterParameterCode2Name(rs1.Fields("para5").Value)
                    k = k + 1
                End If

                ' Method 1 lines supply the order-quantity cells. In "All" mode the three cells
                ' hold the order-wide main, alternate and sub totals rather than the voucher's own
                ' quantities, because those subqueries are not tied to the voucher.
                If rs1.Fields("method").Value = 1 Then
                    If ReportFilters.Item(6) = "All" Then
                        ' A null sum means no matching method 1 lines, so the cell stays blank and
                        ' the footer is untouched, while tmpAmount still takes amt.
                        If IsDBNull(rs1.Fields("tmqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                            tmpAmount = rs1.Fields("amt").Value
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("tmqty1").Value, 2)
                            ' The footer slot at the column's index holds a running total as text.
                            ' A blank slot becomes 0, the new value is added numerically to the
                            ' stored text, and the sum is formatted again, so FormatFigure's
                            ' output must convert back to a number on the next row. Example:
                            ' blank, then 12.5, then plus 7.5 stores 20 formatted.
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("tmqty1").Value), 2)
                            k = k + 1
                            ' For method 1 rows tmpAmount is the order-wide amount amt, which the
                            ' Amount column later shows as a positive figure.
                            tmpAmount = rs1.Fields("amt").Value
                        End If
                        ' The alternate and sub cells follow the same blank-or-total rule but
                        ' leave tmpAmount alone.
                        If IsDBNull(rs1.Fields("taqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("taqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("taqty1").Value), 2)
                            k = k + 1
                        End If
                        If IsDBNull(rs1.Fields("tsqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("tsqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("tsqty1").Value), 2)
                            k = k + 1
                        End If
                    Else
                        ' For a single unit the one order cell shows tqty1, and tmpAmount takes
                        ' amt whether or not tqty1 is null.
                        If IsDBNull(rs1.Fields("tqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                            tmpAmount = rs1.Fields("amt").Value
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("tqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("tqty1").Value), 2)
                            k = k + 1
                            tmpAmount = rs1.Fields("amt").Value
                        End If
                    End If
                Else
                    ' A row that is not method 1 still writes blank order cells, three or one to
                    ' match the columns, so k lands on the first adjustment column.
                    If ReportFilters.Item(6) = "All" Then
                        rowdetail(k) = ""
                        k = k + 1
                        rowdetail(k) = ""
                        k = k + 1
                        rowdetail(k) = ""
                        k = k + 1
                    Else
                        rowdetail(k) = ""
                        k = k + 1
                    End If

                End If

                ' Method 2 lines supply the adjustment cells from the per-voucher sums. Each value
                ' is shown and totalled with its sign flipped, so a stored -20 displays and adds
                ' 20.
                If rs1.Fields("method").Value = 2 Then
                    If ReportFilters.Item(6) = "All" Then
                        If IsDBNull(rs1.Fields("mqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                            ' With no main adjustment on this voucher, tmpAmount becomes the
                            ' order's amount per main ordered unit, amt divided by tmqty1, without
                            ' being multiplied by any quantity.
                            tmpAmount = rs1.Fields("amt").Value / rs1.Fields("tmqty1").Value
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("mqty1").Value * -1), 2)
                            k = k + 1
                            ' In All mode the rate comes from main quantities only: the order's
                            ' total amount divided by its total main ordered quantity, times this
                            ' voucher's main adjusted quantity. Example: amt 500, tmqty1 100,
                            ' mqty1 -20 gives 5 x -20 = -100, which the Amount column later shows
                            ' as 100. With no order line in the range (tmqty1 null) the amount is 0.
                            If IsDBNull(rs1.Fields("tmqty1").Value) = True Then tmpAmount = 0 Else tmpAmount = (rs1.Fields("amt").Value / rs1.Fields("tmqty1").Value) * rs1.Fields("mqty1").Value
                        End If
                        ' The alternate and sub adjustments use the same blank-or-flip rule and
                        ' add to their own footer slots, with no effect on tmpAmount.
                        If IsDBNull(rs1.Fields("aqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("aqty1").Value * -1), 2)
                            k = k + 1
                        End If
                        If IsDBNull(rs1.Fields("sqty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("sqty1").Value * -1), 2)
                            k = k + 1
                        End If
                    Else
                        ' For a single unit the one adjustment cell shows qty1 with its sign
                        ' flipped.
                        If IsDBNull(rs1.Fields("qty1").Value) = True Then
                            rowdetail(k) = ""
                            k = k + 1
                            ' With no adjustment on this voucher, tmpAmount becomes amt divided by
                            ' tqty1, the per-unit rate alone.
                            tmpAmount = rs1.Fields("amt").Value / rs1.Fields("tqty1").Value
                        Else
                            rowdetail(k) = FormatFigure(rs1.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + CDbl(rs1.Fields("qty1").Value * -1), 2)
                            k = k + 1
                            ' Same rate rule for a single unit. amt / tqty1 is the amount per
                            ' ordered unit, and it is multiplied by this voucher's adjusted
                            ' quantity qty1, so the sign of the result follows qty1. With no order
                            ' line in the range (tqty1 null) the amount is 0.
                            If IsDBNull(rs1.Fields("tqty1").Value) = True Then tmpAmount = 0 Else tmpAmount = ((rs1.Fields("amt").Value / rs1.Fields("tqty1").Value) * rs1.Fields("qty1").Value)
                        End If
                    End If
                Else
                    ' A row that is not method 2 writes blank adjustment cells, three or one, so k
                    ' lands on the Amount or Remarks column.
                    If ReportFilters.Item(6) = "All" Then
                        rowdetail(k) = ""
                        k = k + 1
                        rowdetail(k) = ""
                        k = k + 1
                        rowdetail(k) = ""
                        k = k + 1
                    Else
                        rowdetail(k) = ""
                        k = k + 1
                    End If

                End If

                ' tmpAmount is not reset between rows, but every method 1 and method 2 path above
                ' assigns it before this point. The cell and its footer use the absolute value, so
                ' -37.5 is shown and totalled as 37.5.
                If ReportFilters.Item(7) = "Y" Then
                    If tmpAmount < 0 Then
                        rowdetail(k) = FormatFigure(tmpAmount * -1, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + (tmpAmount * -1), 2)
                        k = k + 1
                    Else
                        rowdetail(k) = FormatFigure(tmpAmount, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatFigure(Throw_Total_Footer(k) + tmpAmount, 2)
                        k = k + 1
                    End If
                End If

                ' The Remarks cell is always written empty, keeping the row as long as the column
                ' set.
                rowdetail(k) = ""
                k = k + 1

                ' The array's first element becomes the item text and the rest become its
                ' subitems, in the same order in which the columns were added.
                lvit = New ListViewItem(rowdetail)
                ' The Tag holds vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon, for example 1501;3;12; for one row.
                lvit.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvit)
                rs1.MoveNext()
            Loop
            ' The next configuration row, if any, appends another full set of columns and rows
            ' after the current ones.
            rsGetParCfg.MoveNext()
        Loop
' outofcontrol is reached after the loops end and from both abort jumps, so these list settings
' apply even when no rows were added.
outofcontrol:

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are left True on every exit path. The progress bar is then hidden, and
        ' DoEvents lets the form repaint before the method returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
