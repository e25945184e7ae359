' Builds a purchase report for a chosen date range, with one ListView row per account group
' holding quantities, amounts and voucher counts summed from tran2 and tran1 for the accounts
' under that group. The report filters decide the layout: item 7 sets the mode, item 5 adds amount
' columns, item 8 adds voucher counts, items 0 and 1 set the party filter, and items 2 and 3 give
' the dates. The method walks the groups from master1 and runs one aggregate query for each
' qualifying account. It then writes that group's sums into a row. Column totals build up in
' Throw_Total_Footer at the same positions as the row cells, so the header order, the cell order
' and the footer order must stay in step. AppGlobals.reportAbort is checked between groups, and
' the method sets it and tmpentercnt to True when it finishes.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Data.SQLite


Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' Throw_Total_Footer is read and changed in place as running column totals. Each entry must be
    ''' blank or numeric before the call, and the array must reach at least the last column index
    ''' used.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardDateRange(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label,
                                                                    ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim J As Long
        ' RefreshReport and ReportReload gate reloading. With the box unchecked, every call
        ' rebuilds the list. With it checked, the first call (ReportReload False) rebuilds and
        ' sets ReportReload True, and the next call takes this branch instead.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            ' Puts the shared flags into the same state a finished load leaves, hides the bar and
            ' processes pending window messages, without touching the list contents.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' Set before loading so that a later call with the box still checked takes the branch
            ' above.
            ReportReload = True
            LableHading.Text = "Purchase Party Group Wise Standard Date Range"
            ' Items and columns are both cleared because the column set depends on the filters and
            ' can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()
            Call reportHeaderWithoutBatch(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The order columns are added here fixes the cell order: 0 is the group name and 1 is
            ' units, then come the quantity, amount and voucher-count columns chosen below.
            MastList.Columns.Add("Account Group Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)

            ' Item 7 selects the quantity mode. A value other than these four adds no quantity
            ' column, and the row code below then writes no quantity cell either.
            If ReportFilters.Item(7) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
            End If

            ' When item 5 is "Y", one amount column is added per quantity column, using the same
            ' header texts. The row code fills these from the v3 sums.
            If ReportFilters.Item(5) = "Y" Then
                If ReportFilters.Item(7) = "Nett Purchase" Then
                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                End If
            End If
            ' The two net modes get separate purchase and return counts, and the single modes get
            ' one. Example: mode "Purchase And Purchase Return" with items 5 and 8 both "Y" gives
            ' 10 columns: name, units, three quantities, three amounts and two counts.
            If ReportFilters.Item(8) = "Y" Then
                If ReportFilters.Item(7) = "Nett Purchase" Or ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("No. of Vch.(Purc.)", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("No. of Vch.", 100, HorizontalAlignment.Left)
                End If
            End If
            Call resetListView(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Runs once all columns for this filter set have been added.
            Call FillColumnComboBox("PurchasePartyGroupWiseStandardDateRange", MastList)
            ' A cell buffer reused for every row. Its 41 slots are well above the ten columns the
            ' widest filter combination produces, and slots 0 to 20 are cleared before each row is
            ' filled.
            Dim strArray(40) As String
            ' Repainting stays suspended while rows are added. Both exits from the group loop call
            ' EndUpdate to match this.
            MastList.BeginUpdate()
            Call reportHeaderWithoutBatch(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Both dates must convert with CDate or this throws. The label is written after
            ' reportHeaderWithoutBatch, so this date text is what it holds afterwards.
            If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                Lbl_Header2.Text = "From : " & DefaultDateFormatG(CDate(ReportFilters.Item(2))) & " To : " & DefaultDateFormatG(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If
            Dim mastItem As ListViewItem

            Dim query As String
            ' Groups are master1 rows of type 1 with a parent (parentgrp<>0), and each one yields
            ' at most one report row.
            query = "select code, name from master1 where mastertype=1 and parentgrp<>0"
            Dim Rs_Pur As New ADODB.Recordset
            ' RecordCount feeds the progress bar here, and a later count decides whether a group
            ' gets a row. ADO returns -1 when the cursor cannot count, so the recordset must
            ' report a real row count.
            Rs_Pur = AppGlobals.RunSqlQueryReturn(query, 1)
            J = 1
            ' Per-group totals, reset at the start of each group and summed across all of that
            ' group's accounts.
            Dim No_of_Vchr, Total_Debit_Note, Pur_Qty, Pur_Ret_Qty As Double
            Dim Nett_Pur_Qty, Pur_Amt, Pur_Ret_Amt, Nett_Pur_Amt As Double
            Dim total_Tax_percent, Total_discount_percent As Double
            Dim ColNo As Integer
            ' AppGlobals.reportAbort must be False when this method starts, or the loop stops at
            ' its first group.
            While Not Rs_Pur.EOF
                ' This is checked once per group, not per account, so an abort takes effect only
                ' between groups. Rows already added stay, and EndUpdate lets the list repaint
                ' them.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' J starts at 1, so with 4 groups the bar shows 25, 50, 75 and then 100.
                PrgressBar.Value = (J / Rs_Pur.RecordCount) * 100
                J = J + 1
                No_of_Vchr = 0 : Total_Debit_Note = 0 : Pur_Qty = 0 : Pur_Ret_Qty = 0
                Nett_Pur_Qty = 0 : Pur_Amt = 0 : Pur_Ret_Amt = 0 : Nett_Pur_Amt = 0
                total_Tax_percent = 0 : Total_discount_percent = 0
                ColNo = 0

                Dim query_IG As String
                ' Selects type 2 accounts whose parentgrp is the current group and that appear as
                ' v150 in at least one tran2 row with trantype 1 and vchtype 2. An account seen
                ' only in vchtype 10 rows is not selected.
                query_IG = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype=2) and parentgrp in (" & Rs_Pur.Fields("code").Value & ")"
                Dim Rs_IG As New ADODB.Recordset
                Rs_IG = AppGlobals.RunSqlQueryReturn(query_IG, 1)
                ' A group with no such account gets no row and adds nothing to the footer totals.
                If Rs_IG.RecordCount > 0 Then
                    While Not Rs_IG.EOF
                        Dim query_p As String
                        ' Builds one SELECT of eight scalar subqueries for this account. Each
                        ' subquery filters tran2 by account and voucher type and keeps only
                        ' vchcode values of tran1 vouchers dated within items 2 and 3. Vchtype 2
                        ' feeds the purchase figures and vchtype 10 the return figures.
                        query_p = "select DISTINCT  "


                        ' Counts distinct vchcode values, so a voucher with several lines for this
                        ' account counts once.
                        query_p = query_p & "(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") " &
                            "and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " ) "
                        ' When item 0 is "Y", rows are limited to the mastercode2 that
                        ' MasterData.MasterName2Code returns for the name in item 1. Each branch
                        ' also closes the subquery's parentheses, so item 0 must be "Y" or "N" for
                        ' the SQL to be complete.
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as m ) as salevch"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as m ) as salevch"
                        End If


                        query_p = query_p & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") " &
                            "and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " ) "
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as v ) as srtnvch"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as v ) as srtnvch"
                        End If

                        '----------------------
                        query_p = query_p & ",(select sum(v145) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 and vchtype=2  " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (2) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " )"


                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as saleqty"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as saleqty"
                        End If

                        query_p = query_p & ",(select sum(v145) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 and vchtype=10 " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (10)"
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " ) "
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as srtnqty"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as srtnqty"
                        End If

                        ' The nett figures put no vchtype test on tran2 itself and rely on tran1
                        ' vchtype in (2,10). They therefore add purchase and return lines
                        ' together, each with the sign it is stored with.
                        query_p = query_p & ",(select sum(v145) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (2,10)"
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " )"
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as nettsaleqty"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as nettsaleqty"
                        End If

                        query_p = query_p & ",(select sum(v3) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 and vchtype=2 " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (2) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " )"


                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as saleamt"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as saleamt"
                        End If

                        query_p = query_p & ",(select sum(v3) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 and vchtype=10 " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (10) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " )"


                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as srtnamt"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as srtnamt"
                        End If

                        query_p = query_p & ",(select sum(v3) FROM tran2  WHERE v150 in (" & Rs_IG.Fields("code").Value & ") and trantype=1 " &
                            "and vchcode in (select vchcode from tran1 where vchtype in (2,10) "
                        query_p = query_p & " and dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False) & " )"
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")) as nettsaleamt"
                        ElseIf ReportFilters.Item(0) = "N" Then
                            query_p = query_p & ") as nettsaleamt"
                        End If

                        ' The outer FROM only decides whether any row comes back. Every column is
                        ' an independent subquery, so SELECT DISTINCT folds all matching tran2
                        ' rows into one. An account with no trantype 1 line of vchtype 2 or 10 in
                        ' the range, judged by tran2.dated, returns no row and adds nothing.
                        query_p = query_p & " FROM tran2 as t  WHERE t.v150 in (" & Rs_IG.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10)  "
                        query_p = query_p & " and t.dated >= " & Date2StringG(CDate(ReportFilters.Item(2)), 0, False) & "  and t.dated <= " & Date2StringG(CDate(ReportFilters.Item(3)), 0, False)
                        If ReportFilters.Item(0) = "Y" Then
                            query_p = query_p & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ")"
                        End If
                        Dim Rs_E As New ADODB.Recordset
                        Rs_E = AppGlobals.RunSqlQueryReturn(query_p, 1)

                        ' Because of the DISTINCT above, there is at most one row. A NULL sum (no
                        ' matching lines) is skipped, so it adds nothing.
                        While Not Rs_E.EOF
                            If IsDBNull(Rs_E.Fields("salevch").Value) = False Then
                                No_of_Vchr = No_of_Vchr + Rs_E.Fields("salevch").Value
                            End If
                            If IsDBNull(Rs_E.Fields("srtnvch").Value) = False Then
                                Total_Debit_Note = Total_Debit_Note + Rs_E.Fields("srtnvch").Value
                            End If
                            If IsDBNull(Rs_E.Fields("saleqty").Value) = False Then
                                ' Both branches add the value as returned, so a negative sum
                                ' lowers the running total.
                                If Rs_E.Fields("saleqty").Value < 0 Then
                                    Pur_Qty = Pur_Qty + Rs_E.Fields("saleqty").Value
                                Else
                                    Pur_Qty = Pur_Qty + Rs_E.Fields("saleqty").Value
                                End If
                            End If
                            If IsDBNull(Rs_E.Fields("srtnqty").Value) = False Then
                                If Rs_E.Fields("srtnqty").Value < 0 Then
                                    Pur_Ret_Qty = Pur_Ret_Qty + Rs_E.Fields("srtnqty").Value
                                Else
                                    Pur_Ret_Qty = Pur_Ret_Qty + Rs_E.Fields("srtnqty").Value
                                End If
                            End If
                            If IsDBNull(Rs_E.Fields("nettsaleqty").Value) = False Then
                                If Rs_E.Fields("nettsaleqty").Value < 0 Then
                                    Nett_Pur_Qty = Nett_Pur_Qty + Rs_E.Fields("nettsaleqty").Value
                                Else
                                    Nett_Pur_Qty = Nett_Pur_Qty + Rs_E.Fields("nettsaleqty").Value
                                End If
                            End If
                            If IsDBNull(Rs_E.Fields("saleamt").Value) = False Then
                                Pur_Amt = Pur_Amt + Rs_E.Fields("saleamt").Value
                            End If
                            If IsDBNull(Rs_E.Fields("srtnamt").Value) = False Then
                                Pur_Ret_Amt = Pur_Ret_Amt + Rs_E.Fields("srtnamt").Value
                            End If
                            If IsDBNull(Rs_E.Fields("nettsaleamt").Value) = False Then
                                Nett_Pur_Amt = Nett_Pur_Amt + Rs_E.Fields("nettsaleamt").Value
                            End If


                            Rs_E.MoveNext()
                        End While
                        ' Moves to the next account of the same group, whose figures add into the
                        ' same totals.
                        Rs_IG.MoveNext()
                    End While
                    strArray(0) = ""
                    ' Clears slots 0 to 20 so that no value from the previous group's row remains
                    ' in a cell this mode leaves unused.
                    strArray(1) = "" : strArray(2) = "" : strArray(3) = "" : strArray(4) = "" : strArray(5) = "" : strArray(6) = "" : strArray(7) = "" : strArray(8) = "" : strArray(9) = "" : strArray(10) = "" : strArray(11) = "" : strArray(12) = "" : strArray(13) = "" : strArray(14) = "" : strArray(15) = "" : strArray(16) = "" : strArray(17) = "" : strArray(18) = "" : strArray(19) = ""
                    strArray(20) = ""
                    ColNo = 0
                    ' The units cell always holds the fixed text "Unit".
                    strArray(ColNo) = Rs_Pur.Fields("name").Value : ColNo = ColNo + 1 : strArray(ColNo) = "Unit" : ColNo = ColNo + 1

                    ' Each block writes a cell at ColNo and adds the same value into
                    ' Throw_Total_Footer(ColNo), first setting a blank entry to 0. Example: a
                    ' footer of "10.5" plus Nett_Pur_Qty 2.25 is stored as adjustDecimal(12.75,
                    ' 2).
                    If ReportFilters.Item(7) = "Nett Purchase" Then
                        strArray(ColNo) = adjustDecimal(Nett_Pur_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Nett_Pur_Qty, 2)
                        ColNo = ColNo + 1
                    ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                        strArray(ColNo) = adjustDecimal(Pur_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Qty, 2)
                        ColNo = ColNo + 1
                        strArray(ColNo) = adjustDecimal(Pur_Ret_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Ret_Qty, 2)
                        ColNo = ColNo + 1

                        strArray(ColNo) = adjustDecimal(Nett_Pur_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Nett_Pur_Qty, 2)
                        ColNo = ColNo + 1
                    ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                        strArray(ColNo) = adjustDecimal(Pur_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Qty, 2)
                        ColNo = ColNo + 1
                    ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                        strArray(ColNo) = adjustDecimal(Pur_Ret_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                        Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Ret_Qty, 2)
                        ColNo = ColNo + 1
                    End If

                    ' Amount cells follow the quantity cells in the same mode order as their
                    ' headers and are taken from the v3 sums.
                    If ReportFilters.Item(5) = "Y" Then
                        If ReportFilters.Item(7) = "Nett Purchase" Then
                            strArray(ColNo) = adjustDecimal(Nett_Pur_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Nett_Pur_Amt, 2)
                            ColNo = ColNo + 1
                        ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                            strArray(ColNo) = adjustDecimal(Pur_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Amt, 2)
                            ColNo = ColNo + 1
                            strArray(ColNo) = adjustDecimal(Pur_Ret_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Ret_Amt, 2)
                            ColNo = ColNo + 1

                            strArray(ColNo) = adjustDecimal(Nett_Pur_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Nett_Pur_Amt, 2)
                            ColNo = ColNo + 1
                        ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                            strArray(ColNo) = adjustDecimal(Pur_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Amt, 2)
                            ColNo = ColNo + 1
                        ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                            strArray(ColNo) = adjustDecimal(Pur_Ret_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Pur_Ret_Amt, 2)
                            ColNo = ColNo + 1
                        End If
                    End If

                    ' Voucher counts come last, so ColNo is not advanced after the final one. Nett
                    ' mode writes both the purchase count and the return count, matching its two
                    ' headers.
                    If ReportFilters.Item(8) = "Y" Then
                        If ReportFilters.Item(7) = "Nett Purchase" Then
                            strArray(ColNo) = adjustDecimal(No_of_Vchr, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + No_of_Vchr, 2)
                            ColNo = ColNo + 1
                            strArray(ColNo) = adjustDecimal(Total_Debit_Note, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Total_Debit_Note, 2)
                        ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                            strArray(ColNo) = adjustDecimal(No_of_Vchr, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + No_of_Vchr, 2)
                            ColNo = ColNo + 1
                            strArray(ColNo) = adjustDecimal(Total_Debit_Note, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Total_Debit_Note, 2)
                        ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                            strArray(ColNo) = adjustDecimal(No_of_Vchr, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + No_of_Vchr, 2)
                        ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                            strArray(ColNo) = adjustDecimal(Total_Debit_Note, 2)
                            If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                            Throw_Total_Footer(ColNo) = adjustDecimal(Throw_Total_Footer(ColNo) + Total_Debit_Note, 2)
                        End If
                    End If

                    ' loadDataInList receives the finished cells and the group code before the
                    ' list item is built from the same array.
                    Call loadDataInList(MastList, strArray, 0, 1, 1, 1, Rs_Pur.Fields("code").Value)
                    mastItem = New ListViewItem(strArray)
                    ' The Tag holds a report key, filter items 0 to 9 and the group name, each
                    ' followed by ";". Split on ";", it gives 13 parts: the key at index 0, the
                    ' name at index 11 and an empty last part.
                    mastItem.Tag = "PurchasePartyGroupWiseStandardDateRange2;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & Rs_Pur.Fields("name").Value & ";"
                    Call MastList.Items.Add(mastItem)
                End If
                ' Runs for every group, including groups skipped for having no qualifying account.
                Rs_Pur.MoveNext()
            End While
            MastList.EndUpdate()
            ' A normal finish leaves the shared flags in the same state as the stop branch above.
            ' reportAbort stays True until something else clears it, and the next load needs it
            ' cleared per the note before the loop.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
