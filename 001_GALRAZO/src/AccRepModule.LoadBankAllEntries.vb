' Builds the bank reconciliation listing for one bank account in a ListView. It either builds the
' listing itself or hands off to the cleared or uncleared variant, chosen by ReportFilters item 6.
' The full listing runs two queries in turn: opening entries from bankrcopn, then voucher lines
' from tran2. Each row is written into one reusable eleven-cell array before it becomes a
' ListViewItem. Deposit, withdrawal and bank amounts from both passes are summed as formatted
' strings into Throw_Total_Footer slots 4, 5 and 7. ReportReload, RefreshReport and the shared
' ReportOptions flags tmpentercnt and reportAbort decide whether a call rebuilds the list or only
' resets state.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportReload is ByRef, so the True set during a rebuild is what the caller sees afterwards.
    ''' That value is also what the next call tests to decide whether to skip the rebuild.
    ''' </summary>
    Public Sub LoadBankAllEntries(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim t(10) As String : Dim i As ListViewItem
        Dim RS As ADODB.Recordset
        Dim RS1 As ADODB.Recordset
        Dim strSql As String

        Dim cnt As Integer
        Dim cmpcnt As Integer
        Dim tmp_result As Double
        Dim crs As Long
        Dim dtfrom, dtupto As Date
        Dim strArr() As String

        ' With RefreshReport checked and a build already done, the call only resets the shared
        ' flags and hides the progress bar, and the list keeps its current rows. A False
        ' ReportReload always leads to a rebuild.
        If RefreshReport.Checked And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' This is set before the branch on item 6, so the cleared and uncleared methods
            ' receive ReportReload as True.
            ReportReload = True

            LableHading.Text = "Bank Reconciliation Entries"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' This is called before any row is added, so the footer slots summed below start from
            ' whatever values this call leaves in Throw_Total_Footer.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Only the two named values delegate and return. "All Entries" and any other text fall
            ' through to the full listing built here.
            If ReportFilters.Item(6) = "All Entries" Then
            ElseIf ReportFilters.Item(6) = "Cleared Entries" Then
                LoadBankClearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
                Exit Sub
            ElseIf ReportFilters.Item(6) = "Uncleared Entries" Then
                LoadBankUnclearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
                Exit Sub
            End If

            ' The order of these eight fixed columns sets the cell indexes 0 to 7 that every row
            ' below fills.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
            MastList.Columns.Add("Deposit (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Withdrawls (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bank Amt (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            ' Optional columns are appended in the same order that cmpcnt fills cells 8 onward.
            ' The Y checks here and in both loops must stay in step.
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)

            End If

            ' The array holds eleven cells, 0 to 10, enough for the eight fixed columns and all
            ' three optional ones. Another column would need a larger array and a longer reset in
            ' both loops.
            ReDim t(10)
            StockValuationReport.FillListHeaderWidth("BankAllEntries", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The company date style is used only when Comp_CompanyDateType equals DateFormatTag.
            ' Otherwise dates print as dd-MM-yyyy, and each row's date cells follow the same test.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "From : " & FormatCompanyDate(CDate(ReportFilters.Item(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters.Item(2)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(0)
            Lbl_Header4.Text = "Entries : " & ReportFilters.Item(6)

            ' BeginUpdate is matched by EndUpdate both on the abort exit inside the voucher loop
            ' and at the normal end.
            MastList.BeginUpdate()
            'Openings
            strSql = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
            ' Item 3 is spliced in as a column name, so it picks which master1 field becomes pname
            ' for each opening's mastercode2.
            strSql = strSql & ",(select " & ReportFilters.Item(3) & " from master1 where code=bankrcopn.mastercode2) as pname "
            crs = 0
            ' No status condition applies here, so openings are listed whether cleared or not.
            ' Only the account and the inclusive date range limit them.
            strSql = strSql & " from bankrcopn where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, crs) & " "
            strSql = strSql & " and entrydate >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and entrydate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
            ' Sorting by type puts every type 0 opening ahead of the type 1 ones, and each group
            ' is in srno order.
            strSql = strSql & " order by type,srno"
            RS1 = New ADODB.Recordset
            RS1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)
            If RS1.RecordCount > 0 Then
                Do While RS1.EOF = False
                    t(0) = ""
                    t(1) = ""
                    t(2) = ""
                    t(3) = ""
                    t(4) = ""
                    t(5) = ""
                    t(6) = ""
                    t(7) = ""
                    t(8) = ""
                    t(9) = ""
                    t(10) = ""

                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        t(0) = FormatCompanyDate(CDate(RS1("entrydate").Value))
                    Else
                        t(0) = Format(RS1("entrydate").Value, "dd-MM-yyyy")
                    End If

                    ' Opening rows always show Opn as their type and leave cell 7 blank, so footer
                    ' slot 7 collects bank amounts from voucher lines only.
                    t(1) = "Opn"
                    t(2) = RS1("vchno").Value
                    t(3) = If(IsDBNull(RS1("pname").Value), "", RS1("pname").Value)


                    ' Type 0 fills the deposit cell and slot 4, and type 1 fills the withdrawal
                    ' cell and slot 5. Any other type leaves both cells blank from the reset and
                    ' adds nothing.
                    If RS1("type").Value = 0 Then 'deposit
                        t(4) = NumberToWords.FormatAmount(CDbl(RS1("v1").Value), 2)
                        ' An empty slot is seeded with 0 so that CDbl can read it, and the running
                        ' total is stored back as a FormatAmount string. For example, a blank slot
                        ' followed by 1200 and then 350.5 ends up holding the formatted 1550.5.
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(CDbl(RS1("v1").Value)), 2)
                        t(5) = ""
                    ElseIf RS1("type").Value = 1 Then 'Withdrawal
                        t(4) = ""
                        t(5) = NumberToWords.FormatAmount(CDbl(RS1("v1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(CDbl(RS1("v1").Value)), 2)
                    End If


                    ' A cleared opening has status -1 and shows its cleardate. Status 0, a null or
                    ' any other value leaves the cell blank.
                    If Not IsDBNull(RS1("status").Value) Then
                        If RS1("status").Value = -1 Then 'cleared
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                t(6) = FormatCompanyDate(CDate(RS1("cleardate").Value))
                            Else
                                t(6) = Format(RS1("cleardate").Value, "dd-MM-yyyy")
                            End If
                        ElseIf RS1("status").Value = 0 Then
                            t(6) = ""
                        End If
                    Else
                        t(6) = ""
                    End If


                    t(7) = ""

                    ' Optional cells begin at index 8, and cmpcnt advances only for enabled
                    ' columns. With narration off, the instrument type lands in index 8.
                    cmpcnt = 8

                    If ReportFilters.Item(4) = "Y" Then            'Narration
                        t(cmpcnt) = If(IsDBNull(RS1("narration").Value), "", RS1("narration").Value)
                        cmpcnt = cmpcnt + 1
                    End If

                    If ReportFilters.Item(5) = "Y" Then            'Instrument Type and number
                        ' A null instrument type still advances cmpcnt, which keeps the number in
                        ' its own column. Codes outside 0 to 8 leave the type cell blank from the
                        ' reset.
                        If Not IsDBNull(RS1("insttype").Value) Then
                            If RS1("insttype").Value = 1 Then
                                t(cmpcnt) = "RTGS"
                            ElseIf RS1("insttype").Value = 2 Then
                                t(cmpcnt) = "NEFT"
                            ElseIf RS1("insttype").Value = 3 Then
                                t(cmpcnt) = "CHQ"
                            ElseIf RS1("insttype").Value = 4 Then
                                t(cmpcnt) = "P.O."
                            ElseIf RS1("insttype").Value = 5 Then
                                t(cmpcnt) = "D.D"
                            ElseIf RS1("insttype").Value = 6 Then
                                t(cmpcnt) = "ECS"
                            ElseIf RS1("insttype").Value = 7 Then
                                t(cmpcnt) = "A2A"
                            ElseIf RS1("insttype").Value = 8 Then
                                t(cmpcnt) = "Other"
                            ElseIf RS1("insttype").Value = 0 Then
                                t(cmpcnt) = "N.A"
                            End If
                            cmpcnt = cmpcnt + 1
                        Else
                            t(cmpcnt) = ""
                            cmpcnt = cmpcnt + 1
                        End If
                        If Not IsDBNull(RS1("instno").Value) Then
                            t(cmpcnt) = RS1("instno").Value
                        Else
                            t(cmpcnt) = ""
                        End If
                    End If


                    i = New ListViewItem(t)
                    ' Opening rows use the tag layout Account;type;srno;mastercode1;. Voucher rows
                    ' use a different layout, so code that splits the tag on ';' must check the
                    ' first field before reading the rest.
                    i.Tag = "Account;" & RS1("type").Value & ";" & RS1("srno").Value & ";" & RS1("mastercode1").Value & ";"
                    MastList.Items.Add(i)
                    RS1.MoveNext()
                Loop
            End If

            strSql = "  select vv.*,mm.name as pname1 from (select seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v2 as withdraw ,v1 as deposit,t1,srno,clrdated,clrvch, t.v8 , "
            ' pname finds the voucher's other side. A line with negative v8 gets the mastercode1
            ' of the lowest-srno trantype 0 line with positive v8 in the same vchcode and date.
            ' Any other line gets the lowest-srno line with negative v8.
            strSql = strSql & "iif(t.v8<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode =t.vchcode and dated = t.dated order by srno),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode =t.vchcode and dated = t.dated  order by srno)) as pname "
            strSql = strSql & ",v3   as bank"
            crs = 0
            ' This query has no clrvch condition, so every trantype 0 line for the account in the
            ' date range is listed, cleared or not.
            strSql = strSql & " from tran2 as t where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, crs)
            strSql = strSql & " and trantype = 0 and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""

            ' Ordering by dated and then vchcode keeps each voucher's lines next to each other,
            ' which the vchcode comparison in the loop depends on. pname1 is null wherever pname
            ' matches no master1 code.
            strSql = strSql & " group by seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1,v2,v3, v8 ,t1,srno,clrdated,clrvch ) as vv left join master1 as mm on mm.code = vv.pname order by dated,vchcode,vchno,srno"

            RS = New ADODB.Recordset
            RS = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)

            ' ProgressCounter is not declared in this method and is reset to 1 here. The bar value
            ' is worked out before the increment, so with 4 records it shows 25, 50, 75 and 100.
            ProgressCounter = 1
            ' tmp_result holds the previous row's vchcode, not a computed result. Starting it at 0
            ' makes the first row a voucher head unless its vchcode is 0.
            tmp_result = 0
            cnt = 0
            If RS.RecordCount > 0 Then
                Do While RS.EOF = False
                    ' The flag is checked once per row, so an abort takes effect between rows.
                    ' Nothing in this method sets reportAbort back to False.
                    If StockValuationReport.ReportOptions.reportAbort Then
                        MastList.EndUpdate()
                        Exit Sub
                    End If
                    PrgressBar.Value = (ProgressCounter / RS.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    t(0) = ""
                    t(1) = ""
                    t(2) = ""
                    t(3) = ""
                    t(4) = ""
                    t(5) = ""
                    t(6) = ""
                    t(7) = ""
                    t(8) = ""
                    t(9) = ""
                    t(10) = ""

                    ' A change of vchcode starts a head row that shows the date, short type name,
                    ' number and pname1. Later lines of the same vchcode leave the date, type and
                    ' number blank.
                    If tmp_result <> RS("vchcode").Value Then

                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                            t(0) = FormatCompanyDate(CDate(RS("dated").Value))
                        Else
                            t(0) = Format(RS("dated").Value, "dd-MM-yyyy")
                        End If

                        t(1) = AppGlobals.MasterData.Vchtype2ShortName(RS("vchtype").Value) : t(2) = Trim(RS("vchno").Value)
                        If IsDBNull(RS("pname1").Value) Then
                            t(3) = ""
                        Else
                            t(3) = RS("pname1").Value
                        End If

                        ' The formatted amount is compared with 0, so a value that rounds to zero
                        ' at two decimals, such as 0.004, shows blank and is not totalled.
                        If NumberToWords.FormatAmount(CDbl(RS("deposit").Value), 2) = 0 Then
                            t(4) = ""
                        Else
                            t(4) = NumberToWords.FormatAmount(CDbl(RS("deposit").Value), 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(CDbl(RS("deposit").Value)), 2)
                        End If

                        If NumberToWords.FormatAmount(CDbl(RS("withdraw").Value), 2) = 0 Then
                            t(5) = ""
                        Else
                            t(5) = NumberToWords.FormatAmount(CDbl(RS("withdraw").Value), 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(CDbl(RS("withdraw").Value)), 2)
                        End If

                        ' A clearing date is shown only when clrvch is -1 and clrdated is not
                        ' null. Any other clrvch leaves the cell blank.
                        If RS("clrvch").Value = -1 Then
                            If Not IsDBNull(RS("clrdated").Value) Then
                                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                    t(6) = FormatCompanyDate(CDate(RS("clrdated").Value))
                                Else
                                    t(6) = Format(RS("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                t(6) = ""
                            End If
                        Else
                            t(6) = ""
                        End If

                        ' Bank amounts are shown and totalled as positive values. A line of
                        ' -250.75 shows 250.75 and adds 250.75 to slot 7.
                        If NumberToWords.FormatAmount(CDbl(RS("bank").Value), 2) < 0 Then
                            t(7) = NumberToWords.FormatAmount(RS("bank").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(RS("bank").Value * -1), 2)
                        Else
                            t(7) = NumberToWords.FormatAmount(CDbl(RS("bank").Value), 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(CDbl(RS("bank").Value)), 2)
                        End If

                        cmpcnt = 8

                        ' For voucher lines, the narration comes from t1, the instrument type from
                        ' v6 and the instrument number from t2.
                        If ReportFilters.Item(4) = "Y" Then            'Narration
                            t(cmpcnt) = RS("t1").Value
                            cmpcnt = cmpcnt + 1
                        End If

                        If ReportFilters.Item(5) = "Y" Then            'Instrument Type and number
                            If RS("v6").Value = 1 Then
                                t(cmpcnt) = "RTGS"
                            ElseIf RS("v6").Value = 2 Then
                                t(cmpcnt) = "NEFT"
                            ElseIf RS("v6").Value = 3 Then
                                t(cmpcnt) = "CHQ"
                            ElseIf RS("v6").Value = 4 Then
                                t(cmpcnt) = "P.O."
                            ElseIf RS("v6").Value = 5 Then
                                t(cmpcnt) = "D.D"
                            ElseIf RS("v6").Value = 6 Then
                                t(cmpcnt) = "ECS"
                            ElseIf RS("v6").Value = 7 Then
                                t(cmpcnt) = "A2A"
                            ElseIf RS("v6").Value = 8 Then
                                t(cmpcnt) = "Other"
                            ElseIf RS("v6").Value = 0 Then
                                t(cmpcnt) = "N.A"
                            End If
                            ' The instrument number always takes the cell right after the type
                            ' cell, even when v6 matched no code and the type cell stayed blank.
                            cmpcnt = cmpcnt + 1
                            t(cmpcnt) = RS("t2").Value
                        End If

                    Else
                        ' Continuation rows use the same amount, clearing and bank logic as head
                        ' rows and add to the same footer slots. Only the party cell differs: it
                        ' takes pname1 when present and is otherwise left blank.
                        t(0) = ""
                        t(1) = "" : t(2) = ""
                        If Not IsDBNull(RS("pname1").Value) Then t(3) = RS("pname1").Value

                        If NumberToWords.FormatAmount(CDbl(RS("deposit").Value), 2) = 0 Then
                            t(4) = ""
                        Else
                            t(4) = NumberToWords.FormatAmount(CDbl(RS("deposit").Value), 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(CDbl(RS("deposit").Value)), 2)
                        End If

                        If NumberToWords.FormatAmount(CDbl(RS("withdraw").Value), 2) = 0 Then
                            t(5) = ""
                        Else
                            t(5) = NumberToWords.FormatAmount(CDbl(RS("withdraw").Value), 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(CDbl(RS("withdraw").Value)), 2)
                        End If

                        If RS("clrvch").Value = -1 Then
                            If Not IsDBNull(RS("clrdated").Value) Then
                                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                    t(6) = FormatCompanyDate(CDate(RS("clrdated").Value))
                                Else
                                    t(6) = Format(RS("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                t(6) = ""
                            End If
                        Else
                            t(6) = ""
                        End If
                        If NumberToWords.FormatAmount(CDbl(RS("bank").Value), 2) < 0 Then
                            t(7) = NumberToWords.FormatAmount(RS("bank").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(RS("bank").Value * -1), 2)
                        Else
                            t(7) = NumberToWords.FormatAmount(CDbl(RS("bank").Value), 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(CDbl(RS("bank").Value)), 2)
                        End If

                        cmpcnt = 8

                        If ReportFilters.Item(4) = "Y" Then            'Narration
                            t(cmpcnt) = RS("t1").Value
                            cmpcnt = cmpcnt + 1
                        End If

                        If ReportFilters.Item(5) = "Y" Then            'Instrument Type and number
                            If RS("v6").Value = 1 Then
                                t(cmpcnt) = "RTGS"
                            ElseIf RS("v6").Value = 2 Then
                                t(cmpcnt) = "NEFT"
                            ElseIf RS("v6").Value = 3 Then
                                t(cmpcnt) = "CHQ"
                            ElseIf RS("v6").Value = 4 Then
                                t(cmpcnt) = "P.O."
                            ElseIf RS("v6").Value = 5 Then
                                t(cmpcnt) = "D.D"
                            ElseIf RS("v6").Value = 6 Then
                                t(cmpcnt) = "ECS"
                            ElseIf RS("v6").Value = 7 Then
                                t(cmpcnt) = "A2A"
                            ElseIf RS("v6").Value = 8 Then
                                t(cmpcnt) = "Other"
                            ElseIf RS("v6").Value = 0 Then
                                t(cmpcnt) = "N.A"
                            End If
                            cmpcnt = cmpcnt + 1
                            t(cmpcnt) = RS("t2").Value

                        End If
                    End If
                    ' This is updated after either branch has built the row, so the comparison on
                    ' the next row sees this row's vchcode.
                    tmp_result = RS("vchcode").Value


                    i = New ListViewItem(t)
                    ' Voucher rows use the tag layout Voucher;vchcode;seriescode;vchtype;srno;.
                    i.Tag = "Voucher;" & RS("vchcode").Value & ";" & RS("seriescode").Value & ";" & RS("vchtype").Value & ";" & RS("srno").Value & ";"
                    MastList.Items.Add(i)
                    RS.MoveNext()
                Loop
            End If

            MastList.EndUpdate()

            ' This leaves the same end state as the skip branch at the top: both flags True and
            ' the bar hidden. With ReportReload now True, the next call made while RefreshReport
            ' is checked takes that skip branch.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
