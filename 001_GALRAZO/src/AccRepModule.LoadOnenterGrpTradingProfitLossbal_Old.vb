' Builds a one-level drill-down of a chosen account group for a balance-sheet or
' trading/profit-and-loss view, filling a ListView with one row per child group or account and its
' debit or credit balance. The group name, date range and report kind come from ReportFilters.
' Balances come from the opening value on master1 plus sums of tran2 movements, or from
' ClosingStockValuenew for children of master 115. Each row's amount is added into the debit or
' credit running total held as text in Throw_Total_Footer, and the shared
' StockValuationReport.ReportOptions flags reportAbort and tmpentercnt are set so the loop can be
' stopped and the caller can tell when loading has finished.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the group name, 1 and 2 are the from and to dates, 3
    ''' is only copied into drill-down tags, and 4 selects the "BalanceSheet" path or the
    ''' trading/P&amp;L path. Throw_Total_Footer is ByRef and keeps accumulating, so it must be
    ''' cleared by the caller before a fresh build.
    ''' </summary>
    Public Sub LoadOnenterGrpTradingProfitLossbal_Old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByVal tempcode As Integer, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This works as a toggle. When refresh is ticked and a load has already been flagged
        ' through ReportReload, the call only signals abort, hides the progress bar and returns.
        ' Otherwise it rebuilds the list. ReportReload is set True here and never set back to
        ' False in this method.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Mark the report as loaded before any work, so a second call with RefreshReport
            ' ticked takes the abort branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Group Detail"
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            ' Header and footer labels are laid out by RepDesign before this method overwrites
            ' Header4, Header5 and, for tempcode 31, Footer3 below.
            Call RepDesign(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Particular", 350, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit Balance", 250, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 250, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call save1stcolumn("OnenterGrpTradingProfitLossbal", MastList)
            ' Only slots 0 to 3 are used, matching the four columns. Every slot is blanked before
            ' each row, because the same array is reused for every ListViewItem.
            Dim TempRow(10) As String
            Lbl_Header4.Text = "Group Name : " & ReportFilters(0)
            ' The company's date-type setting decides whether the header dates go through
            ' Format_Date or are shown as plain dd-MM-yyyy.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & Format_Date(ReportFilters(1)) & " To : " & Format_Date(ReportFilters(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Dim tempdrbal, tempcrbal As Double
            tempdrbal = 0
            Dim rsMast, rs1, rs2 As New Recordset
            Dim Tbl_Particular, MyDate As String
            Dim Tbl_Val, TotalVal, stockval, stockout As Double
            Dim mastcode As Long

            If tempcode = 31 Then
                Lbl_Footer3.Text = " F4  => Calculate from GP Ratio"
            End If
            Dim Cond As String

            ' Builds an exclusion clause for voucher types that is appended to every tran2
            ' subquery. For example, with pure-inventory vouchers on and only material issue
            ' disabled, it becomes " and Vchtype not in (27,26,31,36 ,11 ) ".
            Cond = " and Vchtype not in (" & 27 & "," & 26 & "," & 31 & ",36 "
            ' When pure-inventory vouchers are enabled, each of types 11, 4 and 5 is excluded only
            ' if its own enable flag is off. When they are disabled, all three are always
            ' excluded.
            If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then Cond &= "," & 11
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then Cond &= "," & 4
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then Cond &= "," & 5
            Else
                Cond &= "," & 11 & "," & 4 & "," & 5
            End If
            ' The closing parenthesis must be added last, after any optional codes, or the IN list
            ' would be malformed SQL.
            Cond &= " ) "

            Dim sql1, sql2 As String
            Dim CondtranDate As String
            Dim tmptrail As String
            ' The period filter is inclusive at both ends (from-date <= dated <= to-date).
            ' tmptrail covers everything strictly before the from-date, so the two ranges never
            ' overlap and together cover all movements up to the to-date.
            CondtranDate = " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            tmptrail = " dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " "

            ' A group name that cannot be resolved gives mastcode 0. Both report paths then add no
            ' rows and fall straight through to the final cleanup.
            mastcode = AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 1, 0)
            Dim Tmonth As Integer = 0
            ' Tmonth counts days, not months, from the books-start date to the report's from-date.
            ' The P&L path adds opening values only when it is 0, i.e. when the report starts
            ' exactly on the books-start date.
            Tmonth = DateDiff(DateInterval.Day, StockValuationReport.ReportOptions.Comp_BooksFrom, CDate(ReportFilters(1)))
            Dim MyMonth, titletomonth As Object
            ' MyMonth and titletomonth are only placed in the "Monthlysummary" tags of account
            ' rows, giving the from and to month names for a follow-on report.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                MyMonth = Format_Month(Get_FCMonthName(ReportFilters(1)))
                titletomonth = Format_Month(Get_FCMonthName(ReportFilters(2)))
            Else
                MyMonth = MonthName(Month(ReportFilters(1)))
                titletomonth = MonthName(Month(ReportFilters(2)))
            End If
            Dim clsbal, oldbal As Double
            clsbal = 0 : oldbal = 0
            Dim Condstkgrp As Object
            If IsDBNull(tempcode) Then
                Condstkgrp = ""
            ElseIf tempcode = 3 Then
                Condstkgrp = " v6 = 1 and "
            ElseIf tempcode = 4 Then
                Condstkgrp = " v6 = 2 and "
            ElseIf tempcode = 31 Then
                Tbl_Particular = "Closing Stock"
            ElseIf tempcode = 13 Then
                Tbl_Particular = "Opening Stock"
            ElseIf tempcode = 111 Then
                Tbl_Particular = "Profit adjusted"
            Else
                Condstkgrp = ""
            End If

            Dim Tblstockval As Double = 0
            ' ProgressCounter is not declared in this method. It is reset to 1 here and advanced
            ' once per top-level row to drive the progress bar.
            ProgressCounter = 1
            ' Clearing the abort flag before the loops lets another caller stop the build later by
            ' setting it True again.
            StockValuationReport.ReportOptions.reportAbort = False
            ' Balance-sheet balances are cumulative: opening value plus movements before the
            ' period plus movements inside it. The P&L path below uses only in-period movements
            ' and adds the opening value only at the books start.
            If ReportFilters(4) = "BalanceSheet" Then
                If mastcode <> 0 Then
                    ' A selected group of 115 is handled separately further down; any other group
                    ' lists its direct children from master1.
                    If mastcode <> 115 Then
                        ' Each child comes back with its opening value v12 and two correlated sums
                        ' of v8: tval for the period and tval1 for everything before it. Both are
                        ' filtered on trantype=0 and on the voucher exclusion clause.
                        sql1 = "select code,name,mastertype,v12"
                        sql1 &= " ,(select sum(v8) from tran2 where " & CondtranDate & " and mastercode1=master1.code and trantype=0 " & Cond & ") as tval "
                        sql2 = " ,(select sum(v8) from tran2 where " & tmptrail & " and mastercode1=master1.code and trantype=0  " & Cond & ") as tval1 "
                        sql1 = sql1 & sql2
                        ' Rows are ordered by mastertype first, so child groups and accounts come
                        ' out in separate blocks, each sorted by name.
                        sql1 = sql1 & "  from master1 where parentgrp in (" & mastcode & ") order by mastertype,name"

                        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                        If rsMast.RecordCount > 0 Then
                            While Not rsMast.EOF
                                ' If the flag is set True during the loop, the method returns at
                                ' once. Rows added so far stay in the list, and the final cleanup
                                ' at the end is skipped.
                                If StockValuationReport.ReportOptions.reportAbort = True Then
                                    Exit Sub
                                End If
                                ' The progress value is a percentage of rows processed. For
                                ' example, the 3rd of 12 rows gives (3 / 12) * 100 = 25.
                                PrgressBar.Value = (ProgressCounter / (rsMast.RecordCount)) * 100
                                ProgressCounter += 1
                                TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                ' A mastertype of 1 is a child group, whose balance must be summed
                                ' over its whole subtree. Anything else is treated as a single
                                ' account and uses the values already fetched in rsMast.
                                If rsMast.Fields("mastertype").Value = 1 Then
                                    ' A child group with code 115 is valued from
                                    ' ClosingStockValuenew at the report's to-date, not from tran2
                                    ' movements.
                                    If rsMast.Fields("code").Value = 115 Then
                                        sql1 = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                                        rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                        Dim tempclsstkval As Double = 0 : Dim clstkval As Double = 0
                                        TotalVal = 0
                                        If rs2.RecordCount > 0 Then
                                            While Not rs2.EOF
                                                tempclsstkval = 0 : clstkval = 0
                                                ' Only a row dated exactly on the to-date is read.
                                                ' If there is no such row, or its amount is null,
                                                ' that account adds 0 to the total.
                                                sql1 = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & rs2.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                                rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                                If rs1.RecordCount > 0 Then
                                                    If Not IsDBNull(rs1.Fields("amount").Value) Then clstkval = rs1.Fields("amount").Value
                                                Else
                                                    clstkval = 0
                                                End If
                                                ' TotalVal is summed over every account under 115,
                                                ' so the group row shows their combined stock value.
                                                TotalVal += clstkval
                                                rs2.MoveNext()
                                            End While
                                        End If
                                        ' Unlike the other row kinds, this group row is added even
                                        ' when the total is 0. In that case it carries a name but
                                        ' empty amount columns.
                                        TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                        TempRow(0) = rsMast.Fields("Name").Value
                                        TempRow(1) = "Group"
                                        ' Sign decides the column: negative balances go to Debit
                                        ' as positive figures, positive ones to Credit. For
                                        ' example, -1500 shows 1500 under Debit and adds 1500 to
                                        ' Throw_Total_Footer(2).
                                        If TotalVal < 0 Then
                                            TempRow(2) = NumberToWords.FormatAmount(TotalVal * -1, 2)
                                            ' A blank footer slot is seeded with 0 so the
                                            ' string-to-number addition in the next line has a
                                            ' numeric starting value. The running total is then
                                            ' stored back as formatted text.
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (TotalVal * -1), 2)
                                        ElseIf TotalVal > 0 Then
                                            TempRow(3) = NumberToWords.FormatAmount(TotalVal, 2)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (TotalVal), 2)
                                        End If
                                        Dim MItem As ListViewItem
                                        MItem = New ListViewItem(TempRow)
                                        MItem.ForeColor = Color.Blue
                                        ' The tag keeps the same order as ReportFilters, with this
                                        ' child group's name in place of the group name. Code
                                        ' reading the tag can therefore reopen this report one
                                        ' level deeper with the same dates and options.
                                        MItem.Tag = "OnenterGrpTradingProfitLossbal" & ";" & rsMast.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                                        MastList.Items.Add(MItem)
                                    Else
                                        ' Summing in an outer select over a derived table gives
                                        ' one row holding the group subtree's opening, in-period
                                        ' and prior totals across every account (mastertype 2)
                                        ' under it.
                                        sql1 = " select  sum(V12) as OpnVal,sum(tval) as TranVal,sum(tval1) as TranVal1 from  ( "
                                        sql1 &= " select Code,V12"
                                        sql1 = sql1 & " ,(select sum(V8) from tran2 Where  " & CondtranDate & " " & Cond & " and Mastercode1=master1.Code and trantype=0   ) as tval "
                                        sql1 = sql1 & " ,(select sum(V8) from tran2 Where  " & tmptrail & " " & Cond & " and Mastercode1=master1.Code and trantype=0   ) as tval1 "
                                        ' The literal -1 is concatenated straight after the
                                        ' returned subgroup codes, so the IN list is never empty
                                        ' even if no codes come back.
                                        sql1 &= " from master1 where mastertype=2 and  Parentgrp in (" & Get_All_SubParentCodes(rsMast.Fields("code").Value) & "-1) "
                                        sql1 &= " ) as v  "
                                        rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                        Tbl_Val = 0
                                        If rs2.RecordCount > 0 Then
                                            ' Each null aggregate is skipped on its own, so a
                                            ' subtree with openings but no movements still gets a
                                            ' value. Here Tbl_Val = OpnVal + TranVal + TranVal1.
                                            If Not IsDBNull(rs2.Fields("OpnVal").Value) Then Tbl_Val = rs2.Fields("OpnVal").Value
                                            If Not IsDBNull(rs2.Fields("TranVal").Value) Then Tbl_Val = Tbl_Val + (rs2.Fields("TranVal").Value)
                                            If Not IsDBNull(rs2.Fields("TranVal1").Value) Then Tbl_Val = Tbl_Val + (rs2.Fields("TranVal1").Value)
                                        End If
                                        TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                        ' Child groups whose cumulative balance is exactly zero
                                        ' are left out of the list.
                                        If Tbl_Val <> 0 Then
                                            TempRow(0) = rsMast.Fields("name").Value
                                            TempRow(1) = "Group"
                                            If Tbl_Val < 0 Then
                                                TempRow(2) = NumberToWords.FormatAmount(Tbl_Val * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (Tbl_Val * -1), 2)
                                            ElseIf Tbl_Val > 0 Then
                                                TempRow(3) = NumberToWords.FormatAmount(Tbl_Val, 2)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (Tbl_Val), 2)
                                            End If
                                            Dim MyEnterItem As ListViewItem
                                            MyEnterItem = New ListViewItem(TempRow)
                                            MyEnterItem.ForeColor = Color.Blue
                                            MyEnterItem.Tag = "OnenterGrpTradingProfitLossbal" & ";" & rsMast.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                                            MastList.Items.Add(MyEnterItem)
                                        End If
                                    End If
                                Else
                                    ' An account's balance starts from its opening v12 and adds
                                    ' in-period movements. Each null field counts as 0.
                                    Tbl_Val = 0
                                    If Not IsDBNull(rsMast.Fields("V12").Value) Then Tbl_Val = rsMast.Fields("V12").Value
                                    If Not IsDBNull(rsMast.Fields("tval").Value) Then Tbl_Val = Tbl_Val + (rsMast.Fields("tval").Value)
                                    ' When the selected group's code is 108, movements before the
                                    ' from-date are left out. For example, v12 = 100, tval = 50
                                    ' and tval1 = 30 give 150 here instead of 180.
                                    If mastcode <> 108 Then
                                        If Not IsDBNull(rsMast.Fields("tval1").Value) Then Tbl_Val = Tbl_Val + (rsMast.Fields("tval1").Value)
                                    End If

                                    TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                    ' Zero-balance accounts are skipped, so only accounts carrying
                                    ' a balance appear.
                                    If Tbl_Val <> 0 Then
                                        TempRow(0) = rsMast.Fields("name").Value
                                        TempRow(1) = "Account"
                                        If Tbl_Val < 0 Then
                                            TempRow(2) = NumberToWords.FormatAmount(Tbl_Val * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (Tbl_Val * -1), 2)
                                        ElseIf Tbl_Val > 0 Then
                                            TempRow(3) = NumberToWords.FormatAmount(Tbl_Val, 2)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (Tbl_Val), 2)
                                        End If
                                        Dim MyEnterItem As ListViewItem
                                        MyEnterItem = New ListViewItem(TempRow)
                                        ' Account rows are tagged for a monthly summary of that
                                        ' account, carrying the from and to month names. They keep
                                        ' the default colour, while group and stock rows are blue.
                                        MyEnterItem.Tag = "Monthlysummary" & ";ONE;;" & rsMast.Fields("name").Value & ";" & MyMonth & ";" & titletomonth & ";" & "N" & " "
                                        MastList.Items.Add(MyEnterItem)
                                    End If
                                End If
                                rsMast.MoveNext()
                            End While
                        End If
                    ElseIf mastcode = 115 Then
                        sql1 = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                        Dim tempclsstkval As Double = 0 : Dim clstkval As Double = 0
                        TotalVal = 0
                        If rsMast.RecordCount > 0 Then
                            While Not rsMast.EOF
                                tempclsstkval = 0 : clstkval = 0
                                ' The value is looked up per account and date. With no row, or a
                                ' null amount, clstkval stays 0.
                                sql1 = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & rsMast.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                If rs1.RecordCount > 0 Then
                                    If Not IsDBNull(rs1.Fields("amount").Value) Then clstkval = rs1.Fields("amount").Value
                                Else
                                    clstkval = 0
                                End If
                                ' Here each account gets its own row, so TotalVal is assigned, not
                                ' accumulated as in the group-115 child case above.
                                TotalVal = clstkval
                                TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                TempRow(0) = rsMast.Fields("Name").Value
                                TempRow(1) = "Account"
                                ' Zero-valued stock accounts still get a row, with both amount
                                ' columns left empty.
                                If TotalVal < 0 Then
                                    TempRow(2) = NumberToWords.FormatAmount(TotalVal * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (TotalVal * -1), 2)
                                ElseIf TotalVal > 0 Then
                                    TempRow(3) = NumberToWords.FormatAmount(TotalVal, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (TotalVal), 2)
                                End If
                                Dim MyEnterItem As ListViewItem
                                MyEnterItem = New ListViewItem(TempRow)
                                MyEnterItem.ForeColor = Color.Blue
                                ' The stock tag carries the account code, the to-date, the literal
                                ' 31 and the from and to dates, for drilling into that account's
                                ' value.
                                MyEnterItem.Tag = "clsstk" & ";" & rsMast.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "31" & ";" & ReportFilters(1) & ";" & ReportFilters(2)
                                MastList.Items.Add(MyEnterItem)

                                rsMast.MoveNext()
                            End While
                        End If
                    End If
                End If
            Else
                ' Non-balance-sheet path: same layout, but balances are period movements only,
                ' with openings added only when the report starts on the books-start date.
                If mastcode <> 0 Then
                    If mastcode <> 115 Then
                        ' Only tval is fetched here. Movements before the period are not part of
                        ' this path's balances.
                        sql1 = " select code,name,V12,Mastertype "
                        sql2 = " ,(select sum(V8) from tran2 Where  " & CondtranDate & " " & Cond & " and Mastercode1=master1.Code and trantype=0  ) as tval "
                        sql1 = sql1 & sql2
                        ' Restricting mastertype to 1 and 2 keeps only groups and accounts as
                        ' children, with groups listed first because of the sort on Mastertype.
                        sql1 = sql1 & " from master1 where Mastertype in (2,1) and parentgrp in (" & mastcode & ") order by Mastertype,name "
                        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                        If rsMast.RecordCount > 0 Then
                            While Not rsMast.EOF
                                If StockValuationReport.ReportOptions.reportAbort = True Then
                                    Exit Sub
                                End If
                                PrgressBar.Value = (ProgressCounter / (rsMast.RecordCount)) * 100
                                ProgressCounter += 1
                                TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                If rsMast.Fields("mastertype").Value = 1 Then
                                    ' The subtree query mirrors the balance-sheet one without the
                                    ' prior-period sum, giving OpnVal and TranVal for all accounts
                                    ' under the child group.
                                    sql1 = " select  sum(V12) as OpnVal,sum(tval) as TranVal  from  ( "
                                    sql1 &= " select Code,V12"
                                    sql1 = sql1 & " ,(select sum(V8) from tran2 Where  " & CondtranDate & " " & Cond & " and Mastercode1=master1.Code  and trantype=0  ) as tval "
                                    sql1 &= " from master1 where mastertype=2 and  Parentgrp in (" & Get_All_SubParentCodes(rsMast.Fields("code").Value) & "-1) "
                                    sql1 &= " ) as v  "
                                    rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                    Tbl_Val = 0
                                    If rs2.RecordCount > 0 Then
                                        ' TranVal is taken first. OpnVal is added only when Tmonth
                                        ' is 0, so for a period starting after the books start, a
                                        ' group with only opening values gets 0 and is hidden.
                                        If Not IsDBNull(rs2.Fields("TranVal").Value) Then Tbl_Val = rs2.Fields("TranVal").Value
                                        If Tmonth = 0 Then
                                            If Not IsDBNull(rs2.Fields("OpnVal").Value) Then Tbl_Val = Tbl_Val + (rs2.Fields("OpnVal").Value)
                                        End If
                                    End If
                                    TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                    If Tbl_Val <> 0 Then
                                        TempRow(0) = rsMast.Fields("name").Value
                                        TempRow(1) = "Group"
                                        If Tbl_Val < 0 Then
                                            TempRow(2) = NumberToWords.FormatAmount(Tbl_Val * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (Tbl_Val * -1), 2)
                                        ElseIf Tbl_Val > 0 Then
                                            TempRow(3) = NumberToWords.FormatAmount(Tbl_Val, 2)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (Tbl_Val), 2)
                                        End If
                                        Dim MyEnterItem As ListViewItem
                                        MyEnterItem = New ListViewItem(TempRow)
                                        MyEnterItem.ForeColor = Color.Blue
                                        MyEnterItem.Tag = "OnenterGrpTradingProfitLossbal" & ";" & rsMast.Fields("name").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                                        MastList.Items.Add(MyEnterItem)
                                    End If
                                Else
                                    ' For accounts, the in-period sum comes from rsMast itself, so
                                    ' no extra query is run per row.
                                    Tbl_Val = 0
                                    If Not IsDBNull(rsMast.Fields("tval").Value) Then Tbl_Val = rsMast.Fields("tval").Value
                                    ' Example: tval = 200 and V12 = 50 give 250 when the report
                                    ' starts on the books-start date, and 200 for any later
                                    ' from-date.
                                    If Tmonth = 0 Then
                                        If Not IsDBNull(rsMast.Fields("V12").Value) Then Tbl_Val = Tbl_Val + (rsMast.Fields("V12").Value)
                                    End If
                                    TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                    If Tbl_Val <> 0 Then
                                        TempRow(0) = rsMast.Fields("name").Value
                                        TempRow(1) = "Account"
                                        If Tbl_Val < 0 Then
                                            TempRow(2) = NumberToWords.FormatAmount(Tbl_Val * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (Tbl_Val * -1), 2)
                                        ElseIf Tbl_Val > 0 Then
                                            TempRow(3) = NumberToWords.FormatAmount(Tbl_Val, 2)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (Tbl_Val), 2)
                                        End If
                                        Dim MyEnterItem As ListViewItem
                                        MyEnterItem = New ListViewItem(TempRow)
                                        ' Same monthly-summary tag as on the balance-sheet path,
                                        ' so drilling from an account behaves the same in both
                                        ' reports.
                                        MyEnterItem.Tag = "Monthlysummary" & ";ONE;;" & rsMast.Fields("name").Value & ";" & MyMonth & ";" & titletomonth & ";" & "N" & " "
                                        MastList.Items.Add(MyEnterItem)
                                    End If
                                End If
                                rsMast.MoveNext()
                            End While
                        End If
                    ElseIf mastcode = 115 Then
                        ' With tempcode 13, group 115's accounts are valued from openings and
                        ' earlier stock records instead of the to-date stock value.
                        If tempcode = 13 Then
                            sql1 = " select code,name, "
                            ' The master opening v12 is used only when the financial year start,
                            ' formatted dd-MM-yyyy, equals the books-start date. Otherwise the
                            ' query returns 0 as v12 in its place.
                            If GetFinancialYearFrom() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom, "dd-MM-yyyy") Then
                                sql1 &= "  v12, "
                            Else
                                sql1 &= " 0 as v12, "
                            End If
                            ' TrailTotal is the most recent ClosingStockValuenew amount dated
                            ' strictly before the books-start date, found through top 1 with a
                            ' descending date sort. It is null when no such record exists.
                            sql1 &= "  (select top 1 amount from ClosingStockValuenew  where " & "  dated < " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom, 0, False) & "   "
                            sql1 = sql1 & " and mastercode=master1.code  order by dated desc) as TrailTotal "
                            sql1 = sql1 & " from master1 where Mastertype in (2) and parentgrp in (115) order by  name "
                        Else
                            sql1 = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                        End If
                        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                        If rsMast.RecordCount > 0 Then
                            While Not rsMast.EOF
                                If tempcode = 13 Then
                                    TotalVal = 0
                                    ' The opening value is v12 plus TrailTotal, each counted as 0
                                    ' when null. For example, v12 = 0 and TrailTotal = 4200 give
                                    ' 4200 in the Credit column.
                                    If Not IsDBNull(rsMast.Fields("v12").Value) Then TotalVal = TotalVal + (rsMast.Fields("v12").Value)
                                    If Not IsDBNull(rsMast.Fields("TrailTotal").Value) Then TotalVal = TotalVal + (rsMast.Fields("TrailTotal").Value)
                                    TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                    TempRow(0) = rsMast.Fields("Name").Value
                                    TempRow(1) = "Account"
                                    If TotalVal < 0 Then
                                        TempRow(2) = NumberToWords.FormatAmount(TotalVal * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (TotalVal * -1), 2)
                                    ElseIf TotalVal > 0 Then
                                        TempRow(3) = NumberToWords.FormatAmount(TotalVal, 2)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (TotalVal), 2)
                                    End If
                                    Dim MyEnterItem As ListViewItem
                                    MyEnterItem = New ListViewItem(TempRow)
                                    MyEnterItem.ForeColor = Color.Blue
                                    ' The opening-stock tag ends after the literal 13 and carries
                                    ' no from and to dates, unlike the to-date stock tag.
                                    MyEnterItem.Tag = "clsstk" & ";" & rsMast.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "13" & ";"
                                    MastList.Items.Add(MyEnterItem)
                                Else
                                    ' Any other tempcode lists each account's stock value at the
                                    ' report's to-date, the same way as the balance-sheet
                                    ' group-115 case.
                                    TotalVal = 0
                                    stockval = 0
                                    ' As elsewhere, the lookup is an exact date match. A missing
                                    ' row or a null amount leaves stockval at 0, and the account
                                    ' still gets a row.
                                    sql1 = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & rsMast.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                    rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql1, 1)
                                    If rs1.RecordCount > 0 Then
                                        If Not IsDBNull(rs1.Fields("amount").Value) Then stockval = rs1.Fields("amount").Value
                                    Else
                                        stockval = 0
                                    End If
                                    TotalVal = stockval
                                    TempRow(0) = "" : TempRow(1) = "" : TempRow(2) = "" : TempRow(3) = ""
                                    TempRow(0) = rsMast.Fields("Name").Value
                                    TempRow(1) = "Account"
                                    If TotalVal < 0 Then
                                        TempRow(2) = NumberToWords.FormatAmount(TotalVal * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (TotalVal * -1), 2)
                                    ElseIf TotalVal > 0 Then
                                        TempRow(3) = NumberToWords.FormatAmount(TotalVal, 2)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + (TotalVal), 2)
                                    End If
                                    Dim MyEnterItem As ListViewItem
                                    MyEnterItem = New ListViewItem(TempRow)
                                    MyEnterItem.ForeColor = Color.Blue
                                    ' Same to-date stock tag format as the balance-sheet path, so
                                    ' drilling from either report opens the same view.
                                    MyEnterItem.Tag = "clsstk" & ";" & rsMast.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "31" & ";" & ReportFilters(1) & ";" & ReportFilters(2)
                                    MastList.Items.Add(MyEnterItem)
                                End If
                                rsMast.MoveNext()
                            End While
                        End If
                    End If
                End If
            End If

            ' Reached on every completed build, including when mastcode is 0 or no rows were
            ' found. It sets both flags True and hides the progress bar. DoEvents then lets the UI
            ' repaint before control returns.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
