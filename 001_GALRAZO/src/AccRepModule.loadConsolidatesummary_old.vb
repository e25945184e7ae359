' Builds the account-wise consolidated summary in a ListView, with one row per account showing its
' opening balance, debits, credits and closing balance for a date range. A first query fetches
' each account with its in-range movement totals. For each account, a second query works out the
' opening balance from the account's stored opening value plus earlier postings, using rules
' picked by the account's parent group. Rows with a zero closing balance are skipped. Column
' totals build up in the caller's footer array and are given Dr/Cr suffixes at the end.
Imports ADODB
Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the mode (ALL, GROUP, ONE, SELECTED, CATEGORY), 1
    ''' the group name, 2 the account or category name, 3 and 4 the from and to dates, and 7 is "Y"
    ''' to add a group column. Throw_Total_Footer holds running totals per column index, and this
    ''' method only adds to it. ReportReload is changed for the caller.
    ''' </summary>
    Public Sub loadConsolidatesummary_old(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim TotalFound As Double
        Dim ctr As Integer
        Dim temprs As ADODB.Recordset
        Dim Querystring As String
        Dim Querystring2 As String
        Dim CurrOpbal As Double
        Dim TotOpBalCr As Double
        Dim TotCrBalance As Double
        Dim TotDrBalance As Double
        Dim WorkingAccGroupCodes As String
        Dim Itmx As System.Windows.Forms.ListViewItem

        Dim ColCaption1 As String
        Dim ColCaption2 As String
        Dim ColCaption3 As String
        Dim ColCaption4 As String
        Dim ColCaption5 As String
        Dim ColCaption6 As String
        Dim ColCaption7 As String
        Dim Accountccodes As String
        Dim AccountccodesNotIn As String
        Dim AccountccodesIn As String

        Dim Totamount1 As Double

        Dim temprs2 As ADODB.Recordset
        Dim Totalamount As Double
        Dim CheckRepRefresh As Boolean

        ' With the refresh box ticked, a call made while ReportReload is already True sets the
        ' abort flags and leaves without rebuilding. Otherwise ReportReload is set True, so the
        ' next such call will return early.
        CheckRepRefresh = RefreshReport.Checked And ReportReload
        If CheckRepRefresh Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Consolidate Summary (Account Wise)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call PrintCmpHeadingAtTop2(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim disabledjobtranfout As String = ""
        Dim dis As String

        '050112***disabled jtr entry same as disabled from trail balance *******************
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            dis = " t2.vchtype not in( 26,27,30,31,32,36)" 'no jow
            disabledjobtranfout = "and t1.vchtype not in( 26,27,30,31,32,36)" 'no jobwork out
        Else
            dis = " t2.vchtype not in( 26,27,30,31,32,39,36)" 'no jow invoice and manufacturing
            disabledjobtranfout = "and t1.vchtype not in( 26,27,30,31,32,39,36)" 'no jobwork out
        End If

        MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
        ' When the group column is present, every later column moves one position right. The
        ' footer indexes below depend on this.
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Account Group", 140, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Opening Bal.", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Bal.", 180, HorizontalAlignment.Right)

        Call LoadListViewColHead("Consolidatesummary", MastList)

        ' Only these four modes set the filter caption; any other mode leaves Lbl_Header4 as it
        ' was.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & (ReportFilters.Item(1))

        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(2)

        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(2)
        End If


        ' Companies on the DateFormatTag date type show the range through dateconversion; all
        ' others use dd-MM-yyyy.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & dateconversion(ReportFilters.Item(3)) & " To : " & dateconversion(ReportFilters.Item(4))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        ctr = 0
        Dim ReportFlds(20) As String

        ' One row per account (mastertype 2) comes back with its parent group name and correlated
        ' sums of v8 from tran2. Only trantype 0 counts, and the voucher types in dis are left
        ' out. amt1 is the net movement from the from date to the to date, both included.
        Querystring = " select PName,GrpName,OpnAmt,Opnamt1,amt1,dr,cr,code "
        Querystring = Querystring & "  from("
        Querystring = Querystring & " select code,name as PName, v12 as OpnAmt"
        Querystring = Querystring & " ,(select name from master1 as m where m.code=master1.ParentGrp) as GrpName"
        Querystring = Querystring & " ,(select sum(v8) from tran2 as t2 where t2.mastercode1=master1.code and t2.trantype=0 and " & dis & " "
        Querystring = Querystring & " and t2.dated <  " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & ") as Opnamt1"
        Querystring = Querystring & " ,(select sum(v8) from tran2 as t2 where t2.mastercode1=master1.code and t2.trantype=0 and " & dis & " "
        Querystring = Querystring & " and t2.dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & "  and t2.dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & "  "
        Querystring = Querystring & " ) as amt1"

        ' dr adds only the negative v8 values in the range and cr only the positive ones, so dr
        ' plus cr equals amt1. Negative amounts are treated as debits throughout.
        Querystring = Querystring & " ,(select sum(v8) from tran2 as t2 where t2.mastercode1=master1.code and t2.v8<0 and t2.trantype=0 and " & dis & " "
        Querystring = Querystring & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & "  and t2.dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & "  "
        Querystring = Querystring & " ) as dr"

        Querystring = Querystring & " ,(select sum(v8) from tran2 as t2 where t2.mastercode1=master1.code and t2.v8>0 and t2.trantype=0 and " & dis & " "
        Querystring = Querystring & " and t2.dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & "  and t2.dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & "  "
        Querystring = Querystring & " ) as cr"
        Querystring = Querystring & " from master1 where mastertype=2 "


        ' The mode narrows the account list: ONE by the code looked up from the account name,
        ' GROUP by parent groups in the child-group list, SELECTED by codes held in
        ' ReportOptions.TempSelectedAccount, and CATEGORY through mastercategory. ALL adds no
        ' condition.
        If ReportFilters.Item(0) = "ONE" Then
            Querystring = Querystring & " and code=" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & "  "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            WorkingAccGroupCodes = GetChildGroupCodes(ReportFilters.Item(1), False)

            ' The appended -1 closes the code list, so the list must end in a comma. If the list
            ' is empty the clause becomes "in (-1)", which is still valid SQL.
            Querystring = Querystring & " and parentgrp in (" & WorkingAccGroupCodes & "-1)"
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Querystring = Querystring & " and code in (" & ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Querystring = Querystring & " and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"

        End If

        ' The inner select is wrapped as derived table v so that the result can be sorted by the
        ' aliased account name.
        Querystring = Querystring & " ) as v   order by pname"

        temprs = New Recordset
        temprs = QueryExecutor.RunSqlQueryReturn(Querystring, 1)

        ' The counter starts at 1, so the bar already shows the first record's share before that
        ' record is processed.
        ProgressCounter = 1

        Totamount1 = 0
        TotOpBalCr = 0
        TotDrBalance = 0
        TotCrBalance = 0
        TotalFound = 0
        Totalamount = 0


        ' Each SecondLine entry adds a group-code string to the IN lists below. Like the list at
        ' the GROUP filter, these strings are closed with -1.
        ColCaption1 = "" & SecondLine(122) & ""
        ColCaption2 = "" & SecondLine(123) & ""
        ColCaption3 = "" & SecondLine(124) & ""
        ColCaption6 = "" & SecondLine(126) & ""
        ColCaption4 = "" & SecondLine(125) & ""
        ColCaption5 = "" & SecondLine(127) & ""

        ColCaption7 = "" & SecondLine(115) & ""
        Accountccodes = "" & SecondLine(108) & ""
        AccountccodesNotIn = ""

        ' This is every listed group together. The first opening-balance branch takes only
        ' accounts whose parent group is in none of them.
        AccountccodesNotIn = AccountccodesNotIn & "" & ColCaption1 _
            & "" & ColCaption2 _
            & "" & ColCaption3 _
            & "" & ColCaption6 _
            & "" & ColCaption4 _
            & "" & ColCaption5 _
            & "" & ColCaption7 _
            & "" & Accountccodes & "-1"
        AccountccodesIn = ""
        ' Six of the lists, leaving out ColCaption7 and Accountccodes, which have their own
        ' branches below.
        AccountccodesIn = AccountccodesIn & "" & ColCaption1 _
            & "" & ColCaption2 _
            & "" & ColCaption3 _
            & "" & ColCaption6 _
            & "" & ColCaption4 _
            & "" & ColCaption5 & "-1"
        temprs2 = New ADODB.Recordset
        While Not temprs.EOF
            ' Another part of the program can stop the load by setting reportAbort. The rows added
            ' so far remain in the list.
            If ReportOptions.reportAbort = True Then
                temprs.Close()
                Exit Sub

            End If
            ' For example, with 4 records the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = (ProgressCounter / temprs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ReportFlds(0) = ""
            ReportFlds(1) = ""
            ReportFlds(2) = ""
            ReportFlds(3) = ""
            ReportFlds(4) = ""
            ctr = 0

            ' The per-account figures are cleared so that a NULL field keeps 0 rather than the
            ' previous account's value.
            Totamount1 = 0
            TotOpBalCr = 0
            TotDrBalance = 0
            TotCrBalance = 0
            TotalFound = 0

            ' Branch 1 covers accounts outside all listed groups. Their opening balance is the
            ' stored v12 plus every v8 posting dated before the from date, with no lower date
            ' limit.
            Querystring2 = " select * from (select v12 as opening "
            Querystring2 = Querystring2 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
            Querystring2 = Querystring2 & " and t1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " "
            Querystring2 = Querystring2 & " " & disabledjobtranfout & "  group by  t1.mastercode1) as bal "
            Querystring2 = Querystring2 & " ,code from master1  where mastertype=2  and code=" & temprs.Fields("code").Value & ""
            Querystring2 = Querystring2 & " and parentgrp not in (" & AccountccodesNotIn & ") "

            ' Branch 2 covers accounts in the AccountccodesIn groups. Only postings from the
            ' books-start date up to the day before the from date count, because the start date
            ' minus one day is used with a strict greater-than.
            Querystring2 = Querystring2 & " union all select v12 as opening "
            Querystring2 = Querystring2 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            Querystring2 = Querystring2 & "and t1.dated > " & FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " "
            Querystring2 = Querystring2 & " " & disabledjobtranfout & "  group by  t1.mastercode1) as bal "
            Querystring2 = Querystring2 & " ,code from master1  where mastertype=2  and code=" & temprs.Fields("code").Value & " "
            Querystring2 = Querystring2 & " and parentgrp  in (" & AccountccodesIn & ") "

            ' Branch 3 applies the same books-start window to accounts whose group is in the
            ' Accountccodes list.
            Querystring2 = Querystring2 & " union all select v12 as opening "
            Querystring2 = Querystring2 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            Querystring2 = Querystring2 & "and t1.dated > " & FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " "
            Querystring2 = Querystring2 & " " & disabledjobtranfout & "  group by  t1.mastercode1) as bal "
            Querystring2 = Querystring2 & " ,code from master1  where mastertype=2  and code=" & temprs.Fields("code").Value & " "
            Querystring2 = Querystring2 & " and parentgrp  in (" & Accountccodes & "-1) "


            ' Branch 4 covers accounts in the ColCaption7 groups. Here bal is the latest
            ' ClosingStockValuenew amount dated before the books-start date. v12 is added only
            ' when OptDateFormat equals the books-start date in dd-MM-yyyy form; otherwise 0 is
            ' used.
            Querystring2 = Querystring2 & " union all select  "
            If OptDateFormat = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                Querystring2 = Querystring2 & "  v12 as opening "
            Else
                Querystring2 = Querystring2 & " 0 as opening "
            End If
            Querystring2 = Querystring2 & " ,(select top 1 amount from ClosingStockValuenew  where "
            Querystring2 = Querystring2 & "  dated < " & FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
            Querystring2 = Querystring2 & " and mastercode=master1.code  order by dated desc) as bal "
            Querystring2 = Querystring2 & " ,code from master1  where mastertype=2  and code=" & temprs.Fields("code").Value & " "
            Querystring2 = Querystring2 & " and parentgrp  in (" & ColCaption7 & "-1) "

            Querystring2 = Querystring2 & " ) as v  "
            temprs2 = QueryExecutor.RunSqlQueryReturn(Querystring2, 1)
            CurrOpbal = 0
            ' Opening and bal are added across every row the union returns, and NULLs are skipped.
            ' If the account matches no branch, its opening balance stays 0.
            While Not temprs2.EOF
                If Not IsDBNull(temprs2.Fields("opening").Value) Then
                    CurrOpbal = CurrOpbal + temprs2.Fields("opening").Value
                End If

                If Not IsDBNull(temprs2.Fields("bal").Value) Then
                    CurrOpbal = CurrOpbal + temprs2.Fields("bal").Value
                End If
                temprs2.MoveNext()
            End While
            temprs2.Close()


            TotOpBalCr = CurrOpbal
            If Not IsDBNull(temprs.Fields("amt1").Value) Then
                Totamount1 = temprs.Fields("amt1").Value
            End If
            If Not IsDBNull(temprs.Fields("dr").Value) Then
                TotDrBalance = temprs.Fields("dr").Value
            End If
            If Not IsDBNull(temprs.Fields("cr").Value) Then
                TotCrBalance = temprs.Fields("cr").Value
            End If

            ' Closing is opening plus net movement. For example, opening 500 with dr -300 and cr
            ' 100 gives amt1 -200 and a closing balance of 300.
            TotalFound = Totamount1 + TotOpBalCr

            Totalamount = Totamount1 + TotOpBalCr
            ' Accounts with a zero closing balance are left out even if they had activity. For
            ' example, opening 0 with dr -100 and cr 100 is hidden.
            If Not Totalamount = 0 Then
                ReportFlds(ctr) = temprs.Fields("pname").Value
                ctr = ctr + 1
                If ReportFilters.Item(7) = "Y" Then
                    ReportFlds(ctr) = temprs.Fields("grpName").Value
                    ctr = ctr + 1
                End If
                ' A zero opening balance is shown as a blank cell. Its footer slot is still
                ' reformatted, so the slot holds a number.
                If TotOpBalCr = 0 Then
                    ReportFlds(ctr) = ""
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then Throw_Total_Footer(ctr) = 0
                    ' Each footer slot is kept as a formatted string. It is read back with CDbl,
                    ' the new amount is added, and it is formatted again, so FormatAmount output
                    ' must convert back with CDbl. Because ctr matches the column position, each
                    ' slot lines up with its column.
                    Throw_Total_Footer(ctr) = FormatAmount(CDbl(Throw_Total_Footer(ctr)) + 0, DefaultInfoSettings.CurrencyDecimalPlace)
                    ctr = ctr + 1

                Else
                    ReportFlds(ctr) = FIND_LBLM(TotOpBalCr, Label11)
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then Throw_Total_Footer(ctr) = 0
                    Throw_Total_Footer(ctr) = FormatAmount(CDbl(Throw_Total_Footer(ctr)) + TotOpBalCr, DefaultInfoSettings.CurrencyDecimalPlace)
                    ctr = ctr + 1

                End If

                ' Debits are stored as negatives and flipped here so the Debit column and its
                ' total show positive amounts.
                ReportFlds(ctr) = FormatAmount(TotDrBalance * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then Throw_Total_Footer(ctr) = 0
                Throw_Total_Footer(ctr) = FormatAmount(CDbl(Throw_Total_Footer(ctr)) + (TotDrBalance * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                ctr = ctr + 1

                ReportFlds(ctr) = FormatAmount(TotCrBalance, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then Throw_Total_Footer(ctr) = 0
                Throw_Total_Footer(ctr) = FormatAmount(CDbl(Throw_Total_Footer(ctr)) + (TotCrBalance), DefaultInfoSettings.CurrencyDecimalPlace)
                ctr = ctr + 1
                ReportFlds(ctr) = FIND_LBLM(TotalFound, Label11)
                If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then Throw_Total_Footer(ctr) = 0
                Throw_Total_Footer(ctr) = FormatAmount(CDbl(Throw_Total_Footer(ctr)) + TotalFound, DefaultInfoSettings.CurrencyDecimalPlace)
                ctr = ctr + 1

                ' The item is built from all 21 array slots. The slots after the filled ones are
                ' empty strings.
                Itmx = New System.Windows.Forms.ListViewItem(ReportFlds)
                ' The tag holds the semicolon-separated settings for a drill-down report on this
                ' account. Its layout depends on the company date type.
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    Itmx.Tag = "Rep5026;" & temprs.Fields("pname").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & "Name;" & _
                        "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;"
                Else
                    ' Characters 4 and 5 of a dd-MM-yyyy date are the month number, which
                    ' MonthName turns into a name. For example, 07 becomes July.
                    Itmx.Tag = "Monthlysummary" & ";" & "ONE" & ";" & "" & ";" & temprs.Fields("pname").Value & ";" & MonthName(Mid(Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy"), 4, 2)) & ";" & MonthName(Mid(Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy"), 4, 2)) & ";"
                End If


                MastList.Items.Add(Itmx)
            End If

            temprs.MoveNext()

        End While
        temprs.Close()


        ' Only the opening (index 2 or 1) and closing (index 5 or 4) totals are turned into
        ' unsigned amounts with a suffix: negative becomes Dr and positive becomes Cr. The debit
        ' and credit totals stay as plain sums.
        If ReportFilters.Item(7) = "Y" Then
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            If Throw_Total_Footer(2) < 0 Then
                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
            ElseIf Throw_Total_Footer(2) > 0 Then
                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
            Else
                Throw_Total_Footer(2) = ""
            End If
            ' Unlike the opening total, a zero closing total is not blanked. It falls into the
            ' Else branch and is shown with a Cr suffix.
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            If Throw_Total_Footer(5) < 0 Then
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
            Else
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
            End If
        Else
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            If Throw_Total_Footer(1) < 0 Then
                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
            ElseIf Throw_Total_Footer(1) > 0 Then
                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
            Else
                Throw_Total_Footer(1) = ""
            End If
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            If Throw_Total_Footer(4) < 0 Then
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
            Else
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
            End If

        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort and the progress bar end in the same state as on the early refresh exit.
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
