' Builds a columnar monthly summary in a ListView, with one row per account showing its opening
' balance, a debit and a credit column for each month of the chosen period, and a closing balance.
' When the refresh box is ticked and a report is already loaded, the call only sets the abort
' flags and hides the progress bar. Otherwise it first adds the column headers from the from and
' to dates. It then runs one grouped query to list the accounts, and for each account runs an
' opening-balance query and a month-grouped debit and credit query. Each row is filled by matching
' column header text, and the running footer totals are added into Throw_Total_Footer.
' ReportFilters is read by position: 0 is the selection mode, 1 the group name, 2 the account or
' category name, 3 the from date and 4 the to date.
Imports ADODB

Partial Public Class AccRepModule


    ''' <summary>
    ''' Fills MastList and the header and footer labels for the monthly columnar summary.
    ''' ReportReload acts as an in/out flag: a full build sets it to True, so a later call with
    ''' RefreshReport ticked skips the rebuild. Throw_Total_Footer is passed ByRef because the
    ''' method both adds into its slots and replaces the whole array with the result of
    ''' Display_Grid_Footer.
    ''' </summary>
    Public Sub loadMonthlysummaryColumnar(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim K As Double
        ' Each month has a debit variable (for example Janamt) and a credit variable (for example
        ' JanCramt). They are reset to zero for every account, and only the month rows returned by
        ' the per-account query overwrite them.
        Dim Janamt As Double
        Dim JanCramt As Double
        Dim Febamt As Double
        Dim FebCramt As Double
        Dim Maramt As Double
        Dim MarCramt As Double
        Dim Apramt As Double
        Dim AprCramt As Double
        Dim Mayamt As Double
        Dim MayCramt As Double
        Dim Junamt As Double
        Dim JunCramt As Double
        Dim Julamt As Double
        Dim JulCramt As Double
        Dim Augamt As Double
        Dim AugCramt As Double
        Dim Sepamt As Double
        Dim SepCramt As Double
        Dim Octamt As Double
        Dim OctCramt As Double
        Dim Novamt As Double
        Dim NovCramt As Double
        Dim Decamt As Double
        Dim DecCramt As Double
        Dim Totamt As Double
        Dim Dramt As Double
        Dim Cramt As Double
        Dim later_brnch As String
        Dim later_Cond As String
        Dim temp As String
        Dim frdate As String
        Dim I1 As Integer
        Dim I2 As Integer
        Dim mon As Integer
        Dim findVchtype As String
        Dim findVchtype1 As String
        Dim switchCnt As Integer
        Dim Opnbal As Double
        ' Short-circuit path: a report is already on screen and refresh is ticked. No queries run
        ' here; only the abort flags and the progress bar change, and DoEvents lets the hidden bar
        ' repaint at once.
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work so that the next call with RefreshReport ticked takes the
            ' short-circuit branch above.
            ReportReload = True
            LableHading.Text = "Monthly Summary (Columnar)"
            ' Columns are cleared as well as items, because the set of month columns depends on
            ' the date range and is rebuilt below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Receives the same footer array that the row loop later adds into, so any slot it
            ' leaves blank is set to zero in that loop before the first addition.
            Call FillReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' later_brnch starts with " and ", so it can be appended after any existing condition.
            ' It stays empty for "ALL", which leaves every query unrestricted by seriescode. Only
            ' the second argument to ReportCode2List differs between the ONE and GROUP cases.
            later_brnch = ""
            If ReportOptions.ReportBranchName <> "ALL" Then
                If ReportOptions.ReportBranchGroup = "ONE" Then
                    later_brnch = later_brnch + " and seriescode in (" + ReportCode2List(ReportOptions.ReportBranchName, False) + " ) "
                ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                    later_brnch = later_brnch + " and seriescode in (" + ReportCode2List(ReportOptions.ReportBranchName, True) + " ) "
                End If
            End If
            ' Two forms of the same exclusion list. findVchtype1 has no leading "and" and is used
            ' after a "t2.", "m." or "and" prefix. findVchtype carries its own "and" and is
            ' appended after a condition. When the job-work setting is off, type 39 is excluded as
            ' well.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                findVchtype1 = "vchtype not in( 26,27,30,31,32,36)"
                findVchtype = "and vchtype not in( 26,27,30,31,32,36)"
            Else
                findVchtype1 = "vchtype not in( 26,27,30,31,32,39,36)"
                findVchtype = "and vchtype not in( 26,27,30,31,32,39,36)"
            End If
            later_Cond = ""
            ' Date-range condition for the period. It is placed after an "and" in both the account
            ' list query and the monthly totals query.
            later_Cond = Fn_date_one_to_one(ReportFilters(3), ReportFilters(4))
            ' temp begins with the bare column name "dated", so prefixing it with "t2." in the
            ' account query yields a "t2.dated < from-date" condition.
            temp = "dated < " + FormatDateLiteral(Fn_Pass_From_Date(ReportFilters(3)), 0, False) + ""
            ' Kept as a string and turned back into a date with CDate each time it goes into the
            ' opening-balance query.
            frdate = Fn_From_Date(ReportFilters(3))

            ' The two fixed columns take indexes 0 and 1. Month columns therefore start at index
            ' 2, which is where the cell-filling loop begins.
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Opening Bal.", 150, HorizontalAlignment.Right)

            ' The month numbers of the from and to dates decide which month columns exist. Each
            ' month adds two columns, debit then credit.
            I1 = DateMonth(ReportFilters(3))
            I2 = DateMonth(ReportFilters(4))
            ' The period runs from April or later and ends in January to March, so the columns
            ' wrap past December. For example, October to February adds October, November and
            ' December, then January and February: 5 months and 10 columns.
            If I1 >= 4 And I2 < 4 Then
                For m As Integer = I1 To 12
                    MastList.Columns.Add(GetMonthName(m, False) + " (Debit)", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(GetMonthName(m, False) + " (Credit)", 150, HorizontalAlignment.Right)
                Next
                For m As Integer = 1 To I2
                    MastList.Columns.Add(GetMonthName(m, False) + " (Debit)", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(GetMonthName(m, False) + " (Credit)", 150, HorizontalAlignment.Right)
                Next
            ElseIf I1 < 4 And I1 < 4 Then
                For m As Integer = I1 To I2
                    MastList.Columns.Add(GetMonthName(m, False) + " (Debit)", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(GetMonthName(m, False) + " (Credit)", 150, HorizontalAlignment.Right)
                Next
            ElseIf I1 >= 4 And I2 >= 4 Then
                For m As Integer = I1 To I2
                    MastList.Columns.Add(GetMonthName(m, False) + " (Debit)", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add(GetMonthName(m, False) + " (Credit)", 150, HorizontalAlignment.Right)
                Next
            End If
            ' Always the last column, so its index is Columns.Count - 1. That is the upper bound
            ' of the cell-filling loop.
            MastList.Columns.Add("Closing Bal.", 150, HorizontalAlignment.Right)
            Call PrepareReportFormateStyle("MonthlysummaryColumnar", MastList)


            ' Header 4 describes the selection mode. The "SELECTED" mode sets no text here.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"
            End If
            If ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            End If
            If ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
            End If
            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If
            Lbl_Header5.Text = "From : " & ReportFilters(3) & "  To : " & ReportFilters(4)
            Dim LedgerBalance As Double
            Dim I3 As Integer

            mon = 0
            Dim totaldramt As Double
            Dim totalcramt As Double
            Dim HeadIterator As Integer
            Dim CreditAccnames As Double

            K = 0
            Opnbal = 0
            Totamt = 0
            Dramt = 0
            Cramt = 0
            LedgerBalance = 0

            With MastList
                .View = View.Details
                .GridLines = True
                .FullRowSelect = True
                ' Holds one row's cells, indexes 0 to 30. A full twelve-month range needs 2 + 24 +
                ' 1 = 27 cells, so the widest layout fits.
                Dim ReportRowInfo(30) As String
                Dim VehicleSale As String
                Dim vehiclepurchase As String
                Dim ITRPaymentName As String
                Dim WC_of_Bank As String
                Dim InvestmentCreditName As String
                Dim LTLoanDischarge As String
                Dim Msplrecvdname As String
                Dim total As Double
                Dim Detailledgerrecs As Double
                Dim LoanAdvPayable As String
                Dim Payableacc As Double
                Dim LastMasterCode As Long

                Dim lvw As New ListViewItem
                Dim chkmastcond As String
                Dim chkmastcond1 As String
                Dim chkmastcond2 As String
                Dim chkmastcond3 As String
                Dim groupstr As String
                ' Inner query: one row per account (mastercode1) that has at least one transaction
                ' with trantype 0 in the period after the type and branch filters. It carries the
                ' account name and two opening figures. The outer select orders the rows by name,
                ' so the report lists accounts alphabetically.
                groupstr = " select * from (select mastercode1,(select name from master1 as v where v.code=m.mastercode1) as pname "
                groupstr = groupstr + ",(select V12 from master1 as v where v.code=m.mastercode1) as OpnAmt"
                groupstr = groupstr + ",(select sum(v8) from tran2 as t2 where t2.mastercode1=m.mastercode1  and t2." + findVchtype1 + "    and  t2." + temp + " ) as opnamt1"
                groupstr = groupstr + " from tran2 as m where m.trantype=0 and m." + findVchtype1 + "  and " + later_Cond + "  " + later_brnch
                ' The mode-specific filter is appended inside the inner WHERE, before the GROUP BY
                ' added below.
                If ReportFilters(0) = "ALL" Then
                    groupstr = groupstr + ""
                End If
                If ReportFilters(0) = "GROUP" Then
                    ' GroupCodeList's result is placed directly before "-1)", so the code list is
                    ' closed by the -1 literal. Only accounts (mastertype 2) whose parent group is
                    ' in that list are kept.
                    groupstr = groupstr + " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" + GroupCodeList(ReportFilters(1), False) + "-1))   "
                End If
                If ReportFilters(0) = "ONE" Then
                    ' Resolves the single account name from ReportFilters(2) to its code with type
                    ' argument 2.
                    groupstr = groupstr & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ") "
                End If
                If ReportFilters(0) = "SELECTED" Then
                    ' Uses the account code list already stored in
                    ' ReportOptions.TempSelectedAccount by whatever selected the accounts.
                    groupstr = groupstr + " and mastercode1 in (" + ReportOptions.TempSelectedAccount + ")   "
                End If
                If ReportFilters(0) = "CATEGORY" Then
                    ' Resolves the category name with type argument 101, then keeps the accounts
                    ' linked to that category through mastercategory.
                    groupstr = groupstr & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "
                End If
                ' Closes the inner select as v1. The loop below reads mastercode1 and pname from
                ' each row.
                groupstr = groupstr + " group by mastercode1 ) as v1 order by pname  "
                Dim rs As New Recordset
                rs = QueryExecutor.RunSqlQueryReturn(groupstr, 1)
                ' Reset before the account loop. Nothing in this method advances it.
                ProgressCounter = 1
                HeadIterator = 0
                Payableacc = 0
                totaldramt = 0
                totalcramt = 0
                total = 0
                Detailledgerrecs = 0
                CreditAccnames = 0
                LastMasterCode = -9999
                Dim rec As New Recordset
                Dim mon1 As Integer
                mon1 = 0
                ' Fetched once, before the loop, and used only as parent-group code lists inside
                ' the opening-balance query. Wrapping each value in "" turns a null result into a
                ' string.
                VehicleSale = "" & GetAcPrp(122) & ""
                vehiclepurchase = "" & GetAcPrp(123) & ""
                ITRPaymentName = "" & GetAcPrp(124) & ""
                WC_of_Bank = "" & GetAcPrp(126) & ""
                InvestmentCreditName = "" & GetAcPrp(125) & ""
                LTLoanDischarge = "" & GetAcPrp(127) & ""
                Msplrecvdname = "" & GetAcPrp(115) & ""
                LoanAdvPayable = "" & GetAcPrp(108) & ""
                chkmastcond = ""
                ' The eight lists are joined with no separator and closed by "-1", so each value
                ' must carry its own trailing separator. chkmastcond is the full set, used to
                ' exclude these groups from the plain opening branch.
                chkmastcond = chkmastcond + "" + VehicleSale + "" + vehiclepurchase + "" + ITRPaymentName + "" + WC_of_Bank + "" + InvestmentCreditName + "" + LTLoanDischarge + "" + Msplrecvdname + "" + LoanAdvPayable + "-1"

                chkmastcond1 = ""
                ' The same join without Msplrecvdname and LoanAdvPayable. Those two groups get
                ' their own branches, so the branches stay apart as long as the configured group
                ' codes do not overlap.
                chkmastcond1 = chkmastcond1 + "" + VehicleSale + "" + vehiclepurchase + "" + ITRPaymentName + "" + WC_of_Bank + "" + InvestmentCreditName + "" + LTLoanDischarge + "-1"

                ' Declared once and reassigned by each account's opening query.
                Dim openrec As New Recordset
                ' One pass per account row. Each pass runs two more queries and adds one ListView
                ' row.
                While Not rs.EOF
                    ' Per-account reset. Month variables are only overwritten when a month row
                    ' exists, so without this reset an account with no activity in a month would
                    ' show the previous account's figure.
                    HeadIterator = 0
                    Detailledgerrecs = 0
                    totaldramt = 0
                    totalcramt = 0
                    total = 0
                    mon1 = 0
                    Apramt = 0
                    AprCramt = 0
                    Mayamt = 0
                    MayCramt = 0
                    Junamt = 0
                    JunCramt = 0
                    Julamt = 0
                    JulCramt = 0
                    Augamt = 0
                    AugCramt = 0
                    Sepamt = 0
                    SepCramt = 0
                    Octamt = 0
                    OctCramt = 0
                    Novamt = 0
                    NovCramt = 0
                    Decamt = 0
                    DecCramt = 0
                    Janamt = 0
                    JanCramt = 0
                    Febamt = 0
                    FebCramt = 0
                    Maramt = 0
                    MarCramt = 0
                    ' Opening balance is a UNION ALL of four branches, each tied to this account
                    ' code and chosen by its parent group. Branch one, for groups outside
                    ' chkmastcond, adds v12 to the sum of v8 over every earlier transaction and is
                    ' the only branch that applies the branch filter.
                    chkmastcond3 = " select * from (select v12 as opening "
                    chkmastcond3 = chkmastcond3 + ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  " + later_brnch
                    chkmastcond3 = chkmastcond3 + " and t1.dated < " + FormatDateLiteral(CDate(frdate), 0, False) + " "
                    chkmastcond3 = chkmastcond3 + " " + findVchtype + "  group by  t1.mastercode1) as bal "
                    chkmastcond3 = chkmastcond3 + " ,code from master1  where mastertype=2  and code=" & rs.Fields("mastercode1").Value & ""
                    chkmastcond3 = chkmastcond3 + " and parentgrp not in (" + chkmastcond + ") "
                    ' Branch two, for the chkmastcond1 groups, adds v12 to v8 summed only from the
                    ' books-from date up to the day before the period start.
                    chkmastcond3 = chkmastcond3 + " union all select v12 as opening "
                    chkmastcond3 = chkmastcond3 + ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                    ' "Greater than books-from minus one day" includes the books-from day itself.
                    ' For example, with books from 01-04, the test is dated > 31-03.
                    chkmastcond3 = chkmastcond3 + "and t1.dated > " + FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) + " and t1.dated < " + FormatDateLiteral(CDate(frdate), 0, False) + " "
                    chkmastcond3 = chkmastcond3 + " " + findVchtype + "  group by  t1.mastercode1) as bal "
                    chkmastcond3 = chkmastcond3 + " ,code from master1  where mastertype=2  and code=" & rs.Fields("mastercode1").Value & " "
                    chkmastcond3 = chkmastcond3 + " and parentgrp  in (" + chkmastcond1 + ") "

                    ' Branch three uses the same window for the LoanAdvPayable groups.
                    chkmastcond3 = chkmastcond3 + " union all select v12 as opening "
                    chkmastcond3 = chkmastcond3 + ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                    chkmastcond3 = chkmastcond3 + "and t1.dated > " + FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) + " and t1.dated < " + FormatDateLiteral(CDate(frdate), 0, False) + " "
                    chkmastcond3 = chkmastcond3 + " " + findVchtype + "  group by  t1.mastercode1) as bal "
                    chkmastcond3 = chkmastcond3 + " ,code from master1  where mastertype=2  and code=" & rs.Fields("mastercode1").Value & " "
                    chkmastcond3 = chkmastcond3 + " and parentgrp  in (" + LoanAdvPayable + "-1) "

                    ' Branch four, for the Msplrecvdname groups, takes its bal from
                    ' ClosingStockValuenew instead of summing transactions.
                    chkmastcond3 = chkmastcond3 + " union all select  "

                    ' The master's v12 figure is included only when Fn_Date_DisplayFormat() equals
                    ' the books-from date written as dd-MM-yyyy. Otherwise this branch's opening
                    ' is 0.
                    If Fn_Date_DisplayFormat() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        chkmastcond3 = chkmastcond3 + "  v12 as opening "
                    Else
                        chkmastcond3 = chkmastcond3 + " 0 as opening "
                    End If

                    ' TOP 1 with ORDER BY dated DESC picks the most recent stored amount dated
                    ' before the books-from date.
                    chkmastcond3 = chkmastcond3 + " ,(select top 1 amount from ClosingStockValuenew  where "
                    chkmastcond3 = chkmastcond3 + "  dated < " + FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) + "   "
                    chkmastcond3 = chkmastcond3 + " and mastercode=master1.code  order by dated desc) as bal "
                    chkmastcond3 = chkmastcond3 + " ,code from master1  where mastertype=2  and code=" & rs.Fields("mastercode1").Value & " "
                    chkmastcond3 = chkmastcond3 + " and parentgrp  in (" + Msplrecvdname + "-1) "
                    ' The union is wrapped as v so that a single SELECT * returns the opening and
                    ' bal pairs.
                    chkmastcond3 = chkmastcond3 + " ) as v  "
                    openrec = QueryExecutor.RunSqlQueryReturn(chkmastcond3, 1)
                    ' Sums opening and bal across every returned row and skips nulls. A sum
                    ' subquery with no prior transactions returns null, which then adds nothing.
                    ' Example: v12 = 500 and bal = -200 give Payableacc = 300.
                    Payableacc = 0
                    While Not openrec.EOF
                        If Not IsDBNull(openrec.Fields("opening").Value) Then
                            Payableacc = Payableacc + openrec.Fields("opening").Value
                        End If
                        If Not IsDBNull(openrec.Fields("bal").Value) Then
                            Payableacc = Payableacc + openrec.Fields("bal").Value
                        End If
                        openrec.MoveNext()
                    End While

                    ' Monthly totals for this one account: v6 summed as debit and v7 as credit,
                    ' grouped by month(dated). It uses the same date, voucher-type and branch
                    ' filters as the account list, so at most one row comes back per month number.
                    chkmastcond2 = " select month(dated) as mon,mastercode1,sum(v6) as dr , sum(v7) as cr from (select dated,mastercode1,v6,v7 "
                    chkmastcond2 = chkmastcond2 + " from tran2 where trantype=0  and " + later_Cond + "  and " + findVchtype1 + "" + later_brnch
                    chkmastcond2 = chkmastcond2 + " and mastercode1 in (" & rs.Fields("mastercode1").Value & ")  "
                    chkmastcond2 = chkmastcond2 + " ) as v group by month(dated),mastercode1"
                    rec = QueryExecutor.RunSqlQueryReturn(chkmastcond2, 1)
                    ' With no rows, every month stays at the zero set by the reset above.
                    If rec.RecordCount > 0 Then
                        While Not rec.EOF
                            If Not IsDBNull(rec.Fields("mon").Value) Then
                                mon1 = Val(rec.Fields("mon").Value)
                            End If
                            ' A direct assignment is used, not an addition, because the GROUP BY
                            ' returns at most one row per month for this account.
                            If mon1 = 1 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Janamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 1 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    JanCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 2 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Febamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 2 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    FebCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 3 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Maramt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 3 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    MarCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 4 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Apramt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 4 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    AprCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 5 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Mayamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 5 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    MayCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 6 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Junamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 6 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    JunCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 7 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Julamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 7 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    JulCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 8 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Augamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 8 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    AugCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 9 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Sepamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 9 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    SepCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 10 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Octamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 10 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    OctCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 11 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Novamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 11 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    NovCramt = rec.Fields("cr").Value
                                End If
                            End If
                            If mon1 = 12 Then
                                If Not IsDBNull(rec.Fields("dr").Value) Then
                                    Decamt = rec.Fields("dr").Value
                                End If
                            End If
                            If mon1 = 12 Then
                                If Not IsDBNull(rec.Fields("cr").Value) Then
                                    DecCramt = rec.Fields("cr").Value
                                End If
                            End If
                            rec.MoveNext()
                        End While
                    End If
                    ' Clears cells 0 to 29, so no text from the previous account remains in the
                    ' visible columns.
                    For switchCnt = 0 To 29
                        ReportRowInfo(switchCnt) = ""
                    Next

                    HeadIterator = 0
                    ' The account name goes in cell 0. If the name is null, the cell stays blank.
                    If Not IsDBNull(rs.Fields("pname").Value) Then
                        ReportRowInfo(HeadIterator) = rs.Fields("pname").Value
                    End If
                    HeadIterator = HeadIterator + 1

                    ' The opening balance goes in cell 1. It is formatted by
                    ' Fn_Add_Amt_Format_Report, not by FormatAmount, and Label11 is passed along.
                    ReportRowInfo(HeadIterator) = Fn_Add_Amt_Format_Report(Payableacc, Label11) 'Opening bal
                    HeadIterator = HeadIterator + 1
                    ' Closing = credits - debits + opening, over all twelve month variables.
                    ' Months outside the period are still zero. Example: opening 1000, debits 300,
                    ' credits 800 gives 800 - 300 + 1000 = 1500.
                    total = Apramt + Mayamt + Junamt + Julamt + Augamt + Sepamt + Octamt + Novamt + Decamt + Janamt + Febamt + Maramt
                    total = AprCramt + MayCramt + JunCramt + JulCramt + AugCramt + SepCramt + OctCramt + NovCramt + DecCramt + JanCramt + FebCramt + MarCramt + total * (-1)
                    total = total + Payableacc
                    ' HeadIterator is 2 on entry and advances once per column, so it always equals
                    ' I3. Each cell and its footer slot are picked by exact header text. A column
                    ' whose text matches none of the literals below leaves its cell blank and its
                    ' footer unchanged.
                    For I3 = 2 To MastList.Columns.Count() - 1
                        ' An empty footer slot is seeded with 0, so the first addition below
                        ' starts from zero instead of an empty string.
                        If Len(Trim(Throw_Total_Footer(HeadIterator))) = 0 Then
                            Throw_Total_Footer(HeadIterator) = (0)
                        End If

                        ' Each header literal must match what GetMonthName(m, False) + " (Debit)"
                        ' or " (Credit)" produced when the columns were added. For example, April
                        ' gives "April (Debit)".
                        If MastList.Columns(I3).Text = "April (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Apramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "April (Debit)" Then
                            ' The footer holds a formatted string. Each step converts it back to a
                            ' number, adds this account's amount and formats the result again.
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Apramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "April (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((AprCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "April (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + AprCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If MastList.Columns(I3).Text = "May (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Mayamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "May (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Mayamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "May (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((MayCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "May (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + MayCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "June (Debit)" Then
                            ReportRowInfo(HeadIterator) = FormatAmount((Junamt), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "June (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Junamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "June (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((JunCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "June (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + JunCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If MastList.Columns(I3).Text = "July (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Julamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "July (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Julamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "July (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((JulCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "July (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + JulCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "August (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Augamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "August (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Augamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "August (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((AugCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "August (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + AugCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "September (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Sepamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "September (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Sepamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "September (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((SepCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "September (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + SepCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "October (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Octamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "October (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Octamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "October (Credit)" Then
                            ReportRowInfo(HeadIterator) = FormatAmount((OctCramt), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "October (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + OctCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "November (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Novamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "November (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Novamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "November (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((NovCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "November (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + NovCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "December (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Decamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "December (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Decamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "December (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((DecCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "December (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + DecCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "January (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Janamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "January (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Janamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "January (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((JanCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "January (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = (FormatAmount(Throw_Total_Footer(HeadIterator) + JanCramt, DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "February (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Febamt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "February (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Febamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "February (Credit)" Then
                            ReportRowInfo(HeadIterator) = FormatAmount((FebCramt), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "February (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + FebCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "March (Debit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((Maramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "March (Debit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + Maramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastList.Columns(I3).Text = "March (Credit)" Then
                            ReportRowInfo(HeadIterator) = (FormatAmount((MarCramt), DefaultInfoSettings.CurrencyDecimalPlace))
                        End If
                        If MastList.Columns(I3).Text = "March (Credit)" Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + MarCramt, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        ' The closing cell uses the same formatter as the opening cell. The footer
                        ' adds in the raw closing total.
                        If MastList.Columns(I3).Text = "Closing Bal." Then
                            ReportRowInfo(HeadIterator) = Fn_Add_Amt_Format_Report(total, Label11)
                        End If
                        If MastList.Columns(I3).Text = "Closing Bal." Then
                            Throw_Total_Footer(HeadIterator) = FormatAmount((Throw_Total_Footer(HeadIterator)) + total, DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' Moves to the cell index that matches the next column.
                        HeadIterator = HeadIterator + 1
                    Next
                    ' Element 0 becomes the item text and the remaining elements become its
                    ' subitems, in column order.
                    lvw = New ListViewItem(ReportRowInfo)
                    ' Semicolon-separated tag with six fields: report key, "ONE", an empty field,
                    ' account name, from date and to date. Example:
                    ' "Monthlysummary;ONE;;Cash;01-04-2023;31-03-2024;".
                    lvw.Tag = "Monthlysummary" & ";" & "ONE" & ";" & "" & ";" & rs.Fields("pname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                    MastList.Items.Add(lvw)
                    ' Advances to the next account. The loop ends when the account list is
                    ' exhausted, and an empty list leaves only the headers.
                    rs.MoveNext()
                End While

                .View = View.Details
                ' Display_Grid_Footer's return replaces the caller's footer array, because the
                ' parameter is ByRef.
                Throw_Total_Footer = Display_Grid_Footer(MastList, Throw_Total_Footer)
                .GridLines = True
                .FullRowSelect = True
                ' Style is applied again after the rows exist, having first been applied to the
                ' bare columns.
                Call PrepareReportFormateStyle("MonthlysummaryColumnar", MastList)
                ' Marks the run as finished and hides the progress bar, as the short-circuit path
                ' does. DoEvents lets the form repaint.
                ReportOptions.reportAbort = True
                PrgressBar.Visible = False
                Application.DoEvents()
            End With
        End If
    End Sub

End Class
