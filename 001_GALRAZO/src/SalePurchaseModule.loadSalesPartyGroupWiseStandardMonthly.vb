' Builds a ListView report of monthly sales per account group: one row per group, a quantity
' column for each month in the range, an optional amount column beside each, and total columns,
' with running column totals kept in Throw_Total_Footer. Control runs from column setup through a
' loop over groups, then their items, then each item's month rows, and then a per-month summary
' query whose figures add into twelve month accumulators shared by the group's items. After the
' group's last item, the accumulators are written into the row buffer AL by matching column header
' texts, so every column must exist before any row is filled. A session abort flag is checked
' inside the loops.
Imports System.Drawing.Color
Imports ADODB
Imports System.Data.OleDb
Partial Public Class SalePurchaseModule
    ''' <summary>
    ''' ReportFilters is read by position. Items 0 and 1 are the range start and end, and they also
    ''' give the month numbers. Item 2 equal to "Y" turns on the amount columns. Item 6 picks the
    ''' unit column: "Main", "Alternate" or "Sub", and any other value adds none. Throw_Total_Footer
    ''' is indexed like the list columns, and a slot that already holds text is added to rather than
    ''' replaced.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardMonthly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box ticked, a call that finds ReportReload already True rebuilds
        ' nothing. It only sets the two session flags, hides the progress bar and lets pending
        ' window messages run before leaving. ReportReload is set to True just below on every full
        ' run and is passed ByRef, so a later call takes this path until the caller sets the flag
        ' back to False or unticks the box.
        If RefreshReport.Checked = True And ReportReload = True Then
            Common_Procedures.CurrentSession.tmpentercnt = True
            Common_Procedures.CurrentSession.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Party Wise Sales (Monthly)"
        ' Both items and columns are removed because the column set depends on the range, the unit
        ' option and the amount flag. ClearReportLabels receives the header and footer labels and
        ' the footer array before any totals are added into it.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Common_Procedures.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim billno As String = ""
        ' finalCode is 0 until a row of the current group has been read, and after that it holds
        ' an item code. It therefore answers two questions: whether the group has any sales rows,
        ' and which item was read last.
        Dim finalCode As Double = 0
        Dim monthNum As Integer
        Dim Filter_String As String = ""

        monthNum = 0

        ' Filter_String is SQL text, chosen by the company's date type, that is appended as it
        ' stands to the WHERE clauses of both the item-month query and the per-month summary query
        ' further down.
        If Common_Procedures.CurrentSession.Comp_CompanyDateType = Common_Procedures.StandardDateType Then
            Filter_String = Common_Procedures.GetDateFilter(ReportFilters.Item(0), ReportFilters.Item(1))
        Else
            Filter_String = Common_Procedures.GetDateFilterCustom(ReportFilters.Item(0), ReportFilters.Item(1))
        End If

        ' Column positions matter later. Index 0 is the group name, index 1 is the unit column
        ' when one is chosen, the month columns follow in range order, and the totals come last.
        ' The same indexes are used for the cells of AL and for the slots of Throw_Total_Footer.
        MastList.Columns.Add("Account Group Name", 330, HorizontalAlignment.Left)

        ' Only these three exact values add a unit column. With any other value there is no unit
        ' column, and the first month column sits at index 1 instead of 2.
        If ReportFilters.Item(6) = "Main" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(6) = "Alternate" Then
            MastList.Columns.Add(" Alt Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(6) = "Sub" Then
            MastList.Columns.Add(" Sub Unit", 100, HorizontalAlignment.Left)
        End If

        ' Holds up to 25 headings, at indexes 0 to 24. A full twelve months with amounts needs 24
        ' of them, so index 24 is never filled. monthNum is the next free slot and advances once
        ' per heading, so Qty and Amt headings alternate when amounts are on.
        Dim MonthColumnHead(24) As String
        Dim month As Integer
        ' The branch depends only on the month numbers of the two range ends. The third branch
        ' handles a start month from April onward with an end month from January to March: it runs
        ' to December and then restarts at January. The other branches count straight from the
        ' start month to the end month. For example, June (6) to September (9) takes this branch,
        ' January (1) to March (3) the second, and February (2) to May (5) falls through to the
        ' last.
        If Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) > 3 And Common_Procedures.GetMonthNumber(ReportFilters.Item(1)) > 4 Then
            For month = Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) To Common_Procedures.GetMonthNumber(ReportFilters.Item(1))
                ' The fill code later finds each month's cells by exact header text such as "April
                ' Qty.". The heading built here must read exactly that way for the month's figures
                ' to appear in the row.
                MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Qty."
                monthNum = monthNum + 1
                If ReportFilters.Item(2) = "Y" Then
                    MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Amt."
                    monthNum = monthNum + 1
                End If
            Next
        ElseIf Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) < 4 And Common_Procedures.GetMonthNumber(ReportFilters.Item(1)) < 4 Then
            For month = Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) To Common_Procedures.GetMonthNumber(ReportFilters.Item(1))
                MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Qty."
                monthNum = monthNum + 1
                If ReportFilters.Item(2) = "Y" Then
                    MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Amt."
                    monthNum = monthNum + 1
                End If
            Next
        ElseIf Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) > 3 And Common_Procedures.GetMonthNumber(ReportFilters.Item(1)) < 4 Then
            For month = Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) To 12
                MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Qty."
                monthNum = monthNum + 1
                If ReportFilters.Item(2) = "Y" Then
                    MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Amt."
                    monthNum = monthNum + 1
                End If
            Next
            For month = 1 To Common_Procedures.GetMonthNumber(ReportFilters.Item(1))
                MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Qty."
                monthNum = monthNum + 1
                If ReportFilters.Item(2) = "Y" Then
                    MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Amt."
                    monthNum = monthNum + 1
                End If
            Next
        Else
            ' Used for the remaining combinations, such as a start month from January to March
            ' with an end month from April onward. February to May gives February, March, April
            ' and May in that order.
            For month = Common_Procedures.GetMonthNumber(ReportFilters.Item(0)) To Common_Procedures.GetMonthNumber(ReportFilters.Item(1))
                MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Qty."
                monthNum = monthNum + 1
                If ReportFilters.Item(2) = "Y" Then
                    MonthColumnHead(monthNum) = Common_Procedures.GetMonthName(month, False) & " Amt."
                    monthNum = monthNum + 1
                End If
            Next
        End If


        ' Slots that were never filled stay Nothing. Comparing a String with Nothing in Visual
        ' Basic treats it as empty, so only the built headings become columns, and the month
        ' columns stay contiguous and in range order.
        For i As Integer = 0 To UBound(MonthColumnHead)
            If MonthColumnHead(i) <> Nothing Then
                MastList.Columns.Add(MonthColumnHead(i), 70, HorizontalAlignment.Right)
            End If
        Next

        ' The totals follow the last month column, which is exactly where the month-matching
        ' passes leave num once every month cell is filled.
        MastList.Columns.Add("Total Qty", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(2) = "Y" Then
            MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)
        End If

        Call Common_Procedures.PrepareListView(MastList)
        Dim num As Integer = 0
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called once all columns exist, with this report's name as the key.
        Call Common_Procedures.ApplyColumnLayout("SalesPartyGroupWiseStandardMonthly", MastList)

        ' AL is the single row buffer reused for every group. A ListViewItem built from it takes
        ' its cells in index order, so each value must sit at the index of its column. Its 101
        ' slots exceed the 28 columns this report can reach at most: group, unit, 24 month columns
        ' and two totals.
        Dim AL(100) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim itemIndex As Integer = 0
        Dim itemName As String = ""
        Dim qty1 As Double = 0
        Dim qty2 As Double = 0
        Dim qty As Double = 0
        Dim Amt1 As Double = 0
        Dim Amt2 As Double = 0
        Dim Amt As Double = 0
        ' Every way out of the method after this point calls EndUpdate first: both abort exits and
        ' the normal end.
        MastList.BeginUpdate()

        Dim Groupname As String = ""
        Dim MainUnit As String = ""
        Dim AltUnit As String = ""
        Dim SubUnit As String = ""

        Dim totalamt As Double = 0
        Dim totalqty As Double = 0

        ' Twelve quantity/amount pairs, one per calendar month, chosen by month number rather than
        ' by position in the range. They are zeroed when a group starts and hold the sum over all
        ' of that group's items.
        Dim AprQty As Double = 0
        Dim AprAmt As Double = 0
        Dim MayQty As Double = 0
        Dim MayAmt As Double = 0
        Dim JunQty As Double = 0
        Dim JunAmt As Double = 0
        Dim JulQty As Double = 0
        Dim JulAmt As Double = 0
        Dim AugQty As Double = 0
        Dim AugAmt As Double = 0
        Dim SepQty As Double = 0
        Dim SepAmt As Double = 0
        Dim OctQty As Double = 0
        Dim OctAmt As Double = 0
        Dim NovQty As Double = 0
        Dim NovAmt As Double = 0
        Dim DecQty As Double = 0
        Dim DecAmt As Double = 0
        Dim JanQty As Double = 0
        Dim JanAmt As Double = 0
        Dim FebQty As Double = 0
        Dim FebAmt As Double = 0
        Dim MarQty As Double = 0
        Dim MarAmt As Double = 0
        Dim MonthNo As Integer = Common_Procedures.GetMonthNumber(ReportFilters.Item(0))
        Dim MonthNo2 As Integer = Common_Procedures.GetMonthNumber(ReportFilters.Item(1))
        ' Shows the two range values exactly as ReportFilters holds them.
        Lbl_Header5.Text = "From : " & ReportFilters.Item(0) & " To : " & ReportFilters.Item(1)
        Dim SelectMasters As String = ""
        ' Groups are master1 rows of type 1 with a non-zero parent, in name order, so the report
        ' rows come out sorted by group name.
        SelectMasters = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name"
        Dim dt_groups1 As New ADODB.Recordset
        dt_groups1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SelectMasters, 1)

        ' The counter starts at 1 and is read before it is increased, so the bar shows the share
        ' of groups reached, including the current one.
        Common_Procedures.ProgressCounter = 1
        Do While dt_groups1.EOF = False
            ' On cancel this leaves at once, ending the list update first.
            If Common_Procedures.CurrentSession.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' Example with three groups: 1/3*100, 2/3*100 and 3/3*100 give 33.3, 66.7 and 100.
            ' Stored in the Integer Value property, these become 33, 67 and 100.
            PrgressBar.Value = (Common_Procedures.ProgressCounter / dt_groups1.RecordCount) * 100
            Common_Procedures.ProgressCounter = Common_Procedures.ProgressCounter + 1
            Dim groups1Code As String
            ' Selects the group's items: master1 rows of type 2 whose parent is this group and
            ' whose code appears as v150 on some tran2 row with trantype 1 and vchtype 9 or 3. The
            ' group code is joined into the SQL text as it stands.
            groups1Code = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (9,3)) and parentgrp in (" & dt_groups1.Fields("code").Value & ")"
            Dim dts As New ADODB.Recordset
            dts = AppGlobals.QueryExecutor.RunSqlQueryReturn(groups1Code, 1)
            ' A group with no such items adds no row and leaves the accumulators untouched.
            If dts.RecordCount > 0 Then
                ' The month figures are gathered across all items of the group and start from zero.
                finalCode = 0 : Groupname = "" : MainUnit = "" : AltUnit = "" : SubUnit = ""
                AprQty = 0 : AprAmt = 0 : MayQty = 0 : MayAmt = 0 : JunQty = 0 : JunAmt = 0 : JulQty = 0 : JulAmt = 0
                AugQty = 0 : AugAmt = 0 : SepQty = 0 : SepAmt = 0 : OctQty = 0 : OctAmt = 0 : NovQty = 0 : NovAmt = 0
                DecQty = 0 : DecAmt = 0 : JanQty = 0 : JanAmt = 0 : FebQty = 0 : FebAmt = 0 : MarQty = 0 : MarAmt = 0
                ' itemNo counts the items read so far. It equals dts.RecordCount only on the
                ' group's last item, and that equality is what lets the write block after the
                ' month loop run.
                Dim itemNo As Integer = 0
                Do While dts.EOF = False
                    itemNo = itemNo + 1
                    Dim SelectCommand As String
                    ' Builds one query per item that lists its sales rows by month. The month is
                    ' the first column in both forms, so Fields(0) reads it for either database
                    ' type. Only the non-Acc_Model form names the column month, which is why the
                    ' Acc_Model branches further down read it by position.
                    SelectCommand = " select * from ( select  "

                    If Database_Settings.DatabaseType = "Acc_Model" Then
                        SelectCommand = SelectCommand & "  DatePart('m',dated),"
                    Else
                        SelectCommand = SelectCommand & "  DatePart(M,dated) as month,"
                    End If

                    ' iname and the chosen unit name come from master1 through correlated
                    ' subqueries on v80 and on v4, v7 or v10. Only the unit subquery matching item
                    ' 6 is added, so the row carries exactly one of munit, aunit or sunit.
                    SelectCommand = SelectCommand & "  mastercode2,v80,(select name from master1 as m where m.code=tran2.v80 and v80=" & dts.Fields("code").Value & ") as iname"
                    If ReportFilters.Item(6) = "Main" Then
                        SelectCommand = SelectCommand & "  ,(select name from master1 as m where m.code=tran2.v4 and v80=" & dts.Fields("code").Value & ") as munit"
                    End If
                    If ReportFilters.Item(6) = "Alternate" Then
                        SelectCommand = SelectCommand & "  ,(select name from master1 as m where m.code=tran2.v7 and v80=" & dts.Fields("code").Value & ") as aunit"
                    End If
                    If ReportFilters.Item(6) = "Sub" Then
                        SelectCommand = SelectCommand & "  ,(select name from master1 as m where m.code=tran2.v10 and v80=" & dts.Fields("code").Value & ") as sunit"
                    End If

                    ' Lists only trantype 1 rows of vchtype 9 or 3 for this one item that pass the
                    ' date filter.
                    SelectCommand = SelectCommand & "  from tran2 where vchtype in(9,3)  and trantype=1 and " & Filter_String & " and v80=" & dts.Fields("code").Value & ""
                    ' Grouping by item, unit, mastercode2 and month gives one row per distinct
                    ' combination. The same month therefore appears once for every mastercode2 or
                    ' unit value that has rows in it. For example, two different mastercode2
                    ' values in April give two April rows.
                    SelectCommand = SelectCommand & "  group by v80"

                    If ReportFilters.Item(6) = "Main" Then
                        SelectCommand = SelectCommand & " ,v4"
                    End If
                    If ReportFilters.Item(6) = "Alternate" Then
                        SelectCommand = SelectCommand & "  ,v7"
                    End If
                    If ReportFilters.Item(6) = "Sub" Then
                        SelectCommand = SelectCommand & "  ,v10"
                    End If

                    SelectCommand = SelectCommand & " ,mastercode2,"

                    If Database_Settings.DatabaseType = "Acc_Model" Then
                        SelectCommand = SelectCommand & " DatePart('m',dated) "
                    Else
                        SelectCommand = SelectCommand & " DatePart(M,dated) "
                    End If

                    ' The outer select exists so the computed iname can be used in the ORDER BY
                    ' clause.
                    SelectCommand = SelectCommand & " ) as mm order by iname"

                    ' Months already added for this item; several rows can carry the same month.
                    Dim doneMonths As String = ";"
                    ' finalCode keeps the group's sales flag and is moved to this item, so the item-change
                    ' branch below does not flush figures that are still being gathered for the group.
                    If finalCode <> 0 Then finalCode = dts.Fields("code").Value
                    Dim dtSold As New ADODB.Recordset
                    dtSold = AppGlobals.QueryExecutor.RunSqlQueryReturn(SelectCommand, 1)
                    Do While dtSold.EOF = False

                        ' Checked once per month row as well as once per group, so a cancel takes
                        ' effect part-way through an item.
                        If Common_Procedures.CurrentSession.reportAbort = True Then
                            MastList.EndUpdate()
                            PrgressBar.Visible = False
                            Exit Sub
                        End If

                        ' finalCode holds the code of the item last read, and the accumulators hold
                        ' the group's figures so far. When a row for a different item arrives, the held figures
                        ' are written into AL and added to the footer totals. Every accumulator is
                        ' then zeroed before this row's figures are added. finalCode is 0 until
                        ' the first row has been read, so the very first row never takes this
                        ' branch.
                        If finalCode <> 0 And finalCode <> dtSold.Fields("v80").Value Then
                            ' Cells 0 to 20 are emptied so that no value from the previous row is
                            ' carried into a cell this row does not fill.
                            AL(0) = "" : AL(1) = "" : AL(2) = "" : AL(3) = "" : AL(4) = "" : AL(5) = ""
                            AL(6) = "" : AL(7) = "" : AL(8) = "" : AL(9) = "" : AL(10) = "" : AL(11) = ""
                            AL(12) = "" : AL(13) = "" : AL(14) = "" : AL(15) = "" : AL(16) = "" : AL(17) = ""
                            AL(18) = "" : AL(19) = "" : AL(20) = ""
                            ' num is the write cursor into AL and Throw_Total_Footer. It starts at
                            ' the group-name cell and moves one step for each cell written.
                            num = 0
                            AL(num) = Groupname
                            num = num + 1
                            'here Add Mainunit/SubUnit/Alternateunit
                            If ReportFilters.Item(6) = "Main" Then
                                AL(num) = MainUnit
                                num = num + 1
                            ElseIf ReportFilters.Item(6) = "Alternate" Then
                                AL(num) = AltUnit
                                num = num + 1
                            ElseIf ReportFilters.Item(6) = "Sub" Then
                                AL(num) = SubUnit
                                num = num + 1
                            End If

                            ' The 25 passes exist because the checks inside one pass run in
                            ' April-to-March order, while the columns run in range order. Example:
                            ' February to May with Main units and amounts puts Feb Qty at column 2
                            ' through May Amt at column 9. Pass one matches Feb Qty, Feb Amt, Mar
                            ' Qty and Mar Amt, leaving num at 6. Pass two matches the April and
                            ' May columns, leaving num at 10 on Total Qty, where later passes
                            ' match nothing.
                            For i As Integer = 0 To UBound(MonthColumnHead)
                                If MastList.Columns(num).Text = "April Qty." Then
                                    AL(num) = NumberToWords.FormatValue(AprQty, 2)
                                    ' A blank footer slot is seeded with 0 before its first
                                    ' addition. Len(Trim(...)) returns 0 for Nothing as well as
                                    ' for spaces, so a slot that has never been written is also
                                    ' covered.
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    ' The + with a Double makes Visual Basic read the footer text
                                    ' as a number before adding, and FormatValue turns the sum
                                    ' back into text. The slot thus carries the running total of
                                    ' column num across all groups.
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AprQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "April Amt." Then
                                        AL(num) = NumberToWords.FormatValue(AprAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AprAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "May Qty." Then
                                    AL(num) = NumberToWords.FormatValue(MayQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MayQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "May Amt." Then
                                        AL(num) = NumberToWords.FormatValue(MayAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MayAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "June Qty." Then
                                    AL(num) = NumberToWords.FormatValue(JunQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JunQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "June Amt." Then
                                        AL(num) = NumberToWords.FormatValue(JunAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JunAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "July Qty." Then
                                    AL(num) = NumberToWords.FormatValue(JulQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JulQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "July Amt." Then
                                        AL(num) = NumberToWords.FormatValue(JulAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JulAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "August Qty." Then
                                    AL(num) = NumberToWords.FormatValue(AugQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AugQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "August Amt." Then
                                        AL(num) = NumberToWords.FormatValue(AugAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AugAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "September Qty." Then
                                    AL(num) = NumberToWords.FormatValue(SepQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + SepQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "September Amt." Then
                                        AL(num) = NumberToWords.FormatValue(SepAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + SepAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "October Qty." Then
                                    AL(num) = NumberToWords.FormatValue(OctQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + OctQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "October Amt." Then
                                        AL(num) = NumberToWords.FormatValue(OctAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + OctAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "November Qty." Then
                                    AL(num) = NumberToWords.FormatValue(NovQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + NovQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "November Amt." Then
                                        AL(num) = NumberToWords.FormatValue(NovAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + NovAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "December Qty." Then
                                    AL(num) = NumberToWords.FormatValue(DecQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + DecQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "December Amt." Then
                                        AL(num) = NumberToWords.FormatValue(DecAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + DecAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "January Qty." Then
                                    AL(num) = NumberToWords.FormatValue(JanQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JanQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "January Amt." Then
                                        AL(num) = NumberToWords.FormatValue(JanAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JanAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "February Qty." Then
                                    AL(num) = NumberToWords.FormatValue(FebQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + FebQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "February Amt." Then
                                        AL(num) = NumberToWords.FormatValue(FebAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + FebAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                                If MastList.Columns(num).Text = "March Qty." Then
                                    AL(num) = NumberToWords.FormatValue(MarQty, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MarQty, 2)
                                    num = num + 1
                                End If
                                If ReportFilters.Item(2) = "Y" Then
                                    If MastList.Columns(num).Text = "March Amt." Then
                                        AL(num) = NumberToWords.FormatValue(MarAmt, 2)
                                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                            Throw_Total_Footer(num) = 0
                                        End If
                                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MarAmt, 2)
                                        num = num + 1
                                    End If
                                End If
                            Next

                            ' All twelve months are summed, whatever columns are shown. A month
                            ' that no listed row carries stays at zero and adds nothing.
                            totalqty = AprQty + MayQty + JunQty + JulQty + AugQty + SepQty + OctQty + NovQty + DecQty + JanQty + FebQty + MarQty
                            totalamt = AprAmt + MayAmt + JunAmt + JulAmt + AugAmt + SepAmt + OctAmt + NovAmt + DecAmt + JanAmt + FebAmt + MarAmt

                            AL(num) = NumberToWords.FormatValue(totalqty, 2)
                            If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                Throw_Total_Footer(num) = 0
                            End If
                            Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + totalqty, 2)
                            num = num + 1

                            ' The amount total cell and its footer slot exist only with amounts
                            ' on. Otherwise num stops right after Total Qty.
                            If ReportFilters.Item(2) = "Y" Then
                                AL(num) = NumberToWords.FormatValue(totalamt, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + totalamt, 2)
                                num = num + 1
                            End If
                            Common_Procedures.FormatListRow(MastList, AL, 0, 1, 1, 1, dts.Fields("code").Value)

                            Dim lvi As New ListViewItem(AL)
                            Groupname = ""
                            MainUnit = ""
                            AltUnit = ""
                            SubUnit = ""
                            AprQty = 0
                            AprAmt = 0
                            MayQty = 0
                            MayAmt = 0
                            JunQty = 0
                            JunAmt = 0
                            JulQty = 0
                            JulAmt = 0
                            AugQty = 0
                            AugAmt = 0
                            SepQty = 0
                            SepAmt = 0
                            OctQty = 0
                            OctAmt = 0
                            NovQty = 0
                            NovAmt = 0
                            DecQty = 0
                            DecAmt = 0
                            JanQty = 0
                            JanAmt = 0
                            FebQty = 0
                            FebAmt = 0
                            MarQty = 0
                            MarAmt = 0

                            ' Clearing every figure here lets the row being read start a fresh set
                            ' of sums.
                            totalqty = 0
                            totalamt = 0
                            qty1 = 0
                            qty2 = 0
                            qty = 0
                            Amt1 = 0
                            Amt2 = 0
                            Amt = 0
                        End If
                        Dim SelectCommand1 As String

                        ' The inner query groups by voucher and item. It sums v145 into the
                        ' quantity figures and v151 into the amount figures, separately for
                        ' vchtype 9 (sale) and vchtype 3 (sale return). The outer query adds the
                        ' per-voucher sums into one row per item. Rows are selected by item code,
                        ' month number and the report's date filter.
                        SelectCommand1 = "   select v80,sum(saleqty1) as saleqty,sum(saleReturnqty1) as saleReturnqty,sum(saleamt1) as saleamt,sum(saleReturnamt1) as saleReturnamt"
                        SelectCommand1 = SelectCommand1 & "   from (select v80,"

                        ' Each correlated sum covers all tran2 rows of the same voucher (vchcode)
                        ' with the given vchtype, item and month number. The item code and the
                        ' month come from the current item-month row.
                        SelectCommand1 = SelectCommand1 & "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9  and v80=" & dtSold.Fields("v80").Value & " and "
                        ' For Acc_Model the month column of that row has no name, so it is read by
                        ' position. Both forms hold the same month value.
                        If Database_Settings.DatabaseType = "Acc_Model" Then
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields(0).Value & ""
                        Else
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields("month").Value & ""
                        End If
                        SelectCommand1 = SelectCommand1 & "  )as saleqty1 ,"

                        SelectCommand1 = SelectCommand1 & "  (select sum(v145) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3  and v80=" & dtSold.Fields("v80").Value & " and"
                        If Database_Settings.DatabaseType = "Acc_Model" Then
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields(0).Value & ""
                        Else
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields("month").Value & ""
                        End If
                        SelectCommand1 = SelectCommand1 & "  )as saleReturnqty1 ,"

                        SelectCommand1 = SelectCommand1 & "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=9  and v80=" & dtSold.Fields("v80").Value & " and "
                        If Database_Settings.DatabaseType = "Acc_Model" Then
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields(0).Value & ""
                        Else
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields("month").Value & ""
                        End If
                        SelectCommand1 = SelectCommand1 & "   )as saleamt1 ,"

                        SelectCommand1 = SelectCommand1 & "   (select sum(v151) from tran2 as t where t.vchcode=tran2.vchcode and vchtype=3  and v80=" & dtSold.Fields("v80").Value & " and "
                        If Database_Settings.DatabaseType = "Acc_Model" Then
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields(0).Value & ""
                        Else
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields("month").Value & ""
                        End If
                        SelectCommand1 = SelectCommand1 & " )as saleReturnamt1"

                        ' The rows that drive the inner select are trantype 1 sale or return rows
                        ' of this item in this month that also pass Filter_String. After grouping
                        ' by vchcode and v80, there is one row per voucher.
                        SelectCommand1 = SelectCommand1 & "   from tran2 where trantype=1 and vchtype in (9,3) and v80=" & dtSold.Fields("v80").Value & " and"
                        If Database_Settings.DatabaseType = "Acc_Model" Then
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields(0).Value & ""
                        Else
                            SelectCommand1 = SelectCommand1 & " month(dated)=" & dtSold.Fields("month").Value & ""
                        End If
                        SelectCommand1 = SelectCommand1 & " and " & Filter_String & "  group by vchcode,v80) as v "
                        ' With v80 fixed to one code, the outer grouping returns at most one row,
                        ' so the loop below adds figures once or not at all.
                        SelectCommand1 = SelectCommand1 & "   group by v80"

                        Dim dtSold1 As New ADODB.Recordset
                        dtSold1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SelectCommand1, 1)

                        ' A month's figures are added only the first time that month appears for
                        ' the item. Example: with rows April/A, April/B and May/A, where A and B
                        ' are mastercode2 values, the first April row finds no ";4;" in ";" and
                        ' adds; the second finds ";4;" and skips; the May row adds. The summary
                        ' query does not split by mastercode2, so a second addition would count
                        ' April twice. The enclosing semicolons keep month 1 from matching inside
                        ' ";11;".
                        Do While dtSold1.EOF = False And InStr(doneMonths, ";" & dtSold.Fields(0).Value & ";") = 0
                            ' The four parts are zeroed for each row, so a NULL sum, which
                            ' IsDBNull catches, counts as 0 instead of keeping the previous value.
                            qty1 = 0
                            qty2 = 0
                            Amt1 = 0
                            Amt2 = 0
                            If IsDBNull(dtSold1.Fields("saleqty").Value) = False Then
                                qty1 = dtSold1.Fields("saleqty").Value
                            End If
                            If IsDBNull(dtSold1.Fields("saleReturnqty").Value) = False Then
                                qty2 = dtSold1.Fields("saleReturnqty").Value
                            End If
                            ' Quantity adds the sale and return sums, while amount subtracts the
                            ' return sum from the sale sum. Example: saleqty 5 and saleReturnqty
                            ' -2 give qty 3; saleamt 1000 and saleReturnamt 150 give Amt 850.
                            qty = qty1 + qty2

                            If IsDBNull(dtSold1.Fields("saleamt").Value) = False Then
                                Amt1 = dtSold1.Fields("saleamt").Value
                            End If
                            If IsDBNull(dtSold1.Fields("saleReturnamt").Value) = False Then
                                Amt2 = dtSold1.Fields("saleReturnamt").Value
                            End If
                            Amt = Amt1 - Amt2

                            'Sales Return Add in Sale
                            If Database_Settings.DatabaseType = "Acc_Model" Then
                                If dtSold.Fields(0).Value = 4 Then
                                    AprQty = AprQty + (qty * -1)
                                    AprAmt = AprAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 5 Then
                                    MayQty = MayQty + (qty * -1)
                                    MayAmt = MayAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 6 Then
                                    JunQty = JunQty + (qty * -1)
                                    JunAmt = JunAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 7 Then
                                    JulQty = JulQty + (qty * -1)
                                    JulAmt = JulAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 8 Then
                                    AugQty = AugQty + (qty * -1)
                                    AugAmt = AugAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 9 Then
                                    SepQty = SepQty + (qty * -1)
                                    SepAmt = SepAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 10 Then
                                    OctQty = OctQty + (qty * -1)
                                    OctAmt = OctAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 11 Then
                                    NovQty = NovQty + (qty * -1)
                                    NovAmt = NovAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 12 Then
                                    DecQty = DecQty + (qty * -1)
                                    DecAmt = DecAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 1 Then
                                    JanQty = JanQty + (qty * -1)
                                    JanAmt = JanAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 2 Then
                                    FebQty = FebQty + (qty * -1)
                                    FebAmt = FebAmt + (Amt)
                                ElseIf dtSold.Fields(0).Value = 3 Then
                                    MarQty = MarQty + (qty * -1)
                                    MarAmt = MarAmt + (Amt)
                                End If
                            Else
                                If dtSold.Fields("month").Value = 4 Then
                                    AprQty = AprQty + (qty * -1)
                                    AprAmt = AprAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 5 Then
                                    MayQty = MayQty + (qty * -1)
                                    MayAmt = MayAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 6 Then
                                    JunQty = JunQty + (qty * -1)
                                    JunAmt = JunAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 7 Then
                                    JulQty = JulQty + (qty * -1)
                                    JulAmt = JulAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 8 Then
                                    AugQty = AugQty + (qty * -1)
                                    AugAmt = AugAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 9 Then
                                    SepQty = SepQty + (qty * -1)
                                    SepAmt = SepAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 10 Then
                                    OctQty = OctQty + (qty * -1)
                                    OctAmt = OctAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 11 Then
                                    NovQty = NovQty + (qty * -1)
                                    NovAmt = NovAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 12 Then
                                    DecQty = DecQty + (qty * -1)
                                    DecAmt = DecAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 1 Then
                                    JanQty = JanQty + (qty * -1)
                                    JanAmt = JanAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 2 Then
                                    FebQty = FebQty + (qty * -1)
                                    FebAmt = FebAmt + (Amt)
                                ElseIf dtSold.Fields("month").Value = 3 Then
                                    MarQty = MarQty + (qty * -1)
                                    MarAmt = MarAmt + (Amt)
                                End If
                            End If
                            dtSold1.MoveNext()
                        Loop

                        ' finalCode now holds this item's code. That marks the group as having
                        ' sales for the row-adding check after the item loop.
                        finalCode = dtSold.Fields("v80").Value
                        ' Example: after an April (4) row, ";" becomes ";4;", and a May row then
                        ' makes it ";4;5;". doneMonths is declared inside the item loop with an
                        ' initial value, so each item starts again from ";".
                        doneMonths = doneMonths & dtSold.Fields(0).Value & ";"
                        ' itemIndex ends as the code of the last item row read in the group, and
                        ' it is written into that group's list tag.
                        If IsDBNull(dtSold.Fields("v80").Value) = False Then itemIndex = dtSold.Fields("v80").Value
                        ' The group name is copied on every row, and it is what fills column 0 of
                        ' AL.
                        If IsDBNull(dt_groups1.Fields("name").Value) = False Then Groupname = dt_groups1.Fields("name").Value

                        ' Each option reads only the field that its own query variant added. The
                        ' last non-NULL unit name read for the group is the one shown in the unit
                        ' column.
                        If ReportFilters.Item(6) = "Main" Then
                            If IsDBNull(dtSold.Fields("munit").Value) = False Then MainUnit = dtSold.Fields("munit").Value
                        End If
                        If ReportFilters.Item(6) = "Alternate" Then
                            If IsDBNull(dtSold.Fields("aunit").Value) = False Then AltUnit = dtSold.Fields("aunit").Value
                        End If
                        If ReportFilters.Item(6) = "Sub" Then
                            If IsDBNull(dtSold.Fields("sunit").Value) = False Then SubUnit = dtSold.Fields("sunit").Value
                        End If


                        dtSold.MoveNext()
                    Loop
                    ' This runs after the group's last item has been read. It writes the accumulated
                    ' figures into AL and adds them to the footer totals. The accumulators keep
                    ' their values here; they are zeroed when the next group starts.
                    If finalCode <> 0 And itemNo = dts.RecordCount Then
                        ' Same blanking as in the item-change branch, so only this group's values
                        ' reach the row.
                        AL(0) = "" : AL(1) = "" : AL(2) = "" : AL(3) = "" : AL(4) = "" : AL(5) = ""
                        AL(6) = "" : AL(7) = "" : AL(8) = "" : AL(9) = "" : AL(10) = "" : AL(11) = ""
                        AL(12) = "" : AL(13) = "" : AL(14) = "" : AL(15) = "" : AL(16) = "" : AL(17) = ""
                        AL(18) = "" : AL(19) = "" : AL(20) = ""
                        num = 0
                        AL(num) = Groupname
                        num = num + 1
                        'here Add Mainunit/SubUnit/Alternateunit
                        If ReportFilters.Item(6) = "Main" Then
                            AL(num) = MainUnit
                            num = num + 1
                        ElseIf ReportFilters.Item(6) = "Alternate" Then
                            AL(num) = AltUnit
                            num = num + 1
                        ElseIf ReportFilters.Item(6) = "Sub" Then
                            AL(num) = SubUnit
                            num = num + 1
                        End If


                        ' Same pass-and-match fill as the item-change branch. It makes up to 25
                        ' passes over the April-to-March checks, and each match writes the
                        ' accumulator into AL at num, adds it into the footer slot and advances
                        ' num.
                        For i As Integer = 0 To UBound(MonthColumnHead)
                            If MastList.Columns(num).Text = "April Qty." Then
                                AL(num) = NumberToWords.FormatValue(AprQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AprQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "April Amt." Then
                                    AL(num) = NumberToWords.FormatValue(AprAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AprAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "May Qty." Then
                                AL(num) = NumberToWords.FormatValue(MayQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MayQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "May Amt." Then
                                    AL(num) = NumberToWords.FormatValue(MayAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MayAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "June Qty." Then
                                AL(num) = NumberToWords.FormatValue(JunQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JunQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "June Amt." Then
                                    AL(num) = NumberToWords.FormatValue(JunAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JunAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "July Qty." Then
                                AL(num) = NumberToWords.FormatValue(JulQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JulQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "July Amt." Then
                                    AL(num) = NumberToWords.FormatValue(JulAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JulAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "August Qty." Then
                                AL(num) = NumberToWords.FormatValue(AugQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AugQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "August Amt." Then
                                    AL(num) = NumberToWords.FormatValue(AugAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + AugAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "September Qty." Then
                                AL(num) = NumberToWords.FormatValue(SepQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + SepQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "September Amt." Then
                                    AL(num) = NumberToWords.FormatValue(SepAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + SepAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "October Qty." Then
                                AL(num) = NumberToWords.FormatValue(OctQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + OctQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "October Amt." Then
                                    AL(num) = NumberToWords.FormatValue(OctAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + OctAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "November Qty." Then
                                AL(num) = NumberToWords.FormatValue(NovQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + NovQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "November Amt." Then
                                    AL(num) = NumberToWords.FormatValue(NovAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + NovAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "December Qty." Then
                                AL(num) = NumberToWords.FormatValue(DecQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + DecQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "December Amt." Then
                                    AL(num) = NumberToWords.FormatValue(DecAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + DecAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "January Qty." Then
                                AL(num) = NumberToWords.FormatValue(JanQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JanQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "January Amt." Then
                                    AL(num) = NumberToWords.FormatValue(JanAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + JanAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "February Qty." Then
                                AL(num) = NumberToWords.FormatValue(FebQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + FebQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "February Amt." Then
                                    AL(num) = NumberToWords.FormatValue(FebAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + FebAmt, 2)
                                    num = num + 1
                                End If
                            End If
                            If MastList.Columns(num).Text = "March Qty." Then
                                AL(num) = NumberToWords.FormatValue(MarQty, 2)
                                If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                    Throw_Total_Footer(num) = 0
                                End If
                                Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MarQty, 2)
                                num = num + 1
                            End If
                            If ReportFilters.Item(2) = "Y" Then
                                If MastList.Columns(num).Text = "March Amt." Then
                                    AL(num) = NumberToWords.FormatValue(MarAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                        Throw_Total_Footer(num) = 0
                                    End If
                                    Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + MarAmt, 2)
                                    num = num + 1
                                End If
                            End If
                        Next

                        ' These totals are also added into the footer, so the Total Qty footer
                        ' ends as the sum of every group's total quantity.
                        totalqty = AprQty + MayQty + JunQty + JulQty + AugQty + SepQty + OctQty + NovQty + DecQty + JanQty + FebQty + MarQty
                        totalamt = AprAmt + MayAmt + JunAmt + JulAmt + AugAmt + SepAmt + OctAmt + NovAmt + DecAmt + JanAmt + FebAmt + MarAmt

                        AL(num) = NumberToWords.FormatValue(totalqty, 2)
                        If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                            Throw_Total_Footer(num) = 0
                        End If
                        Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + totalqty, 2)
                        num = num + 1

                        If ReportFilters.Item(2) = "Y" Then
                            AL(num) = NumberToWords.FormatValue(totalamt, 2)
                            If Len(Trim(Throw_Total_Footer(num))) = 0 Then
                                Throw_Total_Footer(num) = 0
                            End If
                            Throw_Total_Footer(num) = NumberToWords.FormatValue(Throw_Total_Footer(num) + totalamt, 2)
                            num = num + 1
                        End If

                    End If

                    dts.MoveNext()
                Loop

                ' This adds one list row per group that has sales in range, holding the cells AL carries
                ' after the item loop.
                If finalCode <> 0 Then
                    ' FormatListRow receives AL together with the group's code before AL is turned
                    ' into the list item.
                    Common_Procedures.FormatListRow(MastList, AL, 0, 1, 1, 1, dt_groups1.Fields("Code").Value)

                    Dim lvi1 As New ListViewItem(AL)

                    ' The tag packs the report key, the two range values, the unit option, the
                    ' amount flag and itemIndex, each followed by ";". Example: range values F and
                    ' T, Main units, amounts on and last item 57 give
                    ' "SalesPartyGroupWiseStandardMonthly12;F;T;Main;Y;57;".
                    lvi1.Tag = "SalesPartyGroupWiseStandardMonthly12" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(2) & ";" & itemIndex & ";"
                    MastList.Items.Add(lvi1)
                End If

            End If

            dt_groups1.MoveNext()
        Loop
        ' Ends the batch update begun before the group loop, so the filled list is drawn.
        MastList.EndUpdate()

        ' Both session flags end as True, the same state the early exit at the top leaves.
        ' DoEvents then lets the hidden bar and the list repaint before the method returns.
        Common_Procedures.CurrentSession.tmpentercnt = True
        Common_Procedures.CurrentSession.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
