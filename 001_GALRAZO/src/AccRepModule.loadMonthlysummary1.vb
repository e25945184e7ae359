' Builds the Monthly Summary accounting report into a ListView. It picks ledgers by the mode in
' ReportFilters(0) ("ALL", "GROUP", "ONE", "SELECTED" or "CATEGORY"), then queries tran2 for each
' ledger's monthly debit and credit sums and writes one row per month with a running balance.
' Opening and closing balances come from adding master1.v12 to tran2.v8 before a cut-off date. In
' "ONE" mode the account and opening columns are left out, those balances go to header and footer
' labels, and column totals build up in Throw_Total_Footer; in other modes each ledger ends with a
' block of total and spacer rows. ReportReload and the RefreshReport check box decide whether a
' call rebuilds the list or only resets the ReportOptions flags.
Partial Public Class AccRepModule
#Region "Accounting Reports"
#Region "Group 501 open"


    ''' <summary>
    ''' ReportFilters is read by index: 0 is the selection mode, 1 the group name list, 2 the
    ''' account or category name, and 3 and 4 the from and to dates. Label11 is only passed through
    ''' to convAmt2FstDispFormat.
    ''' </summary>
    Public Sub loadMonthlysummary1(ByRef LableHading As Windows.Forms.Label, ByRef Label11 As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportFilters_ As Object()
        Dim ReportFilters_2 As Object()
        ' If RefreshReport is ticked and ReportReload is already True, the call runs no queries:
        ' it sets the ReportOptions flags, hides the progress bar and returns. Otherwise it sets
        ' ReportReload to True, so a later call with the box ticked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Monthly Summary"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call clearExecptMainGroupFilters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ReDim ReportFilters_(0 To 12)
        ReDim ReportFilters_2(0 To 12)

        Dim MonthFrom As Date = ReportOptions.Comp_BooksFrom
        Dim Icnt As Integer
        ' Slots 0 to 11 get the three-letter month name and the month number for twelve months
        ' from Comp_BooksFrom. Slot 12 stays empty.
        For Icnt = 0 To 11
            ReportFilters_(Icnt) = Mid(MonthName(Microsoft.VisualBasic.Month(MonthFrom.AddMonths(Icnt))), 1, 3)
            ReportFilters_2(Icnt) = Microsoft.VisualBasic.Month(MonthFrom.AddMonths(Icnt))
        Next Icnt


        Dim MastFilter As String = ""
        ' MastFilter is a SQL condition built from the two filter dates. It is spliced into every
        ' tran2 ledger and month query below, so they all cover the same range.
        MastFilter = convSelectLedgerFilters2Filter_parameters(ReportFilters(3), ReportFilters(4))
        Dim DtFromFECHA As String = "dated >= " & Date2String(ReportFilters(3)) & ""
        Dim DtToFetch As String = "dated < " & DateTo2String(ReportFilters(4)) & ""

        ' The column set depends on the mode: six columns (Account, Month, Op. Bal., Debit,
        ' Credit, Balance) normally, and four in "ONE" mode. Data is filled through a running
        ' LineCount, so every later index shifts with this choice.
        If ReportFilters(0) <> "ONE" Then
            MastList.Columns.Add("Account", 330, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Month", 170, HorizontalAlignment.Left)
        If ReportFilters(0) <> "ONE" Then
            MastList.Columns.Add("Op. Bal.", 150, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Debit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call registrySave("Monthlysummary", MastList)
        '**************************************************************************************
        Dim Data(0 To 20) As String
        Dim LBLITEM As New ListViewItem
        Dim Rst, Rst1 As ADODB.Recordset
        Dim Sql As String
        Dim SQL_1 As String
        Dim SqlOpn As String
        Dim PrvCrcode As Long
        Dim COpnBal As Double
        Dim SumOpBalLedgr, SumClsBalLedgr As Double
        Dim Dim_vouchers As String
        Dim MonYr, DrParam As Date
        Dim SumDrAmtMon, SumCrAmtMOn As Double
        Dim LineCount As Integer
        Dim SumClosingBalAllLedgers As Double


        ' These voucher types are left out of every tran2 query. Type 39 is left out as well
        ' unless the job-work transfer setting is on.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            Dim_vouchers = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            Dim_vouchers = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        Dim bcode, toGetValue As Date
        bcode = Date2String(ReportFilters(3))
        toGetValue = DateTo2String(ReportFilters(4))
        ' Opening balance of the account named in ReportFilters(2): its master1.v12 plus every
        ' tran2.v8 posted to it before the from date, summed over a union.
        SqlOpn = "select sum(v12) as opn from (select v12 from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " union all select v8 from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "

        Dim ClosingBal As Double
        SqlOpn = SqlOpn & " and dated < " & SqlFormatter.FormatDateLiteral(bcode, 0, False) & ") as v"
        Dim CLSRst As New ADODB.Recordset
        CLSRst = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlOpn, 1)
        COpnBal = 0

        ' The sum query yields one row. A NULL sum, which means nothing matched, leaves the
        ' balance at 0.
        Do While Not CLSRst.EOF
            If Not IsDBNull(CLSRst.Fields("opn").Value) Then
                COpnBal = CLSRst.Fields("opn").Value
            End If
            CLSRst.MoveNext()
        Loop

        Dim SQL_2 As String
        ' This is the same sum with the to date as the cut-off, which gives the closing balance.
        SQL_2 = "select sum(v12) as cls from (select v12 from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " union all select v8 from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
        SQL_2 = SQL_2 & " and dated < " & SqlFormatter.FormatDateLiteral(toGetValue, 0, False) & ") as v"
        CLSRst = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL_2, 1)
        ClosingBal = 0

        Do While Not CLSRst.EOF
            If Not IsDBNull(CLSRst.Fields("cls").Value) Then
                ClosingBal = CLSRst.Fields("cls").Value
            End If
            CLSRst.MoveNext()
        Loop


        ' These labels are shown only in "ONE" mode. Lbl_Footer4 is written again later with the
        ' last month's running balance.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header5.Text = "Opening Balance : " & convAmt2FstDispFormat(COpnBal, Label11)
            Lbl_Footer4.Text = "Closing Amt. : " & convAmt2FstDispFormat(ClosingBal, Label11)
        End If


        ' "SELECTED" mode sets no Lbl_Header4 text.
        If ReportFilters(0) = "ALL" Then

            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If
        ' Lists each ledger that has posted rows (trantype 0, allowed voucher types, inside
        ' MastFilter) together with its master1 name, grouped by code and ordered by name. The
        ' mode adds a restriction on mastercode1.
        Sql = " select * from (select mastercode1,(select name from master1 as v where v.code=m.mastercode1) as pname "

        Sql = Sql & " from tran2 as m where m.trantype=0 and m." & Dim_vouchers & "  and " & MastFilter & "  "
        If ReportFilters(0) = "ALL" Then

            Sql = Sql & ""

        ElseIf ReportFilters(0) = "GROUP" Then
            ' The -1 is appended straight after setStringCOm's result, so that result must be
            ' empty or end with a separator.
            Sql = Sql & " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & setStringCOm(ReportFilters(1), False) & "-1))   "

        ElseIf ReportFilters(0) = "ONE" Then

            ' Matches either the name or the alias. Single quotes are doubled so the name stays a
            ' single SQL string literal.
            Sql = Sql & " and mastercode1 in (select code from master1 where  mastertype=2 " & " and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )   "

        ElseIf ReportFilters(0) = "SELECTED" Then

            ' TempSelectedAccount is spliced in as a list of ledger codes.
            Sql = Sql & " and mastercode1 in (" & ReportOptions.TempSelectedAccount & ")   "

        ElseIf ReportFilters(0) = "CATEGORY" Then

            Sql = Sql & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "

        End If
        Sql = Sql & " group by mastercode1 ) as v1 order by pname  "


        Rst1 = New ADODB.Recordset
        Rst1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql, 1)
        LineCount = 0
        SumDrAmtMon = 0
        SumCrAmtMOn = 0
        SumClosingBalAllLedgers = 0
        SumOpBalLedgr = 0
        SumClsBalLedgr = 0
        ' Starting at -9999 makes the first ledger's first month row take the name branch, unless
        ' some ledger has the code -9999.
        PrvCrcode = -9999

        Rst = New ADODB.Recordset


        Do While Not Rst1.EOF
            ' The per-ledger sums restart here, so each ledger's Balance column runs from that
            ' ledger's own opening balance.
            LineCount = 0
            SumOpBalLedgr = 0
            SumDrAmtMon = 0
            SumCrAmtMOn = 0
            SumClosingBalAllLedgers = 0

            ' Returns one row per month number for this ledger. Dr sums the negative v8 values and
            ' Cr sums the positive ones, through subqueries matched on month(dated). Months of
            ' different years within the range fall into one group.
            SQL_1 = " select month(dated) as mon, "
            SQL_1 = SQL_1 & " (select sum(v8) from tran2 as m where  m.v8<0 and m.trantype=0 and month(m.dated) = month(tran2.dated) and " & MastFilter & " and m." & Dim_vouchers & " and m.mastercode1 in (" & Rst1.Fields("mastercode1").Value & ") ) as Dr,"
            SQL_1 = SQL_1 & " (select sum(v8) from tran2 as m where  m.v8>0 and m.trantype=0 and month(m.dated) = month(tran2.dated) and " & MastFilter & " and m." & Dim_vouchers & " and m.mastercode1 in (" & Rst1.Fields("mastercode1").Value & ") ) as Cr"

            SQL_1 = SQL_1 & " from tran2 where trantype=0  and " & MastFilter & "  and " & Dim_vouchers & " and mastercode1 in (" & Rst1.Fields("mastercode1").Value & ") "

            SQL_1 = SQL_1 & " group by month(dated) order by month(dated) "

            Rst = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL_1, 1)

            If Rst.RecordCount > 0 Then

                Do While Not Rst.EOF
                    Data(0) = ""
                    Data(1) = ""
                    Data(2) = ""
                    Data(3) = ""
                    Data(4) = ""
                    Data(5) = ""
                    Data(6) = ""
                    Data(7) = ""
                    Data(8) = ""
                    Data(9) = ""
                    Data(10) = ""
                    LineCount = 0

                    ' MonYr and DrParam become the from and to dates in the row Tag. DrParam is
                    ' moved back one day from the value DateTo2String returns, then formatted as a
                    ' SQL date.
                    MonYr = Date2String(MonthName1(Rst.Fields(0).Value, False))
                    DrParam = DateTo2String(MonthName1(Rst.Fields(0).Value, False))
                    DrParam = SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, DrParam), 0, False)

                    ' This opening balance depends only on the ledger code and the from date, so
                    ' every month row of a ledger gets the same value. In "ONE" mode COpnBal keeps
                    ' the figure from the earlier account query.
                    If ReportFilters(0) <> "ONE" Then

                        SqlOpn = "select sum(v12) as opn from (select v12 from master1 where code in (" & Rst1.Fields("mastercode1").Value & ") union all select v8 from tran2 where mastercode1 in (" & Rst1.Fields("mastercode1").Value & ") "

                        SqlOpn = SqlOpn & " and dated < " & SqlFormatter.FormatDateLiteral(bcode, 0, False) & ") as v"
                        CLSRst = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlOpn, 1)
                        COpnBal = 0

                        Do While Not CLSRst.EOF
                            If Not IsDBNull(CLSRst.Fields("opn").Value) Then
                                COpnBal = CLSRst.Fields("opn").Value
                            End If
                            CLSRst.MoveNext()
                        Loop
                    End If
                    If ReportFilters(0) <> "ONE" Then

                        ' Only a ledger's first month row shows its name, and later rows get a
                        ' blank Account cell. A NULL name leaves the cell empty, because Data was
                        ' cleared above.
                        If PrvCrcode <> Rst1.Fields("mastercode1").Value Then

                            If IsDBNull(Rst1.Fields("pname").Value) = False Then
                                Data(LineCount) = Rst1.Fields("pname").Value
                            End If
                            LineCount = LineCount + 1
                        Else
                            Data(LineCount) = ""
                            LineCount = LineCount + 1
                        End If
                        PrvCrcode = Rst1.Fields("mastercode1").Value
                    End If
                    Data(LineCount) = MonthName1(Rst.Fields(0).Value, False)
                    LineCount = LineCount + 1


                    If ReportFilters(0) <> "ONE" Then

                        ' A zero opening balance is printed through FormatAmount, not through the
                        ' display format.
                        If COpnBal = 0 Then
                            Data(LineCount) = NumberToWords.FormatAmount(0, 2)
                        Else
                            Data(LineCount) = convAmt2FstDispFormat(COpnBal, Label11)
                        End If

                        LineCount = LineCount + 1

                    End If


                    ' In "ONE" mode Debit sits at index 1 and Credit at index 2. The same indexes
                    ' in Throw_Total_Footer add up the column totals across months, and a blank
                    ' slot is treated as 0 first.
                    If ReportFilters(0) = "ONE" Then
                        If Not IsDBNull(Rst.Fields("dr").Value) Then
                            ' Dr holds negative sums, so it is negated for display, while
                            ' SumDrAmtMon keeps the signed value.
                            Data(LineCount) = convAmt2StdFormat(Rst.Fields("dr").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(LineCount))) = 0 Then Throw_Total_Footer(LineCount) = 0
                            Throw_Total_Footer(LineCount) = NumberToWords.FormatAmount(Throw_Total_Footer(LineCount) + CDbl(Rst.Fields("dr").Value * -1), 2)
                            SumDrAmtMon = SumDrAmtMon + Rst.Fields("dr").Value
                            LineCount = LineCount + 1
                        Else
                            Data(LineCount) = NumberToWords.FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(LineCount))) = 0 Then Throw_Total_Footer(LineCount) = 0
                            Throw_Total_Footer(LineCount) = NumberToWords.FormatAmount(Throw_Total_Footer(LineCount) + 0, 2)
                            SumDrAmtMon = SumDrAmtMon + 0
                            LineCount = LineCount + 1
                        End If


                        If Not IsDBNull(Rst.Fields("cr").Value) Then
                            Data(LineCount) = convAmt2StdFormat(Rst.Fields("cr").Value, AppGlobals.InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(LineCount))) = 0 Then Throw_Total_Footer(LineCount) = 0
                            Throw_Total_Footer(LineCount) = NumberToWords.FormatAmount(Throw_Total_Footer(LineCount) + CDbl(Rst.Fields("cr").Value), 2)
                            SumCrAmtMOn = SumCrAmtMOn + Rst.Fields("cr").Value
                            LineCount = LineCount + 1
                        Else
                            Data(LineCount) = NumberToWords.FormatAmount(0, 2)
                            If Len(Trim(Throw_Total_Footer(LineCount))) = 0 Then Throw_Total_Footer(LineCount) = 0
                            Throw_Total_Footer(LineCount) = NumberToWords.FormatAmount(Throw_Total_Footer(LineCount) + 0, 2)
                            SumCrAmtMOn = SumCrAmtMOn + 0
                            LineCount = LineCount + 1
                        End If

                    Else
                        If Not IsDBNull(Rst.Fields("dr").Value) Then
                            Data(LineCount) = convAmt2StdFormat(Rst.Fields("dr").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                            SumDrAmtMon = SumDrAmtMon + Rst.Fields("dr").Value
                            LineCount = LineCount + 1
                        Else
                            Data(LineCount) = NumberToWords.FormatAmount(0, 2)
                            SumDrAmtMon = SumDrAmtMon + 0
                            LineCount = LineCount + 1
                        End If
                        If Not IsDBNull(Rst.Fields("cr").Value) Then
                            Data(LineCount) = convAmt2StdFormat(Rst.Fields("cr").Value, AppGlobals.InventorySettings.QtyDecimal)
                            SumCrAmtMOn = SumCrAmtMOn + Rst.Fields("cr").Value
                            LineCount = LineCount + 1
                        Else
                            Data(LineCount) = NumberToWords.FormatAmount(0, 2)
                            SumCrAmtMOn = SumCrAmtMOn + 0
                            LineCount = LineCount + 1
                        End If
                    End If
                    ' Running balance: the opening plus the signed debits and credits so far.
                    ' Example: an opening of 1000 with Dr -300 and Cr 200 in month one gives 900;
                    ' Dr -100 and Cr 0 in month two then gives 800.
                    SumClosingBalAllLedgers = COpnBal + SumDrAmtMon + SumCrAmtMOn
                    Data(LineCount) = convAmt2FstDispFormat(SumClosingBalAllLedgers, Label11)
                    LineCount = LineCount + 1

                    If ReportFilters(0) = "ONE" Then
                        ' This is overwritten every month, so the footer ends up showing the last
                        ' month's balance.
                        Lbl_Footer4.Text = "Closing Amt. : " & convAmt2FstDispFormat(SumClosingBalAllLedgers, Label11)
                    End If

                    LBLITEM = New ListViewItem(Data)

                    If ReportFilters(0) = "ONE" Then
                        ' The Tag is semicolon-separated: the report id, the account name, the
                        ' month's from and to dates, and then fixed option values.
                        LBLITEM.Tag = "Rep5026;" & ReportFilters(2) & ";" & MonYr & ";" & DrParam & ";Name;Single Account (Auto);N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                    Else
                        LBLITEM.Tag = "Rep5026;" & Rst1.Fields("pname").Value & ";" & MonYr & ";" & DrParam & ";Name;Single Account (Auto);N;N;N;N;N;N;All Entries;N;N;N;N;N;"
                    End If

                    MastList.Items.Add(LBLITEM)

                    Rst.MoveNext()
                Loop
            End If

            ' Each ledger ends with four rows: a dashed line under Debit and Credit, a Total row
            ' with the signed debit sum negated, a second dashed line and a blank spacer row.
            If ReportFilters(0) <> "ONE" Then
                SumClsBalLedgr = SumOpBalLedgr + SumDrAmtMon + SumCrAmtMOn

                Data(0) = ""
                Data(1) = ""
                Data(2) = ""
                Data(3) = "---------------"
                Data(4) = "---------------"
                Data(5) = ""

                LBLITEM = New ListViewItem(Data)

                MastList.Items.Add(LBLITEM)

                Data(0) = ""
                Data(1) = "Total"
                Data(2) = ""
                Data(3) = NumberToWords.FormatAmount(SumDrAmtMon * -1, 2)
                Data(4) = NumberToWords.FormatAmount(SumCrAmtMOn, 2)
                Data(5) = ""

                LBLITEM = New ListViewItem(Data)

                MastList.Items.Add(LBLITEM)

                Data(0) = ""
                Data(1) = ""
                Data(2) = ""
                Data(3) = "---------------"
                Data(4) = "---------------"
                Data(5) = ""

                LBLITEM = New ListViewItem(Data)

                MastList.Items.Add(LBLITEM)
                Data(0) = ""
                Data(1) = ""
                Data(2) = ""
                Data(3) = ""
                Data(4) = ""
                Data(5) = ""

                LBLITEM = New ListViewItem(Data)

                MastList.Items.Add(LBLITEM)


            End If
            Rst1.MoveNext()
        Loop
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Sets the same flags and hidden progress bar that the early exit leaves, so every call
        ' ends in the same state.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
#End Region


#End Region
End Class
