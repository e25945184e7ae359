' Builds a party-group-wise sales report for a date range in a ListView, with one row for each
' master1 group (mastertype 1, non-zero parentgrp) that has at least one qualifying account. For
' each group it walks the group's accounts and runs one aggregate query per account over tran1 and
' tran2. It adds each account's sale and return quantities, amounts and voucher counts into totals
' for the group. ReportFilters controls the report: index 7 picks the quantity and amount layout,
' 5 and 8 switch the amount and voucher-count columns on, 0 and 1 can limit rows to one
' mastercode2, and 2 and 3 bound the dates. Headers and cells are built by matching branches in
' the same order, so each cell sits under its header and Throw_Total_Footer keeps running column
' totals at those same positions.
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Management

Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' The labels, list, progress bar and flags all belong to the caller and are changed in place.
    ''' Throw_Total_Footer is only added to here and nothing in this method clears it, so any reset
    ''' between runs has to happen before the call. ReportReload is set to True on a normal run,
    ''' which makes the next call with RefreshReport checked return at once.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardDateRange1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim I As Integer
        Dim ItmX As ListViewItem
        Dim SqlStr As String
        Dim ItemData() As String
        Dim Rs_Grp, Rs_Acc As ADODB.Recordset
        ' These are per-group accumulators. They are zeroed at the top of each group iteration and
        ' summed across all of that group's accounts.
        Dim SaleVchCnt, SrtnVchCnt, SaleQty, SrtnQty, NettQty, SaleAmt, SrtnAmt, NettAmt As Double
        Dim AvgRateQty, AvgRateAmt As Double
        Dim ac2rs As ADODB.Recordset

        ' When the refresh box is ticked and the report has already loaded once, the method only
        ' sets the shared flags, hides the bar and returns, so the existing rows stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            Company.tmpentercnt = True : Company.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Party Group Wise Sales (Date Range)" : MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh() : ReportFiltersName(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The columns added here must stay in the same order as the cells filled for each row
        ' further down. Changing one block without the other shifts every later value under the
        ' wrong header.
        MastList.Columns.Add("Account Group Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)
        ' If ReportFilters(7) matches none of the four mode strings, only the name and Units
        ' columns are created, and no quantity or amount cells are filled for the rows.
        If ReportFilters.Item(7) = "Nett Sale" Then
            MastList.Columns.Add("Nett Sale. Qty", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(7) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(7) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(7) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(5) = "Y" Then
            If ReportFilters.Item(7) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Sales Only" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)
            End If
        End If
        ' The Nett Sale and Sales And Sales Return modes get two voucher-count columns, one for
        ' sale vouchers and one for return vouchers. The other two modes get a single column.
        If ReportFilters.Item(8) = "Y" Then
            If ReportFilters.Item(7) = "Nett Sale" Or ReportFilters.Item(7) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of Vch.(Sale)", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("No. of Vch.", 100, HorizontalAlignment.Left)
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The cell array has room for 41 entries, which is more than the widest layout needs:
        ' name, Units, three quantities, three amounts and two counts make 10.
        ReDim ItemData(40)

        ReportFiltersName(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Lbl_Header2 is set after ReportFiltersName runs, so this date text is the label's final
        ' value whatever that call wrote. The date is passed through AD when the company date type
        ' equals AltDateType, and otherwise shown as day-month-year with dashes.
        If Company.Comp_CompanyDateType = AltDateType Then
            Lbl_Header2.Text = "From : " & AD(CDate(ReportFilters(2))) & " To : " & AD(CDate(ReportFilters(3)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If


        ' Groups are read in name order, which fixes the row order of the report. ProgressCounter
        ' starts at 1 so that the first group already advances the bar.
        SqlStr = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name" : Rs_Grp = New ADODB.Recordset
        Rs_Grp = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1) : ProgressCounter = 1

        While Rs_Grp.EOF = False
            ' The loop stops as soon as Company.reportAbort is True. This method sets that flag
            ' itself when it finishes or skips, so it must be False on entry or no rows load. An
            ' abort here leaves the progress bar visible.
            If Company.reportAbort = True Then Exit Sub
            ' The progress value is the share of groups reached so far. For example, with 4 groups
            ' the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (ProgressCounter / Rs_Grp.RecordCount) * 100 : ProgressCounter = ProgressCounter + 1 : SaleVchCnt = 0 : SrtnVchCnt = 0 : SaleQty = 0 : SrtnQty = 0 : NettQty = 0 : SaleAmt = 0 : SrtnAmt = 0 : NettAmt = 0 : AvgRateQty = 0 : AvgRateAmt = 0 : I = 0
            ' This picks the accounts (mastertype 2) whose parentgrp is the current group code and
            ' that appear as v150 in any tran2 row with trantype 1 and vchtype 9 or 3. The date
            ' filter is not applied at this stage.
            SqlStr = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(9,3)) and parentgrp in (" & Rs_Grp.Fields("code").Value & ")"
            ac2rs = New ADODB.Recordset : ac2rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            ' A group gets a row only when this account list is non-empty. A group whose accounts
            ' have no transactions inside the date range still gets a row of zeros.
            If ac2rs.RecordCount > 0 Then

                While ac2rs.EOF = False
                    ' The query is a set of scalar subqueries for one account. vchtype 9 feeds the
                    ' sale columns and vchtype 3 feeds the return columns; v145 is summed for
                    ' quantities and v151 for amounts. The dates are checked against tran1.dated
                    ' through the vchcode lists.
                    SqlStr = "select DISTINCT  "
                    SqlStr = SqlStr & "(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where vchtype in (9) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " ) "
                    ' With "Y", each subquery is also limited to the mastercode2 that
                    ' MasterName2Code returns for the name in ReportFilters(1). The closing
                    ' parentheses and alias are appended in both branches, because each branch has
                    ' to close the open derived table and subquery itself.
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as m ) as salevch"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as m ) as salevch"
                    End If
                    ' This counts the distinct return vouchers for the account. It mirrors the
                    ' sale voucher count above, using vchtype 3 and the derived-table alias v.
                    SqlStr = SqlStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where vchtype in (3)  " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " ) "
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as v ) as srtnvch"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as v ) as srtnvch"
                    End If

                    SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where vchtype in (9) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " )"
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as saleqty"
                    End If
                    SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where vchtype in (3) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " ) "
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnqty"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as srtnqty"
                    End If

                    ' This column sums both voucher types together. It is read into the recordset
                    ' but not used: the displayed nett figures are worked out in code from the
                    ' absolute sale and return values.
                    SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (9,3) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " )"
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as nettsaleqty"
                    End If
                    SqlStr = SqlStr & ",(select sum(v151) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where vchtype in (9) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " )"
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as saleamt"
                    End If
                    SqlStr = SqlStr & ",(select sum(v151) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where vchtype in (3) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " )"
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnamt"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as srtnamt"
                    End If

                    SqlStr = SqlStr & ",(select sum(v151) FROM tran2  WHERE v150 in (" & ac2rs.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (9,3) " & _
                    " and dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SQuote(CDate(ReportFilters(3)), 0, False) & " )"
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        SqlStr = SqlStr & ") as nettsaleamt"
                    End If
                    ' The outer FROM only decides whether a row comes back at all. The selected
                    ' columns do not depend on t, so DISTINCT collapses the result to one row when
                    ' the account has tran2 rows in the range, and to no rows otherwise.
                    SqlStr = SqlStr & " FROM tran2 as t  WHERE t.v150 in (" & ac2rs.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3) " & _
                    " and t.dated >= " & SQuote(CDate(ReportFilters(2)), 0, False) & "  and t.dated <= " & SQuote(CDate(ReportFilters(3)), 0, False)
                    If ReportFilters(0) = "Y" Then
                        SqlStr = SqlStr & " and t.mastercode2 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                    End If
                    Rs_Acc = New ADODB.Recordset : Rs_Acc = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                    ' Because the query returns at most one row, this loop adds each account's
                    ' figures once. An account with no rows in the range leaves the group totals
                    ' unchanged.
                    While Rs_Acc.EOF = False
                        ' Null counts and sums, which come back when no voucher matches, are
                        ' skipped so that they count as zero.
                        If Not IsDBNull(Rs_Acc.Fields("salevch").Value) Then SaleVchCnt = SaleVchCnt + Rs_Acc.Fields("salevch").Value
                        If Not IsDBNull(Rs_Acc.Fields("srtnvch").Value) Then SrtnVchCnt = SrtnVchCnt + Rs_Acc.Fields("srtnvch").Value
                        ' Negative sums are flipped before being added, so every quantity and
                        ' amount is added as a positive magnitude. For example, a saleqty of -12.5
                        ' adds 12.5.
                        If Not IsDBNull(Rs_Acc.Fields("saleqty").Value) Then If Rs_Acc.Fields("saleqty").Value < 0 Then SaleQty = SaleQty + (Rs_Acc.Fields("saleqty").Value * -1) Else SaleQty = SaleQty + Rs_Acc.Fields("saleqty").Value
                        If Not IsDBNull(Rs_Acc.Fields("srtnqty").Value) Then If Rs_Acc.Fields("srtnqty").Value < 0 Then SrtnQty = SrtnQty + (Rs_Acc.Fields("srtnqty").Value * -1) Else SrtnQty = SrtnQty + Rs_Acc.Fields("srtnqty").Value
                        ' The nett figure is recomputed from the running totals after each
                        ' account, so the value left after the last account is the group's nett.
                        ' For example, 100 sold and 15 returned gives 85.
                        NettQty = SaleQty - SrtnQty
                        If Not IsDBNull(Rs_Acc.Fields("saleamt").Value) Then If Rs_Acc.Fields("saleamt").Value < 0 Then SaleAmt = SaleAmt + (Rs_Acc.Fields("saleamt").Value * -1) Else SaleAmt = SaleAmt + Rs_Acc.Fields("saleamt").Value
                        If Not IsDBNull(Rs_Acc.Fields("srtnamt").Value) Then If Rs_Acc.Fields("srtnamt").Value < 0 Then SrtnAmt = SrtnAmt + (Rs_Acc.Fields("srtnamt").Value * -1) Else SrtnAmt = SrtnAmt + Rs_Acc.Fields("srtnamt").Value
                        NettAmt = SaleAmt - SrtnAmt
                        Rs_Acc.MoveNext()
                    End While
                    ac2rs.MoveNext()
                End While

                ' Only the first 21 slots are blanked. The cells actually filled for a row always
                ' fall inside that range.
                ItemData(0) = "" : ItemData(1) = "" : ItemData(2) = "" : ItemData(3) = "" : ItemData(4) = "" : ItemData(5) = "" : ItemData(6) = "" : ItemData(7) = "" : ItemData(8) = "" : ItemData(9) = "" : ItemData(10) = "" : ItemData(11) = "" : ItemData(12) = "" : ItemData(13) = "" : ItemData(14) = "" : ItemData(15) = "" : ItemData(16) = "" : ItemData(17) = "" : ItemData(18) = "" : ItemData(19) = "" : ItemData(20) = ""

                I = 0 : ItemData(I) = Rs_Grp.Fields("name").Value

                I = I + 1 : ItemData(I) = "Unit" : I = I + 1
                If ReportFilters.Item(7) = "Nett Sale" Then
                    ItemData(I) = funRoundDisplay(NettQty, 2)
                    ' A blank footer slot is turned into 0 before adding, so the first group
                    ' starts that column's total. Each later group adds to the rounded text left
                    ' by the previous one. For example, "10.50" plus 2.25 becomes 12.75 after
                    ' rounding.
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + NettQty, 2)
                    I = I + 1
                ElseIf ReportFilters.Item(7) = "Sales And Sales Return" Then
                    ItemData(I) = funRoundDisplay(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SaleQty, 2)
                    I = I + 1
                    ItemData(I) = funRoundDisplay(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SrtnQty, 2)
                    I = I + 1
                    ItemData(I) = funRoundDisplay(NettQty, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + NettQty, 2)
                    I = I + 1
                ElseIf ReportFilters.Item(7) = "Sales Only" Then
                    ItemData(I) = funRoundDisplay(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SaleQty, 2)
                    I = I + 1
                ElseIf ReportFilters.Item(7) = "Sales Return Only" Then
                    ItemData(I) = funRoundDisplay(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SrtnQty, 2)
                    I = I + 1
                End If

                ' The amount cells continue from the index where the quantity cells stopped. In
                ' Sales And Sales Return mode with amounts on, they use indices 5 to 7, after
                ' quantities at 2 to 4.
                If ReportFilters.Item(5) = "Y" Then
                    If ReportFilters.Item(7) = "Nett Sale" Then
                        ItemData(I) = funRoundDisplay(NettAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + NettAmt, 2)
                        I = I + 1
                    ElseIf ReportFilters.Item(7) = "Sales And Sales Return" Then
                        ItemData(I) = funRoundDisplay(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SaleAmt, 2)
                        I = I + 1
                        ItemData(I) = funRoundDisplay(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SrtnAmt, 2)
                        I = I + 1
                        ItemData(I) = funRoundDisplay(NettAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + NettAmt, 2)
                        I = I + 1
                    ElseIf ReportFilters.Item(7) = "Sales Only" Then
                        ItemData(I) = funRoundDisplay(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SaleAmt, 2)
                        I = I + 1
                    ElseIf ReportFilters.Item(7) = "Sales Return Only" Then
                        ItemData(I) = funRoundDisplay(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = funRoundDisplay(Throw_Total_Footer(I) + SrtnAmt, 2)
                        I = I + 1
                    End If
                End If

                If ReportFilters.Item(8) = "Y" Then
                    If ReportFilters.Item(7) = "Nett Sale" Then
                        ItemData(I) = funRoundDisplay(SaleVchCnt, 2)
                        I = I + 1
                        ItemData(I) = funRoundDisplay(SrtnVchCnt, 2)
                    ElseIf ReportFilters.Item(7) = "Sales And Sales Return" Then
                        ItemData(I) = funRoundDisplay(SaleVchCnt, 2)
                        I = I + 1
                        ItemData(I) = funRoundDisplay(SrtnVchCnt, 2)
                    ElseIf ReportFilters.Item(7) = "Sales Only" Then
                        ItemData(I) = funRoundDisplay(SaleVchCnt, 2)
                    ElseIf ReportFilters.Item(7) = "Sales Return Only" Then
                        ItemData(I) = funRoundDisplay(SrtnVchCnt, 2)
                    End If
                End If

                ' The row is built from the whole 41-entry array. Only the cells up to the last
                ' filled index correspond to created columns.
                ItmX = New ListViewItem(ItemData)
                ' The Tag packs a fixed report name, filter values 0 to 9 and the group name into
                ' one semicolon-separated string ending in a semicolon.
                ItmX.Tag = "SalesPartyGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & Rs_Grp.Fields("name").Value & ";"
                MastList.Items.Add(ItmX)
            End If
            Rs_Grp.MoveNext()
        End While
        ' On normal completion the same flags are set as in the early-exit path, and the progress
        ' bar is hidden.
        Company.tmpentercnt = True : Company.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
