' Builds the "Bank Clear Entries" bank reconciliation report for one bank account in a ListView,
' using filter values passed in ReportFilters (0 account name, 1 and 2 from/to dates, 3 the
' master1 column shown as party name, 4 and 5 "Y" flags for narration and instrument columns, 6
' entries caption). It first adds opening rows from bankrcopn, then voucher rows from tran2 whose
' clrvch is non-zero. Both passes fill the same reused 11-cell row array and add running totals
' into Throw_Total_Footer slots 4 (deposits), 5 (withdrawals) and 7 (bank amount). The caller's
' ReportReload flag and the shared StockValuationReport.ReportOptions flags control whether the
' list is rebuilt or left as is, and allow an abort partway through.
Partial Public Class AccRepModule

    Public Sub LoadBankClearEntries(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ListItm As ListViewItem
        Dim CSet1 As ADODB.Recordset
        Dim CSet3 As ADODB.Recordset
        Dim Sqlstr As String
        Dim Sqlstr3 As String
        Dim colcount As Integer
        Dim TranAmount As Double
        Dim TotalHeader() As String
        Dim StrSg As Integer

        ' When refresh is checked and a previous load already set ReportReload, the method only
        ' resets the shared flags and hides the progress bar, so the list keeps its earlier rows.
        ' This exit comes before the Try, so no recordset is involved yet.
        If RefreshReport.Checked And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Marking the reload here means a second call with refresh still checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "Bank Reconciliation - Bank Clear Entries"
        ' Items and columns are both cleared because the column set depends on the narration and
        ' instrument flags, which can change between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call StockValuationReport.frx(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The eight fixed columns match row cells 0 to 7; optional columns are appended after them
        ' in the same order the rows fill cells 8 onward.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
        MastList.Columns.Add("Deposit (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Withdrawls (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bank Amt (" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)
        End If

        ' Eleven cells (0 to 10) cover the eight fixed columns plus narration, instrument type and
        ' instrument number when both flags are "Y".
        ReDim TotalHeader(10)

        Call StockValuationReport.vchrpt("BankClearEntries", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Header2 and Header3 are assigned after the second frx call, so any value frx leaves in
        ' them is replaced here.
        Lbl_Header4.Text = "Entries : " & ReportFilters.Item(6)
        Call StockValuationReport.frx(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
            Lbl_Header3.Text = "From : " & StockValuationReport.Chng_Date_Form(ReportFilters.Item(1)) & " To : " & StockValuationReport.Chng_Date_Form(ReportFilters.Item(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(0)
        ' BeginUpdate stops repainting during the bulk adds; every path that leaves after this
        ' point calls EndUpdate, the abort path included.
        MastList.BeginUpdate()

        ' The pname subquery reads the column named by ReportFilters item 3 from master1 for the
        ' entry's mastercode2, so the caller picks which master field is displayed.
        Sqlstr = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
        Sqlstr = Sqlstr & ",(select " & ReportFilters.Item(3) & " from master1 where code=bankrcopn.mastercode2) as pname "
        ' Only opening entries with status -1 for the selected bank account within the date range
        ' are read.
        Sqlstr = Sqlstr & " from bankrcopn where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and status=-1 "
        Sqlstr = Sqlstr & " and entrydate >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and entrydate <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
        ' Ordering by type puts all type 0 rows (deposits) before type 1 rows (withdrawals), each
        ' in srno order.
        Sqlstr = Sqlstr & " order by type,srno"
        Try
        CSet1 = New ADODB.Recordset
        ' The recordset returned by RunSqlQueryReturn replaces the one created on the line above.
        CSet1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstr, 1)
        If CSet1.RecordCount > 0 Then
            Do While Not CSet1.EOF
                ' The row array is shared by every row, so each cell is blanked first; otherwise a
                ' cell not written for this row would keep the previous row's text.
                TotalHeader(0) = ""
                TotalHeader(1) = ""
                TotalHeader(2) = ""
                TotalHeader(3) = ""
                TotalHeader(4) = ""
                TotalHeader(5) = ""
                TotalHeader(6) = ""
                TotalHeader(7) = ""
                TotalHeader(8) = ""
                TotalHeader(9) = ""
                TotalHeader(10) = ""
                If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
                    TotalHeader(0) = StockValuationReport.Chng_Date_Form(CSet1.Fields("entrydate").Value)
                Else
                    TotalHeader(0) = Format(CSet1.Fields("entrydate").Value, "dd-MM-yyyy")
                End If

                ' Opening rows have no voucher type, so the Type column shows the fixed marker
                ' "Opn".
                TotalHeader(1) = "Opn"
                TotalHeader(2) = CSet1.Fields("vchno").Value
                TotalHeader(3) = If(IsDBNull(CSet1.Fields("pname").Value), "", CSet1.Fields("pname").Value)
                ' Type 0 puts the amount under Deposit and type 1 under Withdrawals. Any other
                ' type leaves both cells blank and adds nothing to the totals.
                If CSet1.Fields("type").Value = 0 Then
                    TotalHeader(4) = NumberToWords.FormatAmount(CSet1.Fields("v1").Value, 2)
                    ' A blank footer slot is seeded with 0 before adding. For example, "" becomes
                    ' 0, and adding 150.5 gives 150.5, which is passed through FormatAmount with 2
                    ' as the second argument.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(CSet1.Fields("v1").Value), 2)
                    TotalHeader(5) = ""
                ElseIf CSet1.Fields("type").Value = 1 Then
                    TotalHeader(4) = ""
                    TotalHeader(5) = NumberToWords.FormatAmount(CSet1.Fields("v1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + CDbl(CSet1.Fields("v1").Value), 2)
                End If
                ' The clear date is shown only when status is -1; a null or 0 status leaves the
                ' Clr. Date cell blank.
                If Not IsDBNull(CSet1.Fields("status").Value) Then
                    If CSet1.Fields("status").Value = -1 Then
                        If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
                            TotalHeader(6) = StockValuationReport.Chng_Date_Form(CSet1.Fields("cleardate").Value)
                        Else
                            TotalHeader(6) = Format(CSet1.Fields("cleardate").Value, "dd-MM-yyyy")
                        End If
                    ElseIf CSet1.Fields("status").Value = 0 Then
                        TotalHeader(6) = ""
                    End If
                Else
                    TotalHeader(6) = ""
                End If

                ' Opening rows never fill Bank Amt and never add to footer slot 7.
                TotalHeader(7) = ""
                ' colcount tracks the next free cell after the fixed columns. With narration off
                ' and instruments on, for example, instrument type goes to cell 8 and number to
                ' cell 9.
                colcount = 8
                If ReportFilters.Item(4) = "Y" Then
                    TotalHeader(colcount) = If(IsDBNull(CSet1.Fields("narration").Value), "", CSet1.Fields("narration").Value)
                    colcount = colcount + 1
                End If
                If ReportFilters.Item(5) = "Y" Then
                    If Not IsDBNull(CSet1.Fields("insttype").Value) Then
                        ' An insttype value outside 0 to 8 writes nothing, leaving the cell blank
                        ' from the reset above, but colcount still advances so the number stays in
                        ' its column.
                        If CSet1.Fields("insttype").Value = 1 Then
                            TotalHeader(colcount) = "RTGS"
                        ElseIf CSet1.Fields("insttype").Value = 2 Then
                            TotalHeader(colcount) = "NEFT"
                        ElseIf CSet1.Fields("insttype").Value = 3 Then
                            TotalHeader(colcount) = "CHQ"
                        ElseIf CSet1.Fields("insttype").Value = 4 Then
                            TotalHeader(colcount) = "P.O."
                        ElseIf CSet1.Fields("insttype").Value = 5 Then
                            TotalHeader(colcount) = "D.D"
                        ElseIf CSet1.Fields("insttype").Value = 6 Then
                            TotalHeader(colcount) = "ECS"
                        ElseIf CSet1.Fields("insttype").Value = 7 Then
                            TotalHeader(colcount) = "A2A"
                        ElseIf CSet1.Fields("insttype").Value = 8 Then
                            TotalHeader(colcount) = "Other"

                        ElseIf CSet1.Fields("insttype").Value = 0 Then
                            TotalHeader(colcount) = "N.A"

                        End If

                        colcount = colcount + 1

                    Else
                        TotalHeader(colcount) = ""
                        colcount = colcount + 1
                    End If
                    ' The instrument number goes into the cell right after the type, and colcount
                    ' is not advanced again because it is the last optional column.
                    If Not IsDBNull(CSet1.Fields("instno").Value) Then
                        TotalHeader(colcount) = CSet1.Fields("instno").Value
                    Else
                        TotalHeader(colcount) = ""
                    End If
                End If
                ListItm = New ListViewItem(TotalHeader)
                ' The Tag records the row kind and its keys as "Account;type;srno;mastercode1;" so
                ' code handling the list can tell opening rows from voucher rows.
                ListItm.Tag = "Account;" & CSet1.Fields("type").Value & ";" & CSet1.Fields("srno").Value & ";" & CSet1.Fields("mastercode1").Value & ";"
                MastList.Items.Add(ListItm)
                CSet1.MoveNext()
            Loop
        End If

        ' For each tran2 line, pname is the first line (by srno) of the same voucher and date on
        ' the opposite sign of v8. A line with negative v8 takes the first positive one, and the
        ' reverse, so the row shows the counter account.
        Sqlstr3 = "   select vv.*,mm.name as pname1 from " & _
        "(select seriescode,dated,vchtype,vchno,v6,t2,vchcode,mastercode1,v2 as withdraw ,v1 as deposit,t1,srno,clrdated,clrvch,t.v8, " & _
         "iif(t.v8<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode=t.vchcode and dated = t.dated order by srno),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode=t.vchcode and dated = t.dated order by srno)) as pname "
        ' v3 is exposed as bank and feeds the Bank Amt column.
        Sqlstr3 = Sqlstr3 & ",v3  as bank"
        Sqlstr3 = Sqlstr3 & " from tran2 as t where Trantype = 0 " & _
           " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
        ' Only lines for the selected bank account with a non-zero clrvch are included. Cells
        ' later show a clear date only when clrvch is -1.
        Sqlstr3 = Sqlstr3 & " and mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and clrvch<>0  "

        ' The left join keeps lines whose counter account has no master1 match, leaving pname1
        ' null. Ordering by dated then vchcode keeps the lines of one voucher next to each other,
        ' which the grouping below relies on.
        Sqlstr3 = Sqlstr3 & " group by seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1,v2,v3,v8,t1,srno,clrdated,clrvch  ) as vv left join master1 as mm on mm.code = vv.pname order by dated,vchcode,vchno,srno"

        CSet3 = New ADODB.Recordset
        CSet3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstr3, 1)
        ' to1 is a shared counter that starts at 1 so the first row already shows some progress.
        StockValuationReport.to1 = 1
        TranAmount = 0.0
        StrSg = 0
        If CSet3.RecordCount > 0 Then
            Do While Not CSet3.EOF
                ' reportAbort is checked before each voucher row so a run can stop partway. The
                ' rows added so far stay in the list, and Finally still closes the recordsets.
                If StockValuationReport.ReportOptions.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' The progress percent is counter over total rows. With 4 rows the bar reads 25,
                ' 50, 75, then 100.
                PrgressBar.Value = (StockValuationReport.to1 / CSet3.RecordCount) * 100
                StockValuationReport.to1 = StockValuationReport.to1 + 1
                TotalHeader(0) = ""
                TotalHeader(1) = ""
                TotalHeader(2) = ""
                TotalHeader(3) = ""
                TotalHeader(4) = ""
                TotalHeader(5) = ""
                TotalHeader(6) = ""
                TotalHeader(7) = ""
                TotalHeader(8) = ""
                TotalHeader(9) = ""
                TotalHeader(10) = ""
                ' TranAmount holds the previous row's vchcode. A change starts a new voucher,
                ' whose first line shows date, type, number and account. For example, vchcode 57,
                ' 57, 60 gives a full row, a row with only account and amounts, then a full row.
                If TranAmount <> CSet3.Fields("vchcode").Value Then
                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
                        TotalHeader(0) = StockValuationReport.Chng_Date_Form(CSet3.Fields("dated").Value)
                    Else
                        TotalHeader(0) = Format(CSet3.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' Vchtype2ShortName turns the numeric voucher type into the short text shown
                    ' in the Type column.
                    TotalHeader(1) = AppGlobals.MasterData.Vchtype2ShortName(CSet3.Fields("vchtype").Value)
                    TotalHeader(2) = Trim(CSet3.Fields("vchno").Value)
                    ' A null pname1 leaves the Account cell blank instead of failing on the
                    ' assignment.
                    If Not IsDBNull(CSet3.Fields("pname1").Value) Then TotalHeader(3) = CSet3.Fields("pname1").Value


                    ' Zero amounts are shown as blank cells and are not added to the totals, so a
                    ' line normally fills only one of Deposit or Withdrawals.
                    If NumberToWords.FormatAmount(CSet3.Fields("deposit").Value, 2) = 0 Then
                        TotalHeader(4) = ""
                    Else
                        TotalHeader(4) = NumberToWords.FormatAmount(CSet3.Fields("deposit").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(CSet3.Fields("deposit").Value), 2)
                    End If
                    If NumberToWords.FormatAmount(CSet3.Fields("withdraw").Value, 2) = 0 Then
                        TotalHeader(5) = ""
                    Else
                        TotalHeader(5) = NumberToWords.FormatAmount(CSet3.Fields("withdraw").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + CDbl(CSet3.Fields("withdraw").Value), 2)
                    End If
                    ' The clear date appears only when clrvch is -1 and clrdated is not null;
                    ' other non-zero clrvch values show a blank date.
                    If CSet3.Fields("clrvch").Value = -1 Then
                        If Not IsDBNull(CSet3.Fields("clrdated").Value) Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
                                TotalHeader(6) = StockValuationReport.Chng_Date_Form(CSet3.Fields("clrdated").Value)
                            Else
                                TotalHeader(6) = Format(CSet3.Fields("clrdated").Value, "dd-MM-yyyy")
                            End If
                        Else
                            TotalHeader(6) = ""
                        End If
                    Else
                        TotalHeader(6) = ""
                    End If


                    ' Bank Amt always shows the absolute value of v3, and footer slot 7 sums those
                    ' absolute values. For example, -250 is shown as 250 and adds 250 to the
                    ' total.
                    If NumberToWords.FormatAmount(CSet3.Fields("bank").Value, 2) < 0 Then
                        TotalHeader(7) = NumberToWords.FormatAmount(CSet3.Fields("bank").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + CDbl(CSet3.Fields("bank").Value * -1), 2)
                    Else
                        TotalHeader(7) = NumberToWords.FormatAmount(CSet3.Fields("bank").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + CDbl(CSet3.Fields("bank").Value), 2)
                    End If
                    ' The optional cells are filled in the same order as the optional columns were
                    ' added, so each value lines up under its heading.
                    colcount = 8
                    If ReportFilters.Item(4) = "Y" Then
                        ' Unlike the opening rows, narration and instrument number (t1, t2) are
                        ' assigned without a null check.
                        TotalHeader(colcount) = CSet3.Fields("t1").Value
                        colcount = colcount + 1
                    End If
                    If ReportFilters.Item(5) = "Y" Then
                        ' v6 holds the instrument type code here, using the same code-to-label
                        ' mapping as insttype on opening rows.
                        If CSet3.Fields("v6").Value = 1 Then
                            TotalHeader(colcount) = "RTGS"
                        ElseIf CSet3.Fields("v6").Value = 2 Then
                            TotalHeader(colcount) = "NEFT"
                        ElseIf CSet3.Fields("v6").Value = 3 Then
                            TotalHeader(colcount) = "CHQ"
                        ElseIf CSet3.Fields("v6").Value = 4 Then
                            TotalHeader(colcount) = "P.O."
                        ElseIf CSet3.Fields("v6").Value = 5 Then
                            TotalHeader(colcount) = "D.D"
                        ElseIf CSet3.Fields("v6").Value = 6 Then
                            TotalHeader(colcount) = "ECS"
                        ElseIf CSet3.Fields("v6").Value = 7 Then
                            TotalHeader(colcount) = "A2A"
                        ElseIf CSet3.Fields("v6").Value = 8 Then
                            TotalHeader(colcount) = "Other"
                        ElseIf CSet3.Fields("v6").Value = 0 Then
                            TotalHeader(colcount) = "N.A"
                        End If
                        colcount = colcount + 1
                        ' The instrument number takes the cell after the type. With both flags on
                        ' this is cell 10, the last slot of the array.
                        TotalHeader(colcount) = CSet3.Fields("t2").Value
                    End If
                Else
                    ' Continuation lines of the same voucher leave date, type and number blank so
                    ' the group reads as one voucher.
                    TotalHeader(0) = ""
                    TotalHeader(1) = ""
                    TotalHeader(2) = ""
                    ' Continuation lines take the account name by looking up the pname code
                    ' directly, instead of the joined pname1 used on a voucher's first line.
                    TotalHeader(3) = AppGlobals.MasterData.MasterCode2Name(CSet3.Fields("pname").Value)


                    If NumberToWords.FormatAmount(CSet3.Fields("deposit").Value, 2) = 0 Then
                        TotalHeader(4) = ""
                    Else
                        TotalHeader(4) = NumberToWords.FormatAmount(CSet3.Fields("deposit").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + CDbl(CSet3.Fields("deposit").Value), 2)
                    End If
                    If NumberToWords.FormatAmount(CSet3.Fields("withdraw").Value, 2) = 0 Then
                        TotalHeader(5) = ""
                    Else
                        TotalHeader(5) = NumberToWords.FormatAmount(CSet3.Fields("withdraw").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = NumberToWords.FormatAmount(Throw_Total_Footer(5) + CDbl(CSet3.Fields("withdraw").Value), 2)
                    End If
                    If CSet3.Fields("clrvch").Value = -1 Then
                        If Not IsDBNull(CSet3.Fields("clrdated").Value) Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = ENG Then
                                TotalHeader(6) = StockValuationReport.Chng_Date_Form(CSet3.Fields("clrdated").Value)
                            Else
                                TotalHeader(6) = Format(CSet3.Fields("clrdated").Value, "dd-MM-yyyy")
                            End If
                        Else
                            TotalHeader(6) = ""
                        End If
                    Else
                        TotalHeader(6) = ""
                    End If


                    If NumberToWords.FormatAmount(CSet3.Fields("bank").Value, 2) < 0 Then
                        TotalHeader(7) = NumberToWords.FormatAmount(CSet3.Fields("bank").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + CDbl(CSet3.Fields("bank").Value * -1), 2)
                    Else
                        TotalHeader(7) = NumberToWords.FormatAmount(CSet3.Fields("bank").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = NumberToWords.FormatAmount(Throw_Total_Footer(7) + CDbl(CSet3.Fields("bank").Value), 2)
                    End If
                    colcount = 8
                    If ReportFilters.Item(4) = "Y" Then
                        TotalHeader(colcount) = CSet3.Fields("t1").Value
                        colcount = colcount + 1
                    End If
                    If ReportFilters.Item(5) = "Y" Then
                        If CSet3.Fields("v6").Value = 1 Then
                            TotalHeader(colcount) = "RTGS"
                        ElseIf CSet3.Fields("v6").Value = 2 Then
                            TotalHeader(colcount) = "NEFT"
                        ElseIf CSet3.Fields("v6").Value = 3 Then
                            TotalHeader(colcount) = "CHQ"
                        ElseIf CSet3.Fields("v6").Value = 4 Then
                            TotalHeader(colcount) = "P.O."
                        ElseIf CSet3.Fields("v6").Value = 5 Then
                            TotalHeader(colcount) = "D.D"
                        ElseIf CSet3.Fields("v6").Value = 6 Then
                            TotalHeader(colcount) = "ECS"
                        ElseIf CSet3.Fields("v6").Value = 7 Then
                            TotalHeader(colcount) = "A2A"
                        ElseIf CSet3.Fields("v6").Value = 8 Then
                            TotalHeader(colcount) = "Other"
                        ElseIf CSet3.Fields("v6").Value = 0 Then
                            TotalHeader(colcount) = "N.A"
                        End If
                        colcount = colcount + 1
                        TotalHeader(colcount) = CSet3.Fields("t2").Value
                    End If
                End If
                ' The current vchcode is remembered after the row is built so the next row can
                ' tell whether it continues this voucher.
                TranAmount = CSet3.Fields("vchcode").Value

                ListItm = New ListViewItem(TotalHeader)
                ' Voucher rows are tagged "Voucher;vchcode;seriescode;vchtype;srno;" so the source
                ' line can be found again from the selected row.
                ListItm.Tag = "Voucher;" & CSet3.Fields("vchcode").Value & ";" & CSet3.Fields("seriescode").Value & ";" & CSet3.Fields("vchtype").Value & ";" & CSet3.Fields("srno").Value & ";"
                MastList.Items.Add(ListItm)
                CSet3.MoveNext()
            Loop
        End If
        ' On normal completion the shared flags are set and the progress bar is hidden, the same
        ' end state as the early-exit guard.
        MastList.EndUpdate()
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending paint and input messages so the hidden progress
        ' bar and the finished list appear at once.
        System.Windows.Forms.Application.DoEvents()
        Finally
            ' Finally runs on normal end, on the abort Exit Sub and on an exception, closing each
            ' recordset only if it exists and is still open.
            If CSet1 IsNot Nothing AndAlso CSet1.State = ADODB.ObjectStateEnum.adStateOpen Then CSet1.Close()
            If CSet3 IsNot Nothing AndAlso CSet3.State = ADODB.ObjectStateEnum.adStateOpen Then CSet3.Close()
        End Try
    End Sub


End Class
