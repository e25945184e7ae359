' Builds a quarterly item-wise sales report into a ListView. It turns the filter list into a SQL
' query that sums sale quantities and amounts per calendar month and item. The monthly rows are
' then folded into four quarters counted from the books-from month. The procedure also fills
' header labels and accumulates footer totals. When called while a load is under way with the
' refresh box checked, it only raises the shared abort flags, which the running load's record loop
' polls. Nepali-dated companies are handed off whole to a separate Nepal routine.
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Data.SQLite
Imports ADODB

Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the changes. ReportReload becomes True once a
    ''' run starts. Throw_Total_Footer is added to and then replaced, and the labels, list and
    ''' progress bar are rewritten. ReportFilters is read by position: 0-2 item filter, 3-5 account
    ''' filter, 6-8 MC filter, 9 item-name column, 10 unit, 11 amount columns Y/N, 12 amount basis.
    ''' </summary>
    Public Sub loadSale_Analysis_ItemWise_Quaterly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current record, used only to drive the progress bar.
        Dim ReportRowCounter As Long
        '*** COUNTRY SPECIFIC REPORT PART START ***
        If AppGlobals.Comp_CompanyDateType = NepaliDateSystem And AppGlobals.Comp_Country = "Nepal" Then
            ' The Nepal variant gets the same arguments. The Exit Sub that follows keeps the
            ' standard query from also running.
            loadSale_Analysis_ItemWise_Quaterly_Nepal(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Exit Sub
        End If
        '*** COUNTRY SPECIFIC REPORT PART END ***
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Both shared flags are set here so the record loop of a load already in progress
            ' stops at its next record. DoEvents lets that loop run and see the flags.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            '********** ABORT THE PRESENTLY RUNNING REPORT LOADING ***************
        Else
            '********** RUN THE REPORT NEW ***************
            ReportReload = True
            LableHading.Text = "Item Wise Sales (Quarterly)"

            'Code to replace the Multiple Accounts Group if Account Group selected
            Dim BankName As String = ""
            ' The account-group code list is built only for the GROUP account filter, where it
            ' feeds the parentgrp IN clause further down. For other account filters BankName stays
            ' empty.
            If ReportFilters(3) = "GROUP" Then
                BankName = GetAccountGroupCodes(ReportFilters(4), False)
            End If
            ' Rows and columns are cleared before the columns are rebuilt below, so a previous
            ' report's layout is never mixed with this one.
            MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()
            'Assign the Period Value to the Respective Labels as Header and Footer
            AssignPeriodLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' BranchName holds a ready-made SQL fragment that begins with " and". It is spliced
            ' straight into the WHERE clause and stays empty when all branches are reported.
            Dim BranchName As String = ""
            If Not AppGlobals.ReportBranchName = "ALL" Then 'Code to replace the Multiple Branch(s) if Branch(s) selected
                ' ONE and GROUP differ only in the Boolean passed to GetBranchCodes. Any other
                ' group value leaves the fragment empty and reports every branch.
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    BranchName = BranchName + " and seriescode in (" + GetBranchCodes(AppGlobals.ReportBranchName, False) + " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    BranchName = BranchName + " and seriescode in (" + GetBranchCodes(AppGlobals.ReportBranchName, True) + " ) "
                End If
            End If

            ' Both arrays have 13 slots, indices 0 to 12. Only 0 to 11 are filled, one per month
            ' of the financial year.
            Dim ReportPeriod(12) As Object
            Dim ReportMonth(12) As Object
            Dim FirstDate, LastDate As Date
            Dim i As Integer
            ' Quarters are counted from the books-from date, not from January. With books starting
            ' in April, Q1 is April to June and Q4 is January to March.
            FirstDate = AppGlobals.Comp_BooksFrom
            '*** PERIOD NO/MONTH FILL START ***
            For i = 0 To 11
                ReportPeriod(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, FirstDate))), 1, 3)
                ' Only the month number is kept, with no year. A row is later assigned to a
                ' quarter purely by matching its month number against these slots.
                ReportMonth(i) = (Month(DateAdd(DateInterval.Month, i, FirstDate)))
            Next
            '*** PERIOD NO/MONTH FILL END ***
            Dim Rs As ADODB.Recordset
            ' Per-item running sums for each quarter and for the year. They are reset whenever the
            ' item code changes.
            Dim TmpQ1Qty, TmpQ2Qty, TmpQ3Qty, TmpQ4Qty, TotalQty, TmpQ1Amt, TmpQ2Amt, TmpQ3Amt, TmpQ4Amt, TotalAmt As Double
            Rs = New ADODB.Recordset
            ' Column order here must match the cell order that ReportDocRow is filled in. With
            ' amounts on, that is name, unit, then Qty/Amt pairs for Q1 to Q4, then total qty and
            ' total amount. With amounts off, the Amt columns are skipped.
            MastList.Columns.Add("Item Name", 90, HorizontalAlignment.Left)
            ' The unit column header follows the unit choice in ReportFilters(10). The same choice
            ' later selects which quantity column is summed and which unit name is shown.
            If ReportFilters(10) = "Main" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(10) = "Alternate" Then
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(10) = "Sub" Then
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
            ' Each Amt column is added directly after its quarter's Qty column, and only when
            ' ReportFilters(11) is "Y".
            MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right) : If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right) : If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right) : If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right) : If ReportFilters(11) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right) : If ReportFilters(11) = "Y" Then MastList.Columns.Add("Total Amt ", 100, HorizontalAlignment.Right)

            ' Styling, the view settings and saved column layouts are applied after all columns
            ' exist, so they cover the full column set.
            SetReportListStyle(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The key passed here identifies this report's saved column settings. Changing it
            ' would stop the report from picking up its stored layout.
            LoadReportColumns("SalesItemWiseStandardQuarterly", MastList)

            ' One reusable buffer of 36 cells, indices 0 to 35. It is cleared at each item change
            ' and copied into a new ListViewItem on each record.
            Dim ReportDocRow(35) As String
            Dim ReportDocument As New ListViewItem
            MastList.BeginUpdate()
            ' The period labels are assigned a second time just before the header texts are
            ' overwritten. The Header2 to Header5 texts set below therefore replace whatever it
            ' put there.
            AssignPeriodLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Header2 describes the item filter. An unrecognised filter value leaves the text
            ' AssignPeriodLabels set.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name" & " : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group" & " : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Item : " & "All Items "
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item : " & "Selected "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name" & " : " & ReportFilters(2)
            End If
            ' Header4 describes the account filter, using the group name at index 4 or the
            ' account/category name at index 5.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Account Name" & " : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Account Group" & " : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "Account : " & "All Accounts "
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header4.Text = "Account : " & "Selected "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category" & " : " & ReportFilters(5)
            End If
            ' Header3 describes the MC filter. Index 7 holds the group name and index 8 the single
            ' name.
            If ReportFilters(6) = "ONE" Then
                Lbl_Header3.Text = "MC Name" & " : " & ReportFilters(8)
            ElseIf ReportFilters(6) = "GROUP" Then
                Lbl_Header3.Text = "MC Group" & " : " & ReportFilters(7)
            ElseIf ReportFilters(6) = "ALL" Then
                Lbl_Header3.Text = "MC : " & "All MCs "
            ElseIf ReportFilters(6) = "SELECTED" Then
                Lbl_Header3.Text = "MC : " & "Selected "
            End If

            Lbl_Header5.Text = "Quaterly"


            Dim TmpL1, TmpL2, TmpL3 As String
            ' TMp2 holds the item code of the row being built. 999999999999999999 is a sentinel
            ' meaning no item has been seen yet, and it fits within Long's range.
            Dim TMp2 As Long = 999999999999999999
            Dim UnitNames As Object
            Dim Q1Rate, Q2Rate, Q3Rate, Q4Rate As Double
            ' Next free cell in ReportDocRow. It is reset to 0 at each item change and set back to
            ' 2 before the quarter cells are written.
            Dim DocumentRowIndex As Integer = 0

            Dim mq1 As String
            ' The whole aggregate is wrapped in an outer select aliased v, so rows whose chosen
            ' quantity sums to zero can be dropped after grouping.
            mq1 = "select * from ( select "

            ' Month extraction is written in two SQL dialects, chosen by AccountingModel. The
            ' first form quotes the interval and the second does not. Only the second one is
            ' aliased month, so the loop reads this value by position as Fields(0) rather than by
            ' name.
            If AccountingModel = "Acc_Model" Then
                mq1 = mq1 + " DatePart('m',dated)"
            Else
                mq1 = mq1 + " DatePart(M,dated) as month"
            End If
            ' The three quantity sums are negated, so the stored sale quantities come out with the
            ' opposite sign. amt and Cogs both sum v151, and taxable sums v3; the loop uses amt or
            ' taxable as the amount.
            mq1 = mq1 + ",mastercode1,sum(v145 * -1) as qty,sum(v146 * -1) as altqty ,sum(v147 * -1) as subqty,sum(v151) as amt,sum(v3) as taxable,vchtype,sum(v45) as itemBasicamt,sum(v151) as Cogs "

            ' ReportFilters(9) is inserted as a bare column name of master1. It picks which master
            ' field is shown as the item name and used for sorting.
            mq1 = mq1 + " , (select " & ReportFilters(9) & "  from master1 where code=tran2.mastercode1) as itemname"
            ' The main unit comes from the transaction's own v4. Because v4 is also a GROUP BY
            ' key, one item can produce separate rows per main unit in the same month.
            mq1 = mq1 + " ,  (select name from master1 where code=tran2.v4) as mainunit "
            ' The alternate and sub units are read from the item master's v4 and v8 through a
            ' nested lookup on the item code, not from the transaction.
            mq1 = mq1 + " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            mq1 = mq1 + " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "

            mq1 = mq1 + " from tran2"
            ' Only rows with vchtype 9 or 3 and trantype 1 are summed, further narrowed to the
            ' selected branches.
            mq1 = mq1 + " where vchtype in(9,3)  and trantype=1   " & BranchName & " "
            If ReportFilters(0) = "ONE" Then
                ' Single quotes in the name are doubled so the value stays inside its SQL string
                ' literal. It matches the item on either its name or its alias.
                mq1 = mq1 + " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The literal -1 is appended after the returned group codes to close the parentgrp
                ' IN list.
                mq1 = mq1 + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)) "
            ElseIf ReportFilters(0) = "ALL" Then
                mq1 = mq1 + ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' The selected-item code list is inserted as is. It is expected to be a ready
                ' comma-separated list of codes.
                mq1 = mq1 + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' The category name is turned into a code with MasterName2Code, and items are
                ' matched through the mastercategory link table.
                mq1 = mq1 + " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If
            ' Account filters work through the voucher header. They keep only tran2 rows whose
            ' vchcode belongs to a tran1 voucher whose v1 matches the account set. "ALL" adds no
            ' condition.
            If ReportFilters(3) = "ONE" Then
                mq1 = mq1 + " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "')) and vchtype in(9,3))  "
            ElseIf ReportFilters(3) = "GROUP" Then
                ' BankName was filled near the top only for this GROUP case. The -1 closes the IN
                ' list the same way as for item groups.
                mq1 = mq1 + " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & BankName & " -1 ) )) "
            ElseIf ReportFilters(3) = "SELECTED" Then
                mq1 = mq1 + " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & " )) "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                mq1 = mq1 + " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
            End If
            ' MC filters restrict mastercode2 to masters of type 11, by name or alias, by group,
            ' or by the selected list. "ALL" adds nothing.
            If ReportFilters(6) = "ONE" Then
                mq1 = mq1 + " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
            ElseIf ReportFilters(6) = "GROUP" Then
                mq1 = mq1 + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
            ElseIf ReportFilters(6) = "ALL" Then
                mq1 = mq1 + ""
            ElseIf ReportFilters(6) = "SELECTED" Then
                mq1 = mq1 + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + " ) "
            End If

            ' The GROUP BY repeats the month expression in the matching dialect. One result row is
            ' produced per month, item, main unit and voucher type, so one item-month can still
            ' span several rows.
            If AccountingModel = "Acc_Model" Then
                mq1 = mq1 + " group by DatePart('m',dated) ,mastercode1 ,v4,vchtype "
            Else
                mq1 = mq1 + " group by DatePart(M,dated) ,mastercode1 ,v4,vchtype "
            End If


            ' The outer filter drops rows whose quantity in the chosen unit sums to zero. Rows are
            ' ordered by item name, so consecutive rows of one item can be merged in the loop.
            If ReportFilters(10) = "Main" Then
                mq1 = mq1 + " ) as v where v.qty <> 0 " & " order by itemname asc"
            ElseIf ReportFilters(10) = "Alternate" Then
                mq1 = mq1 + " ) as v where v.altqty <> 0 " & " order by itemname asc"
            ElseIf ReportFilters(10) = "Sub" Then
                mq1 = mq1 + " ) as v where v.subqty <> 0 " & " order by itemname asc"
            End If

            ' Rs.RecordCount is used below both as an emptiness test and as the progress
            ' denominator.
            Rs = QueryExecutor.RunSqlQueryReturn(mq1, 1)

            TmpL1 = ""
            ' TMp2 and the other scratch values are reset right before the loop, so the first
            ' record always opens a new row.
            TMp2 = 999999999999999999
            UnitNames = ""

            Dim PrevTotalQty As Double = 0, PrevTotalAmt As Double = 0, PrevCogs As Double = 0

            ReportRowCounter = 1
            ' With no records, the loop and the final flush are skipped. The list stays empty and
            ' Throw_Total_Footer goes to UpdateFooterTotals unchanged.
            If Rs.RecordCount <> 0 Then
                Do While Not Rs.EOF
                    ' A second call with the refresh box checked sets reportAbort. The loop then
                    ' ends the list update, hides the bar and leaves before the last row is added
                    ' and before footers are finalised. It also exits at once if reportAbort is
                    ' already True when the loop begins.
                    If AppGlobals.reportAbort = True Then
                        MastList.EndUpdate()
                        PrgressBar.Visible = False
                        Exit Sub
                        '*** EXIT THE SUB IF EXIT BUTTON IS PRESSED  START ***
                    End If
                    ' Progress is the percentage of records read. With 200 records, the 50th
                    ' record sets the bar to 25 before the counter moves to 51.
                    PrgressBar.Value = ReportRowCounter / Rs.RecordCount * 100 : ReportRowCounter = ReportRowCounter + 1

                    ' A new row begins on the first record, while TMp2 still holds the sentinel,
                    ' or whenever the item code differs from the previous record's.
                    If TMp2 = 999999999999999999 Or TMp2 <> Rs.Fields("mastercode1").Value Then
                        ' On an item change, the row finished for the previous item is added to
                        ' the list first. Its cells are then folded into the footer totals.
                        If Not TMp2 = 999999999999999999 Then
                            MastList.Items.Add(ReportDocument)
                            ' Each footer slot is the running sum of the same-numbered cell over
                            ' all finished rows. A blank slot counts as 0, and the sum is
                            ' re-formatted to the currency decimals even for quantity columns.
                            If Not ReportDocRow(2) = "" Then
                                ' Throw_Total_Footer may arrive with empty entries. Setting them
                                ' to 0 first keeps CDbl from failing on an empty string.
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatValue(CDbl(Throw_Total_Footer(2)) + CDbl(ReportDocRow(2)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(3) = "" Then
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatValue(CDbl(Throw_Total_Footer(3)) + CDbl(ReportDocRow(3)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(4) = "" Then
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatValue(CDbl(Throw_Total_Footer(4)) + CDbl(ReportDocRow(4)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(5) = "" Then
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatValue(CDbl(Throw_Total_Footer(5)) + CDbl(ReportDocRow(5)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(6) = "" Then
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                                Throw_Total_Footer(6) = FormatValue(CDbl(Throw_Total_Footer(6)) + CDbl(ReportDocRow(6)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(7) = "" Then
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatValue(CDbl(Throw_Total_Footer(7)) + CDbl(ReportDocRow(7)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(8) = "" Then
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                                Throw_Total_Footer(8) = FormatValue(CDbl(Throw_Total_Footer(8)) + CDbl(ReportDocRow(8)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(9) = "" Then
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                                Throw_Total_Footer(9) = FormatValue(CDbl(Throw_Total_Footer(9)) + CDbl(ReportDocRow(9)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(10) = "" Then
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                                Throw_Total_Footer(10) = FormatValue(CDbl(Throw_Total_Footer(10)) + CDbl(ReportDocRow(10)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(11) = "" Then
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                                Throw_Total_Footer(11) = FormatValue(CDbl(Throw_Total_Footer(11)) + CDbl(ReportDocRow(11)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(12) = "" Then
                                If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                                Throw_Total_Footer(12) = FormatValue(CDbl(Throw_Total_Footer(12)) + CDbl(ReportDocRow(12)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(13) = "" Then
                                If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                                Throw_Total_Footer(13) = FormatValue(CDbl(Throw_Total_Footer(13)) + CDbl(ReportDocRow(13)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If Not ReportDocRow(14) = "" Then
                                If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                                Throw_Total_Footer(14) = FormatValue(CDbl(Throw_Total_Footer(14)) + CDbl(ReportDocRow(14)), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ' Cells 0 to 34 are blanked. Cells left blank are skipped by the footer
                        ' sums, so only cells this row actually fills are totalled.
                        For i = 0 To 34
                            ReportDocRow(i) = ""
                        Next

                        DocumentRowIndex = 0
                        ' All quarter, total and rate accumulators restart at zero, so each item's
                        ' figures are independent of the previous item.
                        TmpQ1Qty = 0 : TmpQ2Qty = 0 : TmpQ3Qty = 0 : TmpQ4Qty = 0
                        TmpQ1Amt = 0 : TmpQ2Amt = 0 : TmpQ3Amt = 0 : TmpQ4Amt = 0
                        TotalQty = 0 : TotalAmt = 0
                        Q1Rate = 0 : Q2Rate = 0 : Q3Rate = 0 : Q4Rate = 0
                        PrevTotalAmt = 0 : PrevCogs = 0
                        ' The item name always goes in cell 0 and the unit name in cell 1,
                        ' matching the first two columns built earlier.
                        If TMp2 <> Rs.Fields("mastercode1").Value Then
                            ReportDocRow(DocumentRowIndex) = Rs.Fields("itemname").Value
                            DocumentRowIndex = DocumentRowIndex + 1
                            If ReportFilters(10) = "Main" Then
                                ReportDocRow(DocumentRowIndex) = Rs.Fields("mainunit").Value
                                DocumentRowIndex = DocumentRowIndex + 1
                            ElseIf ReportFilters(10) = "Alternate" Then
                                ' Alternate and sub unit names can be NULL when the item master
                                ' has no such unit. NULL is shown as an empty cell instead of
                                ' being assigned as DBNull.
                                ReportDocRow(DocumentRowIndex) = If(IsDBNull(Rs.Fields("altunit").Value), "", CStr(Rs.Fields("altunit").Value))
                                DocumentRowIndex = DocumentRowIndex + 1
                            ElseIf ReportFilters(10) = "Sub" Then
                                ReportDocRow(DocumentRowIndex) = If(IsDBNull(Rs.Fields("subunit").Value), "", CStr(Rs.Fields("subunit").Value))
                                DocumentRowIndex = DocumentRowIndex + 1
                            End If
                        Else
                            ReportDocRow(DocumentRowIndex) = ""
                            DocumentRowIndex = DocumentRowIndex + 1
                            ReportDocRow(DocumentRowIndex) = ""
                            DocumentRowIndex = DocumentRowIndex + 1
                        End If
                    End If

                    Dim k As Object = 0
                    ' The amount basis is chosen once per record. "Item Basic Amount" sums the amt
                    ' column; any other value sums the taxable column.
                    If ReportFilters(12) = "Item Basic Amount" Then
                        ' The record's month number, Fields(0), is matched against the quarter
                        ' slots. Slots 0-2 are Q1, 3-5 are Q2, 6-8 are Q3 and 9-11 are Q4.
                        If Rs.Fields(0).Value = ReportMonth(0) Or Rs.Fields(0).Value = ReportMonth(1) Or Rs.Fields(0).Value = ReportMonth(2) Then
                            If ReportFilters(10) = "Main" Then
                                ' Quantity and amount go both to the quarter and to the yearly
                                ' totals, so TotalQty always equals the four quarter quantities
                                ' added together.
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                ' The amount takes its sign from this record's quantity. With qty
                                ' -2 and amt 150, TmpQ1Qty gains -2 and TmpQ1Amt gains -150.
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                ' Both operands are Double, so a quarter quantity of zero gives
                                ' Infinity or NaN here instead of raising an error.
                                Q1Rate = TmpQ1Amt / TmpQ1Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q1Rate = TmpQ1Amt / TmpQ1Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q1Rate = TmpQ1Amt / TmpQ1Qty
                            End If
                        ElseIf Rs.Fields(0).Value = ReportMonth(3) Or Rs.Fields(0).Value = ReportMonth(4) Or Rs.Fields(0).Value = ReportMonth(5) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q2Rate = TmpQ2Amt / TmpQ2Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q2Rate = TmpQ2Amt / TmpQ2Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q2Rate = TmpQ2Amt / TmpQ2Qty
                            End If
                        ElseIf Rs.Fields(0).Value = ReportMonth(6) Or Rs.Fields(0).Value = ReportMonth(7) Or Rs.Fields(0).Value = ReportMonth(8) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q3Rate = TmpQ3Amt / TmpQ3Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q3Rate = TmpQ3Amt / TmpQ3Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q3Rate = TmpQ3Amt / TmpQ3Qty
                            End If
                        ElseIf Rs.Fields(0).Value = ReportMonth(9) Or Rs.Fields(0).Value = ReportMonth(10) Or Rs.Fields(0).Value = ReportMonth(11) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q4Rate = TmpQ4Amt / TmpQ4Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                                Q4Rate = TmpQ4Amt / TmpQ4Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("amt").Value
                                    TotalAmt = TotalAmt + Rs.Fields("amt").Value
                                End If
                            End If
                            Q4Rate = TmpQ4Amt / TmpQ4Qty
                        End If

                    Else
                        ' Same quarter and unit logic as above, but the amount is the taxable sum.
                        ' The sign again follows this record's quantity in the chosen unit.
                        If Rs.Fields(0).Value = ReportMonth(0) Or Rs.Fields(0).Value = ReportMonth(1) Or Rs.Fields(0).Value = ReportMonth(2) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q1Rate = TmpQ1Amt / TmpQ1Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q1Rate = TmpQ1Amt / TmpQ1Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ1Qty = TmpQ1Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ1Amt = TmpQ1Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                            End If
                            ' The Q1 rate is taken after whichever unit branch ran, from the
                            ' quarter's running amount and quantity.
                            Q1Rate = TmpQ1Amt / TmpQ1Qty

                        ElseIf Rs.Fields(0).Value = ReportMonth(3) Or Rs.Fields(0).Value = ReportMonth(4) Or Rs.Fields(0).Value = ReportMonth(5) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q2Rate = TmpQ2Amt / TmpQ2Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q2Rate = TmpQ2Amt / TmpQ2Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ2Qty = TmpQ2Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ2Amt = TmpQ2Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                            End If
                            Q2Rate = TmpQ2Amt / TmpQ2Qty

                        ElseIf Rs.Fields(0).Value = ReportMonth(6) Or Rs.Fields(0).Value = ReportMonth(7) Or Rs.Fields(0).Value = ReportMonth(8) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q3Rate = TmpQ3Amt / TmpQ3Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q3Rate = TmpQ3Amt / TmpQ3Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ3Qty = TmpQ3Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ3Amt = TmpQ3Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                            End If
                            Q3Rate = TmpQ3Amt / TmpQ3Qty

                        ElseIf Rs.Fields(0).Value = ReportMonth(9) Or Rs.Fields(0).Value = ReportMonth(10) Or Rs.Fields(0).Value = ReportMonth(11) Then
                            If ReportFilters(10) = "Main" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("qty").Value
                                TotalQty = TotalQty + Rs.Fields("qty").Value
                                If Rs.Fields("qty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q4Rate = TmpQ4Amt / TmpQ4Qty
                            ElseIf ReportFilters(10) = "Alternate" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("altqty").Value
                                TotalQty = TotalQty + Rs.Fields("altqty").Value
                                If Rs.Fields("altqty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                                Q4Rate = TmpQ4Amt / TmpQ4Qty
                            ElseIf ReportFilters(10) = "Sub" Then
                                TmpQ4Qty = TmpQ4Qty + Rs.Fields("subqty").Value
                                TotalQty = TotalQty + Rs.Fields("subqty").Value
                                If Rs.Fields("subqty").Value < 0 Then
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value * (-1)
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value * (-1)
                                Else
                                    TmpQ4Amt = TmpQ4Amt + Rs.Fields("taxable").Value
                                    TotalAmt = TotalAmt + Rs.Fields("taxable").Value
                                End If
                            End If
                            Q4Rate = TmpQ4Amt / TmpQ4Qty
                        End If
                    End If

                    'Assign the Values to Cells Start
                    If ReportFilters(11) = "Y" Then
                        ' Cells start at 2, after name and unit. With amounts on, the layout is
                        ' 2/3 Q1 qty/amt, 4/5 Q2, 6/7 Q3, 8/9 Q4, 10 total qty and 11 total amt.
                        DocumentRowIndex = 2
                        If Not (TmpQ1Qty = 0.0) Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ1Qty, InventorySettings.QtyDecimal)
                        Else
                            ' A zero quarter shows the literal "0" instead of a formatted zero. It
                            ' is still non-empty, so the footer sum includes it.
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ1Amt = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ2Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ2Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ2Amt = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ2Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ3Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ3Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ3Amt = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ3Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ4Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ4Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ4Amt = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ4Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        ' The totals are formatted even when zero, unlike the quarter cells.
                        ReportDocRow(DocumentRowIndex) = FormatValue(TotalQty, InventorySettings.QtyDecimal)
                        DocumentRowIndex = DocumentRowIndex + 1
                        ReportDocRow(DocumentRowIndex) = FormatValue(TotalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        DocumentRowIndex = DocumentRowIndex + 1
                    ElseIf ReportFilters(11) = "N" Then
                        ' Without amounts, cells 2 to 5 hold Q1 to Q4 quantities and cell 6 the
                        ' total quantity. This matches the five quantity columns built earlier.
                        DocumentRowIndex = 2
                        If Not TmpQ1Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ1Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ2Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ2Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ3Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ3Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        If Not TmpQ4Qty = 0.0 Then
                            ReportDocRow(DocumentRowIndex) = FormatValue(TmpQ4Qty, InventorySettings.QtyDecimal)
                        Else
                            ReportDocRow(DocumentRowIndex) = "0"
                        End If
                        DocumentRowIndex = DocumentRowIndex + 1
                        ReportDocRow(DocumentRowIndex) = FormatValue(TotalQty, InventorySettings.QtyDecimal)
                        DocumentRowIndex = DocumentRowIndex + 1
                    End If

                    ' getSubTotalRow gets the list, the row buffer and the current item code as a
                    ' Long before the row is turned into a list item.
                    Call getSubTotalRow(MastList, ReportDocRow, 0, 1, 1, 1, CLng(Rs.Fields("mastercode1").Value))
                    ' A fresh ListViewItem is built from the buffer on every record. Its subitems
                    ' take the cell values at this moment, so later buffer changes do not alter
                    ' it.
                    ReportDocument = New ListViewItem(ReportDocRow)


                    ' The tag begins with the marker text and the item's master name, then adds
                    ' every filter from index 3 onward, each followed by a semicolon.
                    ReportDocument.Tag = "itemSaleTrans;" & MasterData.MasterCode2Name(CLng(Rs.Fields("mastercode1").Value)) & ";"
                    For i = 3 To ReportFilters.Count - 1
                        ReportDocument.Tag = ReportDocument.Tag & ReportFilters(i) & ";"
                    Next

                    ' TMp2 is updated only after the row is rebuilt. This record's code then
                    ' becomes the reference for spotting the next item change.
                    TMp2 = Rs.Fields("mastercode1").Value

                    ' TMp2 was just set to this record's code, so this test passes only if that
                    ' code equals the sentinel. Rows normally reach the list at the next item
                    ' change or after the loop.
                    If (TMp2 = 999999999999999999 Or TMp2 <> Rs.Fields("mastercode1").Value) Then MastList.Items.Add(ReportDocument)
                    Rs.MoveNext()
                Loop
                'Total Row Start
                MastList.Items.Add(ReportDocument)
                ' Same footer accumulation as inside the loop, applied to the final item's cells 2
                ' to 14.
                If Not ReportDocRow(2) = "" Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatValue(CDbl(Throw_Total_Footer(2)) + CDbl(ReportDocRow(2)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(3) = "" Then
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatValue(CDbl(Throw_Total_Footer(3)) + CDbl(ReportDocRow(3)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(4) = "" Then
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatValue(CDbl(Throw_Total_Footer(4)) + CDbl(ReportDocRow(4)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(5) = "" Then
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = FormatValue(CDbl(Throw_Total_Footer(5)) + CDbl(ReportDocRow(5)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(6) = "" Then
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = FormatValue(CDbl(Throw_Total_Footer(6)) + CDbl(ReportDocRow(6)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(7) = "" Then
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = FormatValue(CDbl(Throw_Total_Footer(7)) + CDbl(ReportDocRow(7)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(8) = "" Then
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = FormatValue(CDbl(Throw_Total_Footer(8)) + CDbl(ReportDocRow(8)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(9) = "" Then
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = FormatValue(CDbl(Throw_Total_Footer(9)) + CDbl(ReportDocRow(9)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(10) = "" Then
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = FormatValue(CDbl(Throw_Total_Footer(10)) + CDbl(ReportDocRow(10)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(11) = "" Then
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = FormatValue(CDbl(Throw_Total_Footer(11)) + CDbl(ReportDocRow(11)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(12) = "" Then
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                    Throw_Total_Footer(12) = FormatValue(CDbl(Throw_Total_Footer(12)) + CDbl(ReportDocRow(12)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(13) = "" Then
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = FormatValue(CDbl(Throw_Total_Footer(13)) + CDbl(ReportDocRow(13)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not ReportDocRow(14) = "" Then
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = FormatValue(CDbl(Throw_Total_Footer(14)) + CDbl(ReportDocRow(14)), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
            End If

            ' UpdateFooterTotals receives the list and the accumulated footer array, and its
            ' result replaces the caller's array through the ByRef parameter.
            Throw_Total_Footer = UpdateFooterTotals(MastList, Throw_Total_Footer)
            ' EndUpdate pairs with the BeginUpdate above, so the list redraws once with all rows.
            MastList.EndUpdate()
            ' Both flags are set on normal completion as well as on abort, and the progress bar is
            ' hidden the same way. DoEvents then lets the form repaint.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            '********** RUN THE REPORT NEW END ***************
        End If
    End Sub
End Class
