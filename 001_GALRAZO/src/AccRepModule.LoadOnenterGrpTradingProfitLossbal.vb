' Fills the passed ListView with the children of one account group, in Particular, Type, Debit
' Balance and Credit Balance columns, for a balance-sheet view or a trading/profit-and-loss view
' picked by ReportFilters(4). The group name in ReportFilters(0) becomes a code, and that code
' routes to a branch that queries master1 for the group's children. Each child's balance comes
' from closingAmt, Trialbalance, closingAmtgroupsearch, Trialbalancegroup or the
' ClosingStockValuenew table. Negative balances land in the debit column and
' Throw_Total_Footer(2), the rest in the credit column and Throw_Total_Footer(3), and each added
' row carries a semicolon-separated Tag for the next drill-down. ReportOptions.reportAbort,
' ReportOptions.tmpentercnt and ProgressCounter are state shared with code outside this method.
Imports ADODB
Partial Public Class AccRepModule


    ''' <summary>
    ''' Labels and the footer array are filled in place. ReportFilters is read by index: 0 is the
    ''' group name, 1 and 2 are the from and to dates, 3 is only copied into Tags, 4 selects the
    ''' view, 5 is the zero-row filter in the balance-sheet view, and 6 is an optional flag.
    ''' tempcode changes the footer hint and the stock listing, and Lbl_Header2, Lbl_Header3,
    ''' Lbl_Footer1 and Lbl_Footer4 are handed only to assignheading.
    ''' </summary>
    Public Sub LoadOnenterGrpTradingProfitLossbal(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByVal tempcode As Integer, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' A call that arrives with RefreshReport checked while ReportReload is already True loads
        ' nothing. It raises reportAbort, so a row loop that checks that flag stops at its next
        ' row, then hides the progress bar and lets pending window messages run.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here is what sends the caller's next call, when
            ' RefreshReport is checked, into the cancel branch instead of another load.
            ReportReload = True
            Dim xstartdate As String
            Dim xEnddate As String
            Dim Rrecd As ADODB.Recordset
            Dim Arecd As ADODB.Recordset
            Dim Yrecd As ADODB.Recordset
            ' samoumtopureig decides which Tag layout account rows get and what the last field of
            ' group-row Tags holds.
            Dim samoumtopureig As Boolean = False
            ' ReportFilters may hold fewer than seven entries. Reading index 6 then throws, and
            ' the empty Catch leaves samoumtopureig False, so a short filter list behaves as if
            ' the flag were not "Y".
            Try
                If ReportFilters.Item(6) = "Y" Then
                    samoumtopureig = True
                End If
            Catch ex As Exception
            End Try
            LableHading.Text = "Group Detail"
            ' The list is emptied and its columns removed before assignheading runs and the new
            ' columns are added, so rows and column layout from a previous report cannot mix with
            ' this one.
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            ' assignheading receives the header and footer labels and Throw_Total_Footer before
            ' any amount is added. Whatever it leaves in footer slots 2 and 3 is therefore where
            ' the debit and credit sums start.
            Call assignheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Particular", 350, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit Balance", 250, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 250, HorizontalAlignment.Right)
            ' Details view with gridlines and full-row selection is needed for the four added
            ' columns to show as a grid at all.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' resetList gets the same report key that group-row Tags begin with.
            Call resetList("OnenterGrpTradingProfitLossbal", MastList)
            ' Only slots 0 to 3 are filled, one per column. They are blanked again before each row
            ' so that a value from the previous row cannot carry into a row that sets fewer cells.
            Dim MastItem(10) As String
            Lbl_Header4.Text = "Group Name : " & ReportFilters(0)
            ' The period header uses StrDate when the company date type equals DateFormatTag, and
            ' fixed dd-MM-yyyy text otherwise. Both forms read the same two filter dates.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & StrDate(CDate(ReportFilters(1))) & " To : " & StrDate(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If


            ' xTrailTotal holds the balance of the row being built, and xTrailBal holds one stock
            ' amount read from ClosingStockValuenew.
            Dim xTrailTotal, xTrailBal As Double
            xTrailBal = 0
            Rrecd = New ADODB.Recordset
            Arecd = New ADODB.Recordset
            Yrecd = New ADODB.Recordset
            ' For tempcode 31 the third footer label is overwritten with the F4 hint after
            ' assignheading has set it.
            If tempcode = 31 Then
                Lbl_Footer3.Text = " F4  => Calculate from GP Ratio"
            End If
            Dim OtherField As String
            ' OtherField becomes an "and Vchtype not in (...)" SQL fragment. It always starts with
            ' four codes and then adds 11, 4 and 5: all three at once when
            ' AccountingPureInventoryVch is off, or one by one for each pure-inventory option that
            ' is disabled. For example, with the setting on and only material issue disabled, the
            ' text ends "(27,26,31,36 ,11 ) ".
            OtherField = " and Vchtype not in (27,26,31,36 "

            If AppGlobals.InventorySettings.AccountingPureInventoryVch Then
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                    OtherField += ",11"
                End If
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                    OtherField += ",4"
                End If
                If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                    OtherField += ",5"
                End If
            Else
                OtherField += ",11,4,5"
            End If
            OtherField += " ) "

            Dim xtrafilter1, xTrafilter2 As String
            xtrafilter1 = ""
            xTrafilter2 = ""


            ' xtrafilter1 bounds dated to the report period, inclusive at both ends. xTrafilter2
            ' selects everything strictly before the from date. Both use SqlFormatter date
            ' literals built from the CDate of the filter values.
            xtrafilter1 = " dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            xTrafilter2 = " dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " "


            xstartdate = ""
            xEnddate = ""

            ' xstartdate and xEnddate keep the raw filter values. They are converted with CDate
            ' where balances are computed, and written unchanged into Rep5026 Tags.
            xstartdate = ReportFilters(1)
            xEnddate = ReportFilters(2)


            ' The group name is resolved to a code. When the result is 0, no branch below builds
            ' rows, and the method goes straight to the footer totals and cleanup.
            Dim mcode As Long = AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(0)), 1, 0)
            Dim openStartDay As Integer = 0
            ' openStartDay counts whole days from Comp_BooksFrom to the report from date, so a
            ' period that starts 14 days after the books start gives 14.
            openStartDay = DateDiff(DateInterval.Day, ReportOptions.Comp_BooksFrom, CDate(ReportFilters(1)))
            Dim FromDate, EndDate As Object
            Dim SpecialCaption, xgrpWithParentName As String
            ' FromDate and EndDate feed only the Monthlysummary Tags. With the DateFormatTag date
            ' type they are short date texts; otherwise they are month names from MonthName, so in
            ' that case the Tag carries months rather than days.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                FromDate = ShortDateText(ConvDate(ReportFilters(1)))
                EndDate = ShortDateText(ConvDate(ReportFilters(2)))
            Else
                FromDate = MonthName(Month(CDate(ReportFilters.Item(1))))
                EndDate = MonthName(Month(CDate(ReportFilters.Item(2))))
            End If
            Dim trailBalance, trailTotal As Double
            Dim FieldCode As Object
            Dim ClosingStock As String
            Dim openTrailTOtal, openTrailBalance As Double
            trailTotal = 0
            trailBalance = 0
            openTrailTOtal = 0
            openTrailBalance = 0
            Dim xAddIt As Boolean = True

            ' tempcode 3 and 4 choose a v6 condition text, while 31, 13 and 111 only set the
            ' ClosingStock caption. Any other code leaves FieldCode empty.
            If IsDBNull(tempcode) Then
                FieldCode = ""
            Else
                If tempcode = 3 Then
                    FieldCode = " v6 = 1 and "
                ElseIf tempcode = 4 Then
                    FieldCode = " v6 = 2 and "
                ElseIf tempcode = 31 Then
                    ClosingStock = "Closing Stock"
                ElseIf tempcode = 13 Then
                    ClosingStock = "Opening Stock"
                ElseIf tempcode = 111 Then
                    ClosingStock = "Profit adjusted"
                Else
                    FieldCode = ""
                End If
            End If


            xTrailTotal = 0
            ' ProgressCounter starts at 1 so the first row already shows progress: with four rows
            ' the bar reads 25, 50, 75 and 100. reportAbort is cleared here so that only a cancel
            ' raised after this point stops the loops.
            ProgressCounter = 1
            ReportOptions.reportAbort = False

            Dim xaddItem As Boolean = True
            Dim str As String

            ' OpeningProfitAdjusted totals v8 of tran2 lines on mastercode1 2 that belong to
            ' vouchers whose tran1.ExternalVchId is 'ProfitLossAdjust'. It is added later only to
            ' the account with code 1530, and only in the balance-sheet view.
            Dim OpeningProfitAdjusted As Double = 0
            str = ""
            str += "select sum(v8) as m from tran2 "
            str += " where vchcode in (select vchcode from tran1 where ExternalVchId = 'ProfitLossAdjust')"
            ' The lower date bound is Comp_BooksFrom_Roman, not the report from date, so
            ' adjustments from the start of the books up to the report end date all count.
            str += " and mastercode1=2 and dated>=" & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated<=" & SqlFormatter.FormatDateLiteral(CDate(xEnddate), 0, False) & ""

            Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
            ' The sum query yields a single row. A NULL sum, which occurs when no matching lines
            ' exist, leaves the adjustment at 0.
            If Rrecd.RecordCount > 0 Then
                While Rrecd.EOF = False
                    If Not IsDBNull(Rrecd.Fields("m").Value) Then
                        OpeningProfitAdjusted = Rrecd.Fields("m").Value
                    End If
                    Rrecd.MoveNext()
                End While
            End If
            ' Closing here matters when mcode is 0: no branch reopens Rrecd, so the open-state
            ' check before the footer step finds it closed and skips it.
            Rrecd.Close()


            ' ReportFilters(4) equal to "BalanceSheet" selects the balance-sheet view. There,
            ' ReportFilters(5) "N" hides zero rows, and otherwise zero balances show as 0 under
            ' credit. Any other value selects the view where, for groups other than 115, rows are
            ' added only for non-zero balances.
            If ReportFilters.Item(4) = "BalanceSheet" Then


                If mcode <> 0 Then


                    ' Codes 115 and 122 to 127 have their own handling further down. Every other
                    ' group goes through the generic child listing here.
                    If mcode <> 115 And mcode <> 122 And mcode <> 123 And mcode <> 124 And mcode <> 125 And mcode <> 126 And mcode <> 127 Then


                        ' Children are groups and accounts (mastertype 1 and 2) whose parentgrp is
                        ' mcode. vchcount counts an account's tran2 lines with trantype 0 or 1000
                        ' and is fixed at 1 for groups, so a group always passes the activity
                        ' filter. An account needs at least one such line or a non-zero v12. vv16
                        ' takes master2.v16 when it is 1 or 0 and 0 otherwise, so only children
                        ' with v16 equal to 1 are dropped. Ordering puts groups before accounts,
                        ' each sorted by name.
                        str = " select code,name,mastertype,v55,vchcount, v12 ,vv16 from( select m1.code,name,m1.mastertype,m1.v55,"
                        str += " iif(m1.mastertype = 2,(select count(vchcode) from tran2 where mastercode1 = m1.code and trantype in (0,1000) ),1) as vchcount,iif(m2.v16  in (1,0),m2.v16,0) as vv16 ,m1.v12  "
                        str += " from master1 as m1  left join master2  as m2 on m2.code = m1.code"
                        str += " where  m1.Mastertype in (2,1) and parentgrp in (" & mcode & ") )as rpt  where (vchcount > 0 or v12 <> 0 ) and vv16 = 0  group by code,name,MasterType,v55,vchcount,v12,vv16  order by mastertype,name "
                        Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                        ' An empty result skips the loop, leaving the list empty and the footer
                        ' totals as assignheading left them.
                        If Rrecd.RecordCount > 0 Then
                            ' BeginUpdate suspends repainting while rows are added. Both the
                            ' normal end of the loop and the abort exit call EndUpdate.
                            MastList.BeginUpdate()
                            While Not Rrecd.EOF

                                ' Checked once per row. When reportAbort has been raised, the
                                ' partly filled list is kept, the recordset is closed and the
                                ' method returns without computing footer totals or hiding the
                                ' progress bar.
                                If ReportOptions.reportAbort = True Then
                                    MastList.EndUpdate()
                                    Rrecd.Close()
                                    Exit Sub
                                Else
                                    ' Progress is the number of rows reached so far as a
                                    ' percentage of RecordCount, so it never passes 100 within one
                                    ' loop.
                                    PrgressBar.Value = (ProgressCounter / Rrecd.RecordCount) * 100
                                    ProgressCounter = ProgressCounter + 1
                                End If
                                MastItem.SetValue("", 0)
                                MastItem.SetValue("", 1)
                                MastItem.SetValue("", 2)
                                MastItem.SetValue("", 3)

                                ' mastertype 1 rows are shown with type "Group" and a blue row
                                ' whose Tag begins with this report's key. Other rows are shown as
                                ' "Account".
                                If Rrecd.Fields("mastertype").Value = 1 Then
                                    ' A child group with code 115 is totalled from
                                    ' ClosingStockValuenew rather than from a trial balance. Each
                                    ' account under 115 contributes its amount stored exactly at
                                    ' the report end date, or 0 when there is none, so amounts of
                                    ' 1200 and -200 give a group total of 1000.
                                    If Rrecd.Fields("code").Value = 115 Then
                                        str = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                                        Yrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)

                                        ' Both totals are reset before the inner loop because
                                        ' xTrailTotal still holds the previous child's balance.
                                        xTrailTotal = 0
                                        xTrailBal = 0
                                        If Yrecd.RecordCount > 0 Then

                                            While Not Yrecd.EOF
                                                xTrailBal = 0
                                                ' Only an exact match on the end date counts; an
                                                ' amount stored for any earlier date is not picked
                                                ' up by this query.
                                                str = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & Yrecd.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                                Arecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                                                If Arecd.RecordCount > 0 Then
                                                    If Not IsDBNull(Arecd.Fields("amount").Value) Then
                                                        xTrailBal = Arecd.Fields("amount").Value

                                                    End If
                                                Else
                                                    xTrailBal = 0
                                                End If
                                                Arecd.Close()

                                                ' The group total accumulates across accounts, while
                                                ' xTrailBal is reset per account, so an account with
                                                ' no stored amount adds 0.
                                                xTrailTotal += xTrailBal
                                                Yrecd.MoveNext()
                                            End While

                                        End If
                                        Yrecd.Close()

                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)

                                        ' The total is replaced by its FormatAmount result at
                                        ' CurrencyDecimalPlace before the zero test and sign
                                        ' checks. Those decisions therefore use the formatted
                                        ' amount, not the raw sum.
                                        xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)


                                        xaddItem = True

                                        ' With ReportFilters(5) equal to "N", a zero total
                                        ' suppresses the row. Any other value keeps zero rows,
                                        ' which fall into the credit column because the next test
                                        ' sends values of 0 or more there.
                                        If ReportFilters.Item(5) = "N" Then
                                            If xTrailTotal = 0 Then
                                                xaddItem = False
                                            End If
                                        End If

                                        If xaddItem = True Then
                                            MastItem.SetValue(Rrecd.Fields("Name").Value, 0)
                                            MastItem.SetValue("Group", 1)

                                            ' Negative balances are shown as positive numbers
                                            ' under Debit Balance, and non-negative ones under
                                            ' Credit Balance. A total of -350 shows 350 under
                                            ' debit and adds 350 to Throw_Total_Footer(2).
                                            If xTrailTotal < 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                ' The footer slots are strings. A blank slot is set
                                                ' to 0 first because adding a number to an empty
                                                ' string fails the conversion to Double.
                                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                    Throw_Total_Footer(2) = 0
                                                End If
                                                ' The running debit total is stored back as
                                                ' formatted text at CurrencyDecimalPlace and read
                                                ' again as a number on the next addition.
                                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ElseIf xTrailTotal >= 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                    Throw_Total_Footer(3) = 0
                                                End If
                                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            ' The Tag lists the report key, the child's name and
                                            ' ReportFilters 1 to 5 in order, then "N" or
                                            ' ReportFilters(6). This mirrors the filter list's
                                            ' order, with the child name in the place of the group
                                            ' name.
                                            Dim eachItemRow1 As New ListViewItem(MastItem)
                                            eachItemRow1.ForeColor = Color.Blue
                                            eachItemRow1.Tag = "OnenterGrpTradingProfitLossbal" & ";" & _
                                                                       Rrecd.Fields("name").Value & ";" & _
                                                                       ReportFilters(1) & ";" & _
                                                                       ReportFilters(2) & ";" & _
                                                                       ReportFilters.Item(3) & ";" & _
                                                                       ReportFilters.Item(4) & ";" & _
                                                                       ReportFilters.Item(5) & ";"
                                            ' The trailing flag is "N" unless ReportFilters(6) was
                                            ' "Y", in which case that value is copied through.
                                            If samoumtopureig = False Then
                                                eachItemRow1.Tag &= "N" & ";"
                                            Else
                                                eachItemRow1.Tag &= ReportFilters(6) & ";"
                                            End If

                                            MastList.Items.Add(eachItemRow1)
                                        End If
                                    Else

                                        xTrailTotal = 0

                                        ' For other child groups, v55 decides the source. The
                                        ' value 109 uses closingAmt over the whole report period;
                                        ' anything else uses Trialbalance up to the end date only,
                                        ' so balances from before the from date are included.
                                        If Rrecd.Fields("v55").Value = 109 Then
                                            xTrailTotal = closingAmt(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                        Else
                                            xTrailTotal = Trialbalance(Rrecd.Fields("code").Value, CDate(xEnddate))
                                        End If

                                        xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)

                                        xaddItem = True

                                        ' The same ReportFilters(5) zero-row rule as for the
                                        ' code-115 group applies to every other child group.
                                        If ReportFilters.Item(5) = "N" Then
                                            If xTrailTotal = 0 Then
                                                xaddItem = False
                                            End If
                                        End If

                                        If xaddItem = True Then
                                            MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                            MastItem.SetValue("Group", 1)

                                            If xTrailTotal < 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                    Throw_Total_Footer(2) = 0
                                                End If
                                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ElseIf xTrailTotal >= 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                    Throw_Total_Footer(3) = 0
                                                End If
                                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            ' A new ListViewItem is built from the four-slot array
                                            ' for each row, so changing MastItem later does not
                                            ' alter rows already added.
                                            Dim eachItemRow1 As New ListViewItem(MastItem)
                                            eachItemRow1.ForeColor = Color.Blue
                                            eachItemRow1.Tag = "OnenterGrpTradingProfitLossbal" & ";" & _
                                                                       Rrecd.Fields("name").Value & ";" & _
                                                                       ReportFilters(1) & ";" & _
                                                                       ReportFilters(2) & ";" & _
                                                                       ReportFilters.Item(3) & ";" & _
                                                                       ReportFilters.Item(4) & ";" & _
                                                                       ReportFilters.Item(5) & ";"
                                            If samoumtopureig = False Then
                                                eachItemRow1.Tag &= "N" & ";"
                                            Else
                                                eachItemRow1.Tag &= ReportFilters(6) & ";"
                                            End If
                                            MastList.Items.Add(eachItemRow1)
                                        End If
                                    End If
                                Else
                                    ' Accounts use the other pair of routines:
                                    ' closingAmtgroupsearch over the period when v55 is 109,
                                    ' otherwise Trialbalancegroup up to the end date.
                                    xTrailTotal = 0

                                    If Rrecd.Fields("v55").Value = 109 Then
                                        xTrailTotal = closingAmtgroupsearch(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                    Else
                                        xTrailTotal = Trialbalancegroup(Rrecd.Fields("code").Value, CDate(xEnddate))
                                        ' The account with code 1530 also receives
                                        ' OpeningProfitAdjusted. A trial balance of -5000 with
                                        ' 1200 adjusted becomes -3800 and shows 3800 as debit.
                                        ' This happens only on the non-109 path.
                                        If Rrecd.Fields("code").Value = 1530 Then
                                            xTrailTotal += OpeningProfitAdjusted
                                        End If
                                    End If

                                    xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    MastItem.SetValue("", 0)
                                    MastItem.SetValue("", 1)
                                    MastItem.SetValue("", 2)
                                    MastItem.SetValue("", 3)

                                    xaddItem = True

                                    ' Accounts follow the same zero-row rule as groups: hidden
                                    ' only when ReportFilters(5) is "N" and the formatted balance
                                    ' is 0.
                                    If ReportFilters.Item(5) = "N" Then
                                        If xTrailTotal = 0 Then
                                            xaddItem = False
                                        End If
                                    End If

                                    If xaddItem = True Then
                                        MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                        MastItem.SetValue("Account", 1)

                                        If xTrailTotal < 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                Throw_Total_Footer(2) = 0
                                            End If
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf xTrailTotal >= 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                Throw_Total_Footer(3) = 0
                                            End If
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        ' Account rows keep the default colour, unlike group and
                                        ' stock rows, which are set to blue.
                                        Dim eachItemRow1 As New ListViewItem(MastItem)
                                        ' Account Tags take one of two layouts. With
                                        ' samoumtopureig False, a Monthlysummary Tag carries the
                                        ' name and the FromDate and EndDate texts. Otherwise a
                                        ' Rep5026 Tag carries the raw start and end filters
                                        ' followed by a fixed run of option fields.
                                        If samoumtopureig = False Then
                                            eachItemRow1.Tag = "Monthlysummary;ONE;;" & _
                                                                   Rrecd.Fields("name").Value & ";" & _
                                                                   FromDate & ";" & _
                                                                   EndDate & ";" & _
                                                                   "N" & ";"
                                        Else
                                            eachItemRow1.Tag = "Rep5026" & ";" & _
                                                                  Rrecd.Fields("name").Value & ";" & _
                                                                  xstartdate & ";" & _
                                                                  xEnddate & ";Name;" & _
                                                                  "Single Account (Auto);" & _
                                                                  "N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                                        End If

                                        MastList.Items.Add(eachItemRow1)
                                    End If
                                End If
                                ' MoveNext follows both the group and account branches, so every
                                ' row advances the cursor whether it was added or suppressed.
                                Rrecd.MoveNext()
                            End While
                            MastList.EndUpdate()
                        End If

                    Else

                        ' For the group with code 115 itself, each account beneath it is listed
                        ' with its ClosingStockValuenew amount at the exact end date. This path
                        ' has no abort check, no progress update and no zero filter, so every
                        ' account appears, with zero amounts shown as 0 under credit.
                        If mcode = 115 Then
                            str = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                            Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)

                            xTrailTotal = 0
                            xTrailBal = 0
                            If Rrecd.RecordCount > 0 Then
                                MastList.BeginUpdate()
                                While Not Rrecd.EOF
                                    ' Both the running total and the stock amount are reset per
                                    ' account, so each row shows only its own stored amount, not a
                                    ' running sum.
                                    xTrailTotal = 0
                                    xTrailBal = 0
                                    str = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & Rrecd.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                    Arecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                                    If Arecd.RecordCount > 0 Then
                                        If Not IsDBNull(Arecd.Fields("amount").Value) Then
                                            xTrailBal = Arecd.Fields("amount").Value

                                        End If
                                    Else
                                        xTrailBal = 0
                                    End If
                                    Arecd.Close()
                                    xTrailTotal = xTrailBal

                                    MastItem.SetValue("", 0)
                                    MastItem.SetValue("", 1)
                                    MastItem.SetValue("", 2)
                                    MastItem.SetValue("", 3)

                                    xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)


                                    xaddItem = True


                                    If xaddItem = True Then
                                        MastItem.SetValue(Rrecd.Fields("Name").Value, 0)
                                        MastItem.SetValue("Account", 1)

                                        If xTrailTotal < 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                Throw_Total_Footer(2) = 0
                                            End If
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf xTrailTotal >= 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                Throw_Total_Footer(3) = 0
                                            End If
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        Dim eachItemRow1 As New ListViewItem(MastItem)
                                        eachItemRow1.ForeColor = Color.Blue
                                        ' Stock rows carry a "clsstk" Tag of account code, end
                                        ' date, the code 31, start date and end date, with no
                                        ' trailing semicolon.
                                        eachItemRow1.Tag = "clsstk" & ";" & Rrecd.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "31" & ";" & ReportFilters(1) & ";" & ReportFilters(2)
                                        MastList.Items.Add(eachItemRow1)
                                    End If
                                    Rrecd.MoveNext()
                                End While
                                MastList.EndUpdate()
                            End If
                        Else
                            ' Codes 122 to 127 use a child query without the master2 join, so v16
                            ' does not filter children here. Rows are otherwise handled like the
                            ' generic balance-sheet branch, except that the code 1530 adjustment
                            ' is not applied.
                            If (mcode = 122 Or mcode = 123 Or mcode = 124 Or mcode = 125 Or mcode = 126 Or mcode = 127) Then


                                ' The same activity filter as the generic query applies: groups
                                ' always pass, and accounts need a tran2 line with trantype 0 or
                                ' 1000 or a non-zero v12.
                                str = "select code,name,mastertype,v55,vchcount, v12  from( select code,name,mastertype,v55,iif(mastertype = 2,(select count(vchcode) from tran2 where mastercode1 = master1.code and trantype in (0,1000) ),1) as vchcount,v12 "
                                str += "  from master1 where  Mastertype in (2,1) and parentgrp in (" & mcode & ") )as rpt  where (vchcount > 0 or v12 <> 0 ) group by code,name,MasterType,v55,vchcount,v12  order by mastertype,name "

                                Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                                If Rrecd.RecordCount > 0 Then
                                    MastList.BeginUpdate()
                                    While Not Rrecd.EOF
                                        ' Same per-row abort check: an abort leaves the rows added
                                        ' so far and skips the footer step.
                                        If ReportOptions.reportAbort = True Then
                                            MastList.EndUpdate()
                                            Rrecd.Close()
                                            Exit Sub
                                        Else
                                            PrgressBar.Value = (ProgressCounter / Rrecd.RecordCount) * 100
                                            ProgressCounter = ProgressCounter + 1
                                        End If
                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)

                                        If Rrecd.Fields("mastertype").Value = 1 Then
                                            xTrailTotal = 0

                                            ' Child groups again choose closingAmt for v55 109 and
                                            ' Trialbalance otherwise.
                                            If Rrecd.Fields("v55").Value = 109 Then
                                                xTrailTotal = closingAmt(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                            Else
                                                xTrailTotal = Trialbalance(Rrecd.Fields("code").Value, CDate(xEnddate))
                                            End If

                                            xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            MastItem.SetValue("", 0)
                                            MastItem.SetValue("", 1)
                                            MastItem.SetValue("", 2)
                                            MastItem.SetValue("", 3)

                                            xaddItem = True

                                            ' ReportFilters(5) "N" hides zero group balances here
                                            ' as in the generic branch.
                                            If ReportFilters.Item(5) = "N" Then
                                                If xTrailTotal = 0 Then
                                                    xaddItem = False
                                                End If
                                            End If

                                            If xaddItem = True Then
                                                MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                                MastItem.SetValue("Group", 1)

                                                If xTrailTotal < 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                        Throw_Total_Footer(2) = 0
                                                    End If
                                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                ElseIf xTrailTotal >= 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                        Throw_Total_Footer(3) = 0
                                                    End If
                                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Dim eachItemRow1 As New ListViewItem(MastItem)
                                                eachItemRow1.ForeColor = Color.Blue
                                                eachItemRow1.Tag = "OnenterGrpTradingProfitLossbal" & ";" & _
                                                                           Rrecd.Fields("name").Value & ";" & _
                                                                           ReportFilters(1) & ";" & _
                                                                           ReportFilters(2) & ";" & _
                                                                           ReportFilters.Item(3) & ";" & _
                                                                           ReportFilters.Item(4) & ";" & _
                                                                           ReportFilters.Item(5) & ";"
                                                If samoumtopureig = False Then
                                                    eachItemRow1.Tag &= "N" & ";"
                                                Else
                                                    eachItemRow1.Tag &= ReportFilters(6) & ";"
                                                End If
                                                MastList.Items.Add(eachItemRow1)
                                            End If

                                        Else
                                            xTrailTotal = 0

                                            ' Accounts under these codes use closingAmtgroupsearch
                                            ' or Trialbalancegroup, with no OpeningProfitAdjusted
                                            ' added for any code.
                                            If Rrecd.Fields("v55").Value = 109 Then
                                                xTrailTotal = closingAmtgroupsearch(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                            Else
                                                xTrailTotal = Trialbalancegroup(Rrecd.Fields("code").Value, CDate(xEnddate))
                                            End If

                                            xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            MastItem.SetValue("", 0)
                                            MastItem.SetValue("", 1)
                                            MastItem.SetValue("", 2)
                                            MastItem.SetValue("", 3)

                                            xaddItem = True

                                            If ReportFilters.Item(5) = "N" Then
                                                If xTrailTotal = 0 Then
                                                    xaddItem = False
                                                End If
                                            End If

                                            If xaddItem = True Then
                                                MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                                MastItem.SetValue("Account", 1)

                                                If xTrailTotal < 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                        Throw_Total_Footer(2) = 0
                                                    End If
                                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                ElseIf xTrailTotal >= 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                        Throw_Total_Footer(3) = 0
                                                    End If
                                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Dim eachItemRow1 As New ListViewItem(MastItem)
                                                ' The account Tag layout again depends on
                                                ' samoumtopureig, matching the generic branch field
                                                ' for field.
                                                If samoumtopureig = False Then
                                                    eachItemRow1.Tag = "Monthlysummary;ONE;;" & _
                                                                           Rrecd.Fields("name").Value & ";" & _
                                                                           FromDate & ";" & _
                                                                           EndDate & ";" & _
                                                                           "N" & ";"
                                                Else
                                                    eachItemRow1.Tag = "Rep5026" & ";" & _
                                                                          Rrecd.Fields("name").Value & ";" & _
                                                                          xstartdate & ";" & _
                                                                          xEnddate & ";Name;" & _
                                                                          "Single Account (Auto);" & _
                                                                          "N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                                                End If

                                                MastList.Items.Add(eachItemRow1)
                                            End If
                                        End If
                                        Rrecd.MoveNext()
                                    End While
                                    ' EndUpdate repaints the list once after all rows are in.
                                    MastList.EndUpdate()
                                End If

                            End If
                        End If
                    End If

                End If
            Else
                ' In the trading/profit-and-loss view, the generic and 122–127 branches use
                ' identical child queries without the master2 join. A row is added only when its
                ' formatted balance is not zero, whatever ReportFilters(5) holds.
                If mcode <> 0 Then
                    If mcode <> 115 And mcode <> 122 And mcode <> 123 And mcode <> 124 And mcode <> 125 And mcode <> 126 And mcode <> 127 Then


                        str = "select code,name,mastertype,v55,vchcount, v12  from( select code,name,mastertype,v55,iif(mastertype = 2,(select count(vchcode) from tran2 where mastercode1 = master1.code and trantype in (0,1000) ),1) as vchcount,v12 "
                        str += "  from master1 where  Mastertype in (2,1) and parentgrp in (" & mcode & ") )as rpt  where (vchcount > 0 or v12 <> 0 ) group by code,name,MasterType,v55,vchcount,v12  order by mastertype,name "
                        Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                        If Rrecd.RecordCount > 0 Then
                            MastList.BeginUpdate()
                            ' The abort check and progress update work as in the balance-sheet
                            ' view.
                            While Not Rrecd.EOF
                                If ReportOptions.reportAbort = True Then
                                    MastList.EndUpdate()
                                    Rrecd.Close()
                                    Exit Sub
                                Else
                                    PrgressBar.Value = (ProgressCounter / Rrecd.RecordCount) * 100
                                    ProgressCounter = ProgressCounter + 1
                                End If
                                MastItem.SetValue("", 0)
                                MastItem.SetValue("", 1)
                                MastItem.SetValue("", 2)
                                MastItem.SetValue("", 3)

                                If Rrecd.Fields("mastertype").Value = 1 Then
                                    xTrailTotal = 0

                                    ' Child groups choose closingAmt for v55 109 and Trialbalance
                                    ' up to the end date otherwise.
                                    If Rrecd.Fields("v55").Value = 109 Then
                                        xTrailTotal = closingAmt(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                    Else
                                        xTrailTotal = Trialbalance(Rrecd.Fields("code").Value, CDate(xEnddate))
                                    End If

                                    xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    MastItem.SetValue("", 0)
                                    MastItem.SetValue("", 1)
                                    MastItem.SetValue("", 2)
                                    MastItem.SetValue("", 3)

                                    ' The non-zero test takes the place of the ReportFilters(5)
                                    ' check, so zero balances never produce a row here. Positive
                                    ' values go to credit and negative ones to debit.
                                    If xTrailTotal <> 0 Then
                                        MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                        MastItem.SetValue("Group", 1)

                                        If xTrailTotal < 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                Throw_Total_Footer(2) = 0
                                            End If
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf xTrailTotal > 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                Throw_Total_Footer(3) = 0
                                            End If
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        Dim eachItemRow1 As New ListViewItem(MastItem)
                                        eachItemRow1.ForeColor = Color.Blue
                                        ' The group Tag repeats ReportFilters 1 to 5, so
                                        ' ReportFilters(4) stays non-balance-sheet in the Tag and
                                        ' the next level keeps this view.
                                        eachItemRow1.Tag = "OnenterGrpTradingProfitLossbal" & ";" & _
                                                                   Rrecd.Fields("name").Value & ";" & _
                                                                   ReportFilters(1) & ";" & _
                                                                   ReportFilters(2) & ";" & _
                                                                   ReportFilters.Item(3) & ";" & _
                                                                   ReportFilters.Item(4) & ";" & _
                                                                   ReportFilters.Item(5) & ";"
                                        If samoumtopureig = False Then
                                            eachItemRow1.Tag &= "N" & ";"
                                        Else
                                            eachItemRow1.Tag &= ReportFilters(6) & ";"
                                        End If
                                        MastList.Items.Add(eachItemRow1)
                                    End If

                                Else
                                    xTrailTotal = 0

                                    ' Accounts choose closingAmtgroupsearch for v55 109 and
                                    ' Trialbalancegroup otherwise, with no 1530 adjustment in this
                                    ' view.
                                    If Rrecd.Fields("v55").Value = 109 Then
                                        xTrailTotal = closingAmtgroupsearch(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                    Else
                                        xTrailTotal = Trialbalancegroup(Rrecd.Fields("code").Value, CDate(xEnddate))
                                    End If

                                    xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    MastItem.SetValue("", 0)
                                    MastItem.SetValue("", 1)
                                    MastItem.SetValue("", 2)
                                    MastItem.SetValue("", 3)

                                    ' As with groups, an account with a formatted balance of 0 is
                                    ' left out entirely.
                                    If xTrailTotal <> 0 Then
                                        MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                        MastItem.SetValue("Account", 1)

                                        If xTrailTotal < 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                Throw_Total_Footer(2) = 0
                                            End If
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf xTrailTotal > 0 Then
                                            MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                Throw_Total_Footer(3) = 0
                                            End If
                                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        Dim eachItemRow1 As New ListViewItem(MastItem)
                                        ' The same two account Tag layouts as in the balance-sheet
                                        ' view.
                                        If samoumtopureig = False Then
                                            eachItemRow1.Tag = "Monthlysummary;ONE;;" & _
                                                                   Rrecd.Fields("name").Value & ";" & _
                                                                   FromDate & ";" & _
                                                                   EndDate & ";" & _
                                                                   "N" & ";"
                                        Else
                                            eachItemRow1.Tag = "Rep5026" & ";" & _
                                                                  Rrecd.Fields("name").Value & ";" & _
                                                                  xstartdate & ";" & _
                                                                  xEnddate & ";Name;" & _
                                                                  "Single Account (Auto);" & _
                                                                  "N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                                        End If

                                        MastList.Items.Add(eachItemRow1)
                                    End If
                                End If
                                Rrecd.MoveNext()
                            End While
                            MastList.EndUpdate()
                        End If

                    Else

                        ' For code 115 in this view, tempcode 13 lists opening amounts, and any
                        ' other tempcode lists amounts at the report end date.
                        If mcode = 115 Then

                            If tempcode = 13 Then
                                ' With tempcode 13, each account's TrailTotal is the most recent
                                ' ClosingStockValuenew amount dated before Comp_BooksFrom, found
                                ' with a correlated top 1 ordered by dated descending. v12 is the
                                ' constant 0, so the row shows that amount alone.
                                str = " select code,name, "

                                str += " 0 as v12, "

                                str += "  (select top 1 amount from ClosingStockValuenew  where "
                                str += "  dated < " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom, 0, False) & "   "
                                str += " and mastercode=master1.code  order by dated desc) as TrailTotal "
                                str += " from master1 where Mastertype in (2) and parentgrp in (115) order by  name "
                            Else
                                str = " select code,name from master1 where Mastertype in (2) and parentgrp in (115) order by name "
                            End If
                            Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)

                            If Rrecd.RecordCount > 0 Then
                                MastList.BeginUpdate()
                                While Not Rrecd.EOF
                                    If tempcode = 13 Then
                                        xTrailTotal = 0
                                        xTrailTotal += (Rrecd.Fields("v12").Value)
                                        ' TrailTotal is NULL when no amount exists before the
                                        ' books start. The IsDBNull check then leaves the total at
                                        ' 0, and the row is still added, with both amount columns
                                        ' blank because the tests below fill a column only for
                                        ' non-zero values.
                                        If Not IsDBNull(Rrecd.Fields("TrailTotal").Value) Then
                                            xTrailTotal += Rrecd.Fields("TrailTotal").Value
                                        End If

                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)
                                        xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        xaddItem = True
                                        If xaddItem = True Then
                                            MastItem.SetValue(Rrecd.Fields("Name").Value, 0)
                                            MastItem.SetValue("Account", 1)

                                            ' A negative opening amount of -800 shows 800 under
                                            ' debit and raises Throw_Total_Footer(2) by 800; a
                                            ' positive one goes to credit.
                                            If xTrailTotal < 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                    Throw_Total_Footer(2) = 0
                                                End If
                                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ElseIf xTrailTotal > 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                    Throw_Total_Footer(3) = 0
                                                End If
                                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            Dim eachItemRow1 As New ListViewItem(MastItem)

                                            eachItemRow1.ForeColor = Color.Blue
                                            ' The opening-stock Tag carries the code 13 and, as
                                            ' its start date, the day before ReportFilters(1),
                                            ' computed with DateAdd. The end date stays
                                            ' ReportFilters(2).
                                            eachItemRow1.Tag = "clsstk" & ";" & Rrecd.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "13" & ";" & DateAdd(DateInterval.Day, -1, CDate(ReportFilters(1))) & ";" & ReportFilters(2)
                                            MastList.Items.Add(eachItemRow1)
                                        End If
                                    Else

                                        ' Other tempcodes read the amount at the exact end date,
                                        ' as in the balance-sheet stock listing. Here, though, a
                                        ' zero amount leaves both amount columns blank because
                                        ' only values above 0 fill the credit column.
                                        xTrailTotal = 0
                                        xTrailBal = 0

                                        str = "select amount,mastercode from ClosingStockValuenew where    mastercode=" & Rrecd.Fields("Code").Value & " and  Dated = " & SqlFormatter.FormatDateLiteral(ReportFilters(2), 0, False) & " "
                                        Arecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                                        If Arecd.RecordCount > 0 Then
                                            If Not IsDBNull(Arecd.Fields("amount").Value) Then
                                                xTrailBal = Arecd.Fields("amount").Value

                                            End If
                                        Else
                                            xTrailBal = 0
                                        End If
                                        Arecd.Close()
                                        xTrailTotal = xTrailBal

                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)

                                        xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)


                                        xaddItem = True


                                        If xaddItem = True Then
                                            MastItem.SetValue(Rrecd.Fields("Name").Value, 0)
                                            MastItem.SetValue("Account", 1)

                                            If xTrailTotal < 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                    Throw_Total_Footer(2) = 0
                                                End If
                                                Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            ElseIf xTrailTotal > 0 Then
                                                MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                    Throw_Total_Footer(3) = 0
                                                End If
                                                Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If

                                            Dim eachItemRow1 As New ListViewItem(MastItem)
                                            eachItemRow1.ForeColor = Color.Blue
                                            ' The end-date stock Tag uses the code 31 and the
                                            ' unchanged from date, unlike the opening-stock Tag.
                                            eachItemRow1.Tag = "clsstk" & ";" & Rrecd.Fields("Code").Value & ";" & ReportFilters(2) & ";" & "31" & ";" & ReportFilters(1) & ";" & ReportFilters(2)
                                            MastList.Items.Add(eachItemRow1)
                                        End If
                                    End If


                                    ' The cursor advances after either tempcode path, so each
                                    ' account under 115 is visited exactly once.
                                    Rrecd.MoveNext()
                                End While
                                MastList.EndUpdate()
                            End If

                        Else
                            ' Codes 122 to 127 in this view use the same query and non-zero rule
                            ' as the generic trading branch.
                            If (mcode = 122 Or mcode = 123 Or mcode = 124 Or mcode = 125 Or mcode = 126 Or mcode = 127) Then


                                str = "select code,name,mastertype,v55,vchcount, v12  from( select code,name,mastertype,v55,iif(mastertype = 2,(select count(vchcode) from tran2 where mastercode1 = master1.code and trantype in (0,1000) ),1) as vchcount,v12 "
                                str += "  from master1 where  Mastertype in (2,1) and parentgrp in (" & mcode & ") )as rpt  where (vchcount > 0 or v12 <> 0 ) group by code,name,MasterType,v55,vchcount,v12  order by mastertype,name "

                                Rrecd = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
                                If Rrecd.RecordCount > 0 Then
                                    MastList.BeginUpdate()
                                    While Not Rrecd.EOF
                                        If ReportOptions.reportAbort = True Then
                                            MastList.EndUpdate()
                                            Rrecd.Close()
                                            Exit Sub
                                        Else
                                            PrgressBar.Value = (ProgressCounter / Rrecd.RecordCount) * 100
                                            ProgressCounter = ProgressCounter + 1
                                        End If
                                        MastItem.SetValue("", 0)
                                        MastItem.SetValue("", 1)
                                        MastItem.SetValue("", 2)
                                        MastItem.SetValue("", 3)

                                        If Rrecd.Fields("mastertype").Value = 1 Then
                                            xTrailTotal = 0

                                            ' Group balance source again follows v55: closingAmt
                                            ' for 109, Trialbalance otherwise.
                                            If Rrecd.Fields("v55").Value = 109 Then
                                                xTrailTotal = closingAmt(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                            Else
                                                xTrailTotal = Trialbalance(Rrecd.Fields("code").Value, CDate(xEnddate))
                                            End If

                                            xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            MastItem.SetValue("", 0)
                                            MastItem.SetValue("", 1)
                                            MastItem.SetValue("", 2)
                                            MastItem.SetValue("", 3)

                                            ' Only non-zero formatted balances produce a group
                                            ' row.
                                            If xTrailTotal <> 0 Then
                                                MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                                MastItem.SetValue("Group", 1)

                                                If xTrailTotal < 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                        Throw_Total_Footer(2) = 0
                                                    End If
                                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                ElseIf xTrailTotal > 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                        Throw_Total_Footer(3) = 0
                                                    End If
                                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Dim eachItemRow1 As New ListViewItem(MastItem)
                                                eachItemRow1.ForeColor = Color.Blue
                                                eachItemRow1.Tag = "OnenterGrpTradingProfitLossbal" & ";" & _
                                                                           Rrecd.Fields("name").Value & ";" & _
                                                                           ReportFilters(1) & ";" & _
                                                                           ReportFilters(2) & ";" & _
                                                                           ReportFilters.Item(3) & ";" & _
                                                                           ReportFilters.Item(4) & ";" & _
                                                                           ReportFilters.Item(5) & ";"
                                                If samoumtopureig = False Then
                                                    eachItemRow1.Tag &= "N" & ";"
                                                Else
                                                    eachItemRow1.Tag &= ReportFilters(6) & ";"
                                                End If
                                                MastList.Items.Add(eachItemRow1)
                                            End If

                                        Else
                                            xTrailTotal = 0

                                            ' Account balance source follows v55 the same way,
                                            ' through closingAmtgroupsearch or Trialbalancegroup.
                                            If Rrecd.Fields("v55").Value = 109 Then
                                                xTrailTotal = closingAmtgroupsearch(Rrecd.Fields("code").Value, CDate(xstartdate), CDate(xEnddate))
                                            Else
                                                xTrailTotal = Trialbalancegroup(Rrecd.Fields("code").Value, CDate(xEnddate))
                                            End If

                                            xTrailTotal = NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            MastItem.SetValue("", 0)
                                            MastItem.SetValue("", 1)
                                            MastItem.SetValue("", 2)
                                            MastItem.SetValue("", 3)

                                            If xTrailTotal <> 0 Then
                                                MastItem.SetValue(Rrecd.Fields("name").Value, 0)
                                                MastItem.SetValue("Account", 1)

                                                If xTrailTotal < 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 2)

                                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                                        Throw_Total_Footer(2) = 0
                                                    End If
                                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (xTrailTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                ElseIf xTrailTotal > 0 Then
                                                    MastItem.SetValue(NumberToWords.FormatAmount(xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace), 3)
                                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                                        Throw_Total_Footer(3) = 0
                                                    End If
                                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + xTrailTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                                End If

                                                Dim eachItemRow1 As New ListViewItem(MastItem)
                                                ' Account Tags again use Monthlysummary or Rep5026
                                                ' depending on samoumtopureig.
                                                If samoumtopureig = False Then
                                                    eachItemRow1.Tag = "Monthlysummary;ONE;;" & _
                                                                           Rrecd.Fields("name").Value & ";" & _
                                                                           FromDate & ";" & _
                                                                           EndDate & ";" & _
                                                                           "N" & ";"
                                                Else
                                                    eachItemRow1.Tag = "Rep5026" & ";" & _
                                                                          Rrecd.Fields("name").Value & ";" & _
                                                                          xstartdate & ";" & _
                                                                          xEnddate & ";Name;" & _
                                                                          "Single Account (Auto);" & _
                                                                          "N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                                                End If

                                                MastList.Items.Add(eachItemRow1)
                                            End If
                                        End If
                                        Rrecd.MoveNext()
                                    End While
                                    ' Repaint resumes once this loop has added all its rows.
                                    MastList.EndUpdate()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Each loop leaves Rrecd open after its last row, while the mcode 0 path leaves it
            ' closed after the earlier sum query, so the state is checked before closing.
            If Rrecd.State = ADODB.ObjectStateEnum.adStateOpen Then Rrecd.Close()
            Dim OpFsB As Double
            Dim DbTotal, CrTotal As Double

            DbTotal = 0
            CrTotal = 0
            OpFsB = 0
            ' The footer totals are read back from the string slots only when they are not blank,
            ' so an unset slot counts as 0. Both totals are then taken as absolute values.
            If Len(Trim(Throw_Total_Footer(2))) > 0 Then
                DbTotal = Throw_Total_Footer(2)
                If Throw_Total_Footer(2) < 0 Then
                    DbTotal = DbTotal * -1
                End If
            End If

            If Len(Trim(Throw_Total_Footer(3))) > 0 Then
                CrTotal = Throw_Total_Footer(3)
                If Throw_Total_Footer(3) < 0 Then
                    CrTotal = CrTotal * -1
                End If
            End If
            ' The closing balance is the absolute gap between the debit and credit totals. Debit
            ' 500 with credit 800 gives 300, as does debit 800 with credit 500, so the label does
            ' not show which side is larger.
            OpFsB = DbTotal - CrTotal
            If OpFsB < 0 Then OpFsB *= -1
            ' When the formatted gap is 0 the label is not written, so it keeps whatever text
            ' assignheading or an earlier run left in it.
            If NumberToWords.FormatAmount(OpFsB, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) > 0 Then
                Lbl_Footer2.Text = "Closing Bal : " & NumberToWords.FormatAmount(OpFsB, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            End If

            ' Reaching the end sets the same flags as the cancel branch at the top: tmpentercnt
            ' and reportAbort become True, the progress bar is hidden and DoEvents lets the form
            ' repaint.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If


    End Sub


End Class
