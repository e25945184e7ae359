' Builds a group-wise consolidated summary in a ListView, with one row per account group showing
' the opening balance, debit, credit and closing balance for the date range in ReportFilters. A
' first query sums each account's transactions inside the range and rolls them up by parent group.
' For each group, a second query then works out the opening balance, using different rules that
' depend on which configured group-code list the accounts' parent group falls in. Each shown row
' adds its amounts to the caller's Throw_Total_Footer array, which is indexed by column. After the
' loop, the opening and closing totals get Dr/Cr suffixes. A second call made while RefreshReport
' is checked and ReportReload is set only raises the abort flags, which stops a build already in
' progress.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the filter mode, 1 the filter value, 2 and 3 the
    ''' from and to dates, 4 is copied into each row's Tag, and 5 set to "Y" adds the Parent Group
    ''' column. Throw_Total_Footer is not cleared here, so its existing numeric contents are added
    ''' to.
    ''' </summary>
    Public Sub loadConsolidatesummaryGroup_old(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label,
ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label,
ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim dr As Double
        Dim SelectedMasterlist() As String

        Dim Amount As Double

        Dim CLBAL As Double
        Dim DramtTotal As Double
        Dim Cramt As Double
        Dim Dramt As Double
        Dim gbltotal As Double
        Dim objItem As ListViewItem
        Dim str As String
        Dim str1 As String
        Dim str2 As String
        Dim str3 As String
        Dim str4 As String
        Dim Rs As ADODB.Recordset
        Dim rs2 As ADODB.Recordset
        Dim SQL As String
        Dim CLSQL As String
        Dim PrimaryGroup As Integer
        Dim transCondition1, transCondition As String
        Dim bal_opening As Double
        Dim str23 As String
        Dim str24 As String
        Dim str25 As String
        Dim AccFilter As String = ""

        ' Acts as a toggle: the build branch sets ReportReload to True, so a later call with
        ' RefreshReport checked cancels rather than rebuilds. It does this by setting reportAbort,
        ' which the row loop below checks.
        If RefreshReport.Checked And ReportReload Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Consolidate Summary (Group Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call StockValuationReport.SetReportCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Both branches give transCondition the same exclusion list. Only transCondition1,
            ' which is used in the period sums, also excludes vchtype 39 when the job-work
            ' transfer setting is off.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                transCondition1 = "vchtype not in( 26,27,30,31,32,36)"
                transCondition = "and vchtype not in( 26,27,30,31,32,36)"
            Else
                transCondition1 = "vchtype not in( 26,27,30,31,32,39,36)"
                transCondition = " and vchtype not in( 26,27,30,31,32,36)"
            End If

            ' Column order sets the footer indexes. Account Group is 0, the optional Parent Group
            ' is 1, and Opening, Debit, Credit and Closing follow, so each cell index here matches
            ' a Throw_Total_Footer index.
            MastList.Columns.Add("Account Group", 250, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Parent Group", 140, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Opening Bal.", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal.", 180, HorizontalAlignment.Right)
            Call StockValuationReport.Add_Fields_Of_ListTag("ConsolidatesummaryGroup", MastList)

            ' The range label uses the shared report date formatter only when the company date
            ' type matches DateFormatTag; otherwise it is hard-coded as dd-MM-yyyy.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & FormatReportDate(CDate(ReportFilters(2))) & " To : " & FormatReportDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            PrimaryGroup = 0
            Dramt = 0
            bal_opening = 0
            Cramt = 0
            DramtTotal = 0
            CLBAL = 0
            Amount = 0
            gbltotal = 0

            ' Gives 21 slots (0 to 20), and the whole array becomes the ListViewItem. Only the
            ' first five are reset per row. The sixth, used as the closing cell when the parent
            ' column is shown, is always overwritten before a row is added.
            ReDim SelectedMasterlist(20)

            ' The inner select returns one row per account (grouped by code, name, parent and
            ' v12). The outer select sums those rows per parentgrp, carrying the parent's name and
            ' the parent's own parent (grpOfGrp), ordered by group name.
            SQL = " select parentgrp,grpName,grpOfGrp, sum(amt1) as amt,sum(opn) as opening,sum(dr) as debit, sum(cr) as credit  from("
            SQL = SQL & " select code,name as pname,parentgrp, v12 as opn, "
            SQL = SQL & " (select name from master1 as m where m.code=master1.ParentGrp ) as grpName,"
            SQL = SQL & " (select parentgrp from master1 as m1 where m1.code=master1.ParentGrp) as grpOfGrp,"


            ' amt1 is the net of v8 for the account in the inclusive from–to range, limited to
            ' trantype 0 and the vchtype exclusions in transCondition1.
            SQL = SQL & " (select sum(v8) from tran2 where mastercode1=master1.code and trantype=0 and " & transCondition1 & " "
            SQL = SQL & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
            SQL = SQL & " ) as amt1,"

            ' dr sums only the negative v8 values and cr only the positive ones, so amt = dr + cr.
            ' For example, -500 and +200 give dr -500, cr 200 and amt -300.
            SQL = SQL & " (select sum(v8) from tran2 where mastercode1=master1.code and v8<0 and trantype=0 and " & transCondition1 & " "
            SQL = SQL & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
            SQL = SQL & " ) as dr,"

            SQL = SQL & " (select sum(v8) from tran2 where mastercode1=master1.code and v8>0 and trantype=0 and " & transCondition1 & " "
            SQL = SQL & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
            SQL = SQL & " ) as cr"
            SQL = SQL & " from master1 where mastertype=2 "
            ' An unrecognised mode leaves AccFilter empty, so all accounts are included. AccFilter
            ' is also appended to every branch of the per-group opening query, so the openings
            ' cover the same accounts as the movements.
            If ReportFilters(0) = "ONE" Then
                ' Single quotes are doubled, so a name such as O'Neil matches as a literal in the
                ' name or alias test.
                AccFilter = " and (name='" & Replace(CStr(ReportFilters(1)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(1)), "'", "''") & "' )"

            ElseIf ReportFilters(0) = "GROUP" Then
                Dim GroupSelctionCode As String = StockValuationReport.MasterCode2Name_COMMA(CStr(ReportFilters(1)), False)
                ' The trailing -1 closes the code list that MasterCode2Name_COMMA returns, so the
                ' IN list is never empty.
                AccFilter = " and parentgrp in " & "(" & GroupSelctionCode & "-1)"

            ElseIf ReportFilters(0) = "SELECTED" Then
                AccFilter = " and code in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"

            ElseIf ReportFilters(0) = "CATEGORY" Then
                AccFilter = " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 101, 0) & ")"

            End If
            SQL = SQL & AccFilter

            ' This grouping includes v12, so each account's opening appears once in the inner
            ' rows. The outer query's opening sum is not read later; the opening comes from rs2
            ' instead.
            SQL = SQL & " group by code,name,ParentGrp ,v12"
            SQL = SQL & " ) as v group by parentgrp,grpName,grpOfGrp order by grpName"

            Rs = New ADODB.Recordset()
            Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL, 1)
            ProgressCounter = 1

            ' These eight group-code lists are concatenated directly with no separators between
            ' them, and each combined list is closed with -1. They pick which opening rule applies
            ' to an account, based on its parent group.
            str23 = "" & GetGroupCodeList(122) & ""
            str24 = "" & GetGroupCodeList(123) & ""
            str25 = "" & GetGroupCodeList(124) & ""
            str = "" & GetGroupCodeList(126) & ""
            str1 = "" & GetGroupCodeList(125) & ""
            str2 = "" & GetGroupCodeList(127) & ""
            str3 = "" & GetGroupCodeList(115) & ""
            str4 = "" & GetGroupCodeList(108) & ""

            CLSQL = ""
            ' CLSQL joins all eight lists. Accounts whose parent is in none of them use the
            ' full-history opening rule below.
            CLSQL = CLSQL & "" & str23 & "" & str24 & "" & str25 & "" & str & "" & str1 & "" & str2 & "" & str3 & "" & str4 & "-1"

            ' transCondition1 is reused here as a group list. The period query above must already
            ' be built, because after this point it no longer holds the vchtype exclusion.
            transCondition1 = ""
            transCondition1 = transCondition1 & "" & str23 & "" & str24 & "" & str25 & "" & str & "" & str1 & "" & str2 & "-1"

            rs2 = New ADODB.Recordset()
            Do While Rs.EOF = False

                ' Nothing in this method sets reportAbort back to False, and it is set to True at
                ' the end, so the caller must clear it before a build or the loop stops at the
                ' first group. Exiting here also skips the view setup and the progress-bar hiding
                ' at the end.
                If StockValuationReport.ReportOptions.reportAbort = True Then
                    Rs.Close()
                    Exit Sub
                End If
                ' ProgressCounter starts at 1, so the bar reaches 100 on the last group. For
                ' example, with 4 groups it shows 25, 50, 75 and 100.
                PrgressBar.Value = (ProgressCounter / Rs.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                SelectedMasterlist(0) = ""
                SelectedMasterlist(1) = ""
                SelectedMasterlist(2) = ""
                SelectedMasterlist(3) = ""
                SelectedMasterlist(4) = ""
                PrimaryGroup = 0
                ' First branch: accounts outside every listed group take v12 plus all v8 dated
                ' strictly before the from date, excluding the vchtypes in transCondition. Each
                ' branch adds the group's own parentgrp and AccFilter.
                SQL = " select * from (select v12 as opening "
                SQL = SQL & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
                SQL = SQL & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                SQL = SQL & " " & transCondition & "  group by  t1.mastercode1) as bal "

                SQL = SQL & " ,code from master1  where mastertype=2  and code in ( select code from master1 where parentgrp = " & Rs.Fields("parentgrp").Value & ") " & AccFilter
                SQL = SQL & " and parentgrp not in (" & CLSQL & ") "

                ' Second branch, for the first six lists: v12 plus movement from the books-start
                ' date up to the from date. With books from 01-04 and a from date of 15-06,
                ' t1.dated > 31-03 and < 15-06 takes 01-04 through 14-06. The from date itself
                ' falls in the period sums.
                SQL = SQL & " union all select v12 as opening "
                SQL = SQL & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                SQL = SQL & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                SQL = SQL & " " & transCondition & "  group by  t1.mastercode1) as bal "

                SQL = SQL & " ,code from master1  where mastertype=2  and code in ( select code from master1 where parentgrp = " & Rs.Fields("parentgrp").Value & ") " & AccFilter
                SQL = SQL & " and parentgrp  in (" & transCondition1 & ") "

                ' Third branch: the list in str4 uses the same books-start window as the second
                ' branch, but as a separate union part.
                SQL = SQL & " union all select v12 as opening "
                SQL = SQL & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                SQL = SQL & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                SQL = SQL & " " & transCondition & "  group by  t1.mastercode1) as bal "

                SQL = SQL & " ,code from master1  where mastertype=2  and code in ( select code from master1 where parentgrp = " & Rs.Fields("parentgrp").Value & ") " & AccFilter
                SQL = SQL & " and parentgrp  in (" & str4 & "-1) "

                SQL = SQL & " union all select  "
                ' Fourth branch, for the list in str3: v12 counts only when the report date text
                ' equals the books-from date in dd-MM-yyyy; otherwise its opening is 0.
                If StockValuationReport.GetReportDateText() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    SQL = SQL & "  v12 as opening "
                Else
                    SQL = SQL & " 0 as opening "
                End If

                ' The balance here is the latest ClosingStockValuenew amount dated before
                ' books-from for that account, not a tran2 sum.
                SQL = SQL & " ,(select top 1 amount from ClosingStockValuenew  where "
                SQL = SQL & "  dated < " & SqlFormatter.FormatDateLiteral(CDate(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                SQL = SQL & " and mastercode=master1.code  order by dated desc) as bal "

                SQL = SQL & " ,code from master1  where mastertype=2  and code in ( select code from master1 where parentgrp = " & Rs.Fields("parentgrp").Value & ") " & AccFilter
                SQL = SQL & " and parentgrp  in (" & str3 & "-1) "
                SQL = SQL & " ) as v  "
                rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL, 1)

                ' The group opening is the sum of every returned opening and bal value over all
                ' accounts and branches, with nulls skipped.
                bal_opening = 0
                Do Until rs2.EOF
                    If IsDBNull(rs2.Fields("opening").Value) = False Then
                        bal_opening = bal_opening + rs2.Fields("opening").Value
                    End If
                    If IsDBNull(rs2.Fields("bal").Value) = False Then
                        bal_opening = bal_opening + rs2.Fields("bal").Value
                    End If
                    rs2.MoveNext()
                Loop
                rs2.Close()
                Cramt = bal_opening
                ' Null period sums, such as for a group with no transactions in range, are treated
                ' as 0.
                If IsDBNull(Rs.Fields("amt").Value) = False Then
                    Amount = Rs.Fields("amt").Value
                Else
                    Amount = 0
                End If

                If IsDBNull(Rs.Fields("debit").Value) = False Then
                    dr = Rs.Fields("debit").Value
                Else
                    dr = 0
                End If

                If IsDBNull(Rs.Fields("credit").Value) = False Then
                    Cramt = Rs.Fields("credit").Value
                Else
                    Cramt = 0
                End If

                ' Closing = opening + net movement for the period. CLBAL is used only to decide
                ' whether the row is shown. For example, opening 1000, dr -500 and cr 200 give a
                ' closing of 700 and a CLBAL of 700.
                DramtTotal = Amount + bal_opening
                CLBAL = Amount + bal_opening

                ' A group is listed only when its closing is non-zero. For example, an opening of
                ' 300 with a net movement of -300 drops the whole row, even though it had
                ' activity.
                If CLBAL <> 0 Then
                    SelectedMasterlist(PrimaryGroup) = Rs.Fields("grpName").Value
                    PrimaryGroup = PrimaryGroup + 1

                    ' The index advances even when grpOfGrp is null, so the opening still lands
                    ' under its own column. The parent cell then keeps the blank set at the start
                    ' of the row.
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(Rs.Fields("grpOfGrp").Value) = False Then
                            SelectedMasterlist(PrimaryGroup) = AppGlobals.MasterData.MasterCode2Name(Rs.Fields("grpOfGrp").Value)
                        End If
                        PrimaryGroup = PrimaryGroup + 1
                    End If

                    ' A zero opening shows a blank cell, but the footer at that index is still
                    ' touched, so it turns from blank into a formatted 0.
                    If bal_opening = 0 Then
                        SelectedMasterlist(PrimaryGroup) = ""
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + 0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        PrimaryGroup = PrimaryGroup + 1

                    Else
                        ' Both branches add the opening with its sign flipped to the running
                        ' footer. The footer is parsed back with CDbl on every add, so it must
                        ' hold a plain number until the suffix step after the loop.
                        SelectedMasterlist(PrimaryGroup) = StockValuationReport.FormatDrCrBalance(bal_opening, Label11)
                        If bal_opening < 0 Then
                            If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                                Throw_Total_Footer(PrimaryGroup) = 0
                            End If
                            Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (bal_opening * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                                Throw_Total_Footer(PrimaryGroup) = 0
                            End If
                            Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (bal_opening * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        PrimaryGroup = PrimaryGroup + 1
                    End If

                    ' Debit sums are negative, so they are negated for display and for the total.
                    ' For example, -500 shows as 500 and adds 500 to the debit footer.
                    If IsDBNull(Rs.Fields("debit").Value) = False Then
                        SelectedMasterlist(PrimaryGroup) = NumberToWords.FormatAmount(Rs.Fields("debit").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (Rs.Fields("debit").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        PrimaryGroup = PrimaryGroup + 1
                    Else
                        SelectedMasterlist(PrimaryGroup) = NumberToWords.FormatAmount(0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + 0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        PrimaryGroup = PrimaryGroup + 1
                    End If

                    ' Credit sums are already positive and are shown and totalled as they are. A
                    ' null credit shows a formatted zero.
                    If IsDBNull(Rs.Fields("credit").Value) = False Then
                        SelectedMasterlist(PrimaryGroup) = NumberToWords.FormatAmount(Rs.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (Rs.Fields("credit").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        PrimaryGroup = PrimaryGroup + 1
                    Else
                        SelectedMasterlist(PrimaryGroup) = NumberToWords.FormatAmount(0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + 0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        PrimaryGroup = PrimaryGroup + 1
                    End If

                    ' The closing cell shows opening plus period net, formatted with
                    ' FormatDrCrBalance against Label11. The closing footer, like the opening
                    ' footer, accumulates the negated value in both branches.
                    SelectedMasterlist(PrimaryGroup) = StockValuationReport.FormatDrCrBalance(DramtTotal, Label11)
                    If DramtTotal < 0 Then
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (DramtTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        If Len(Trim(Throw_Total_Footer(PrimaryGroup))) = 0 Then
                            Throw_Total_Footer(PrimaryGroup) = 0
                        End If
                        Throw_Total_Footer(PrimaryGroup) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(PrimaryGroup)) + (DramtTotal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    PrimaryGroup = PrimaryGroup + 1

                    ' All 21 array slots become sub-items. Only the leading cells match the
                    ' defined columns.
                    objItem = New ListViewItem(SelectedMasterlist)
                    ' The Tag is a semicolon-separated record: a fixed type, the GROUP mode, the
                    ' group name, an empty field, both dates, "Name", then filters 4 and 5.
                    objItem.Tag = "Consolidatesummary;" & "GROUP" & ";" & Rs.Fields("grpName").Value & ";;" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Name;" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                    MastList.Items.Add(objItem)
                End If
                Rs.MoveNext()
            Loop
            Rs.Close()

            ' Dr/Cr suffixes are added only when at least one row was shown. The opening total
            ' sits at index 2 with the parent column and 1 without, and the closing total at 5 or 4.
            If MastList.Items.Count > 0 Then
                ' The string totals are compared with 0 through implicit numeric conversion. A
                ' negative total becomes a positive amount with " Cr", a positive one gets " Dr",
                ' and zero becomes blank. The debit and credit totals stay plain numbers.
                If ReportFilters(5) = "Y" Then
                    If Throw_Total_Footer(2) < 0 Then
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    ElseIf Throw_Total_Footer(2) > 0 Then
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    Else
                        Throw_Total_Footer(2) = ""
                    End If

                    If Throw_Total_Footer(5) < 0 Then
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    ElseIf Throw_Total_Footer(5) > 0 Then
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    Else
                        Throw_Total_Footer(5) = ""
                    End If
                Else
                    If Throw_Total_Footer(1) < 0 Then
                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    ElseIf Throw_Total_Footer(1) > 0 Then
                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    Else
                        Throw_Total_Footer(1) = ""
                    End If

                    If Throw_Total_Footer(4) < 0 Then
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                    ElseIf Throw_Total_Footer(4) > 0 Then
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                    Else
                        Throw_Total_Footer(4) = ""
                    End If
                End If
            End If
            ' This step is reached only when the loop finishes without aborting.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' reportAbort is left True after a full build. This is the same flag the refresh
            ' branch sets to cancel a build.
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
