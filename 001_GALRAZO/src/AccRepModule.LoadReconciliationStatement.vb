' Builds a bank reconciliation statement for one bank account in a ListView by running a series of
' SQL queries through QueryExecutor and adding one row per figure. ReportFilters holds the account
' name at index 0 and the from and to dates at indexes 1 and 2, and every query filters on the
' account code looked up from that name. The ledger balance up to the to date is read first.
' Uncleared deposits and issued cheques are then totalled for the period and for the time before
' it, each from tran2 vouchers plus bankrcopn entries. The last row combines the ledger balance
' with the in-period totals, and the ReportState flags and the progress bar are reset on the way
' out.
Imports ADODB
Imports GALRAZO.AccRepModule
Partial Public Class AccRepModule

    Sub LoadReconciliationStatement(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim Item_Total() As String
        Dim Item As ListViewItem
        ' ChqAmount and ChqBEAmt collect deposits in and before the period, and bnkAmount and
        ' BnkBEAmt collect issued cheques. UsedLastCode holds the absolute in-period total that is
        ' taken off the matching before-period total.
        Dim UsedLastCode, ChqAmount, ChqBEAmt, bnkAmount, BnkBEAmt As Double
        Dim Records As ADODB.Recordset
        Dim QuryStr, QuryStr1, QuryStr11, QuryStr2, QuryStr3, SqlFindDateEnd As String
        Dim QuryStr5, QuryStr4 As String
        Dim ActualBnkAmount, mBnkAmount As Double
        Dim Todate As String
        ' When the refresh box is ticked and a report has already loaded, the call only resets the
        ' ReportState flags and hides the progress bar instead of rebuilding the list.
        If RefreshReport.Checked = True And ReportReload Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marking the load as done here means the next call with the refresh box ticked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Bank Reconciliation Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' There are only two columns, a wide Details text column and a right-aligned Amount
        ' column, and every row fills only elements 0 and 1 of Item_Total.
        MastList.Columns.Add("Details", 780, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 330, HorizontalAlignment.Right)

        ' ReDim gives four slots (0 to 3), but only the first two are ever set.
        ReDim Item_Total(3)
        Call SheetDesigning("ReconciliationStatement", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        '    'Set Headings
        Call Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header shows the date range in DateForDisp form when the company date type equals
        ' DateFormatTag; otherwise each date goes through CDate and is formatted as dd-MM-yyyy.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & DateForDisp(ReportFilters(1)) & " To : " & DateForDisp(ReportFilters(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Lbl_Header2.Text = "AccountName : " & ReportFilters(0)

        ' Todate holds the to date in the same form the header uses, and it is later passed
        ' through CDate to compare against bankrcopn clear dates.
        Todate = ""
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Todate = DateForDisp(ReportFilters(2))
        Else
            Todate = ReportFilters(2)
        End If

        ' BeginUpdate stops repainting while rows are added; both the abort exit inside the ledger
        ' loop and the normal end call EndUpdate.
        MastList.BeginUpdate()

        ' The ledger balance adds the account's master1 v12 value to the sum of v8 over its tran2
        ' rows with trantype 0 dated up to and including the to date. The union all yields two
        ' rows, which the outer sum folds into one ledgerbal; for example, a v12 of 5,000 and
        ' tran2 rows totalling 3,000 give 8,000.
        QuryStr = "select sum(ledbal) as ledgerbal " & _
        " from (select sum(v12) as ledbal " & _
        " from master1 where code=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
        QuryStr += " union all select sum(v8) as ledbal from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and trantype = 0 " & _
        " and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
        QuryStr += " ) as vv"
        Records = New ADODB.Recordset

        Records = QueryExecutor.RunSqlQueryReturn(QuryStr, 1)
        ProgressCounter = 1
        ' If the query returns no row or a null sum, this stays 0 and the first row shows zero.
        mBnkAmount = 0.0
        If Records.RecordCount > 0 Then
            While Not Records.EOF
                ' The shared abort flag is checked on each record; when it is set, the list is
                ' released from BeginUpdate and the report stops with only its header rows.
                If ReportState.reportAbort Then
                    MastList.EndUpdate()
                    Exit Sub
                End If
                If Not IsDBNull(Records.Fields("ledgerbal").Value) Then mBnkAmount = Records.Fields("ledgerbal").Value

                Records.MoveNext()
            End While
        End If
        ' SqlFindDateEnd is the interval argument passed to DateDiff in the queries below. Outside
        ' the "Acc_Model" model its single quotes become double quotes, giving "D" instead of 'D'.
        SqlFindDateEnd = "'D'"
        If ActiveModel <> "Acc_Model" Then
            SqlFindDateEnd = Replace(SqlFindDateEnd, "'", """", , , vbBinaryCompare)
        End If

        ' The progress bar moves in fixed steps of 10, 25, 50, 75 and 100 as each query stage
        ' finishes.
        PrgressBar.Value = 10

        Item_Total(0) = ""
        Item_Total(1) = ""


        Item_Total(0) = "Bank Balance as per ledger as on " & ReportFilters(2)
        Item_Total(1) = DispAmnt(mBnkAmount, Label11)

        Item = New ListViewItem(Item_Total)

        ' The ledger row's Tag is a semicolon-joined string that starts with "Rep5026", carries
        ' the account name and both dates, and ends with fixed flag values.
        Item.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & _
                   "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"

        MastList.Items.Add(Item)

        ChqAmount = 0.0
        ChqBEAmt = 0.0
        ' In-period deposits come from tran2 rows of the listed voucher types with trantype 0 and
        ' a negative v8, dated within the range. DateDiff from the clear date to the to date is
        ' negative when clearing happened after the to date. Such rows count, as do rows whose
        ' clrvch is 0, and every other row adds 0. For example, with a to date of the 31st, a row
        ' cleared on the 2nd of the next month gives a negative interval and is included.
        QuryStr2 = " select sum(dps2) as Deposit from (select iif(IntervalResult < 0,dps1, iif(Cvch  = 0,dps1,0)) as dps2 "
        QuryStr2 += " from (select dps1,cDate,Cvch,DateDiff(" & SqlFindDateEnd & ", cDate, " & FormatDate(CDate(ReportFilters(2)), 0, False) & " ) AS IntervalResult "
        QuryStr2 += " from (select v8   as dps1,clrdated   as cDate,clrvch as cvch  from tran2 where vchtype in (9,14,19,15,16)  "
        QuryStr2 += " and dated >=  " & FormatDate(CDate(ReportFilters(1)), 0, False) & "   and dated <=  " & FormatDate(CDate(ReportFilters(2)), 0, False) & "  and trantype =  0 and mastercode1 = " & _
        MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and v8 < 0 ) as vv1) as vv2) as vv3"

        Records = QueryExecutor.RunSqlQueryReturn(QuryStr2, 1)
        If Records.RecordCount > 0 Then
            If Not IsDBNull(Records.Fields("deposit").Value) Then ChqAmount += Records.Fields("deposit").Value
        End If

        PrgressBar.Value = 25

        ' Each bankrcopn row of type 0 entered within the range adds its v1. A status -1 row
        ' counts only when it has a clear date later than Todate, a status 0 row always counts,
        ' and rows with any other status are ignored. The inner type checks repeat the query's
        ' type=0 filter.
        QuryStr11 = " select v1,type,status,cleardate "
        QuryStr11 += " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and type=0 "
        QuryStr11 += " and entrydate >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & ""

        Records = QueryExecutor.RunSqlQueryReturn(QuryStr11, 1)
        If Records.RecordCount > 0 Then
            While Not Records.EOF
                If Records.Fields("status").Value = -1 Then
                    If Not IsDBNull(Records.Fields("cleardate").Value) Then
                        If CDate(Records.Fields("cleardate").Value) > CDate(Todate) Then
                            If Records.Fields("type").Value = 0 Then
                                If Not IsDBNull(Records.Fields("v1").Value) Then ChqAmount += Records.Fields("v1").Value
                            End If
                        End If
                    End If
                Else
                    If Records.Fields("status").Value = 0 Then
                        If Records.Fields("type").Value = 0 Then
                            If Not IsDBNull(Records.Fields("v1").Value) Then ChqAmount += Records.Fields("v1").Value
                        End If
                    End If
                End If

                Records.MoveNext()
            End While
        End If

        PrgressBar.Value = 50

        ' Item_Total is reused for every row, so both slots are cleared before each new
        ' ListViewItem to keep the previous row's text out. The all-empty rows act as spacers.
        Item_Total(0) = ""
        Item_Total(1) = ""
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)
        Item_Total(0) = ""
        Item_Total(1) = ""

        Item_Total(0) = "Less : "
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)
        Item_Total(0) = ""
        Item_Total(1) = ""

        Item_Total(0) = "Cheque Deposit From " & ReportFilters(1) & " To " & ReportFilters(2) & " but not cleared "


        ' Both branches show the absolute value, so a total that is negative because of the
        ' negative v8 amounts is shown as positive. ChqAmount keeps its sign until the final
        ' calculation.
        If ChqAmount > 0 Then
            Item_Total(1) = FormatAmount2(ChqAmount, 2)

        Else
            Item_Total(1) = FormatAmount2(ChqAmount * -1, 2)
        End If

        Item = New ListViewItem(Item_Total)
        ' This row's Tag names "BankUnclearEntries" and carries the account, the from date and the
        ' to date twice.
        Item.Tag = "BankUnclearEntries;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"
        MastList.Items.Add(Item)
        ' Before-period deposits apply the same per-row rule to tran2 rows dated before the from
        ' date. A union adds one row holding the sum of v1 for bankrcopn type 0 entries with
        ' status 0 or -1 entered before the from date, whatever their clear date, and the outer
        ' sum adds the two together.
        QuryStr4 = " select sum(dps2) as Deposit from (select iif( IntervalResult < 0,dps1, iif(Cvch   = 0,dps1,0)) as dps2 "
        QuryStr4 += " from (select dps1,cDate,Cvch,DateDiff(" & SqlFindDateEnd & ", cDate, " & FormatDate(CDate(ReportFilters(2)), 0, False) & " ) AS IntervalResult "
        QuryStr4 += " from (select v8   as dps1,clrdated   as cDate,clrvch as cvch  from tran2 where vchtype in (9,14,19,15,16)  "
        QuryStr4 += "    and dated <  " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  and trantype =  0 and mastercode1 = " & _
        MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and v8 < 0 ) as vv1) as vv2"

        QuryStr4 += " union all select sum(v1) as dclear  from bankrcopn  where mastercode1= " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and type=0   and Status in (0,-1)  and entrydate <  " & FormatDate(CDate(ReportFilters(1)), 0, False)
        QuryStr4 += " ) as vv3 "
        Records = QueryExecutor.RunSqlQueryReturn(QuryStr4, 1)

        If Records.RecordCount > 0 Then
            If Not IsDBNull(Records.Fields("deposit").Value) Then ChqBEAmt += Records.Fields("deposit").Value
        End If

        Item_Total(0) = ""
        Item_Total(1) = ""

        Item_Total(0) = "Cheque Deposit Before " & ReportFilters(1) & "   but not cleared "
        ' The before-period figure is made positive and reduced by the absolute in-period total,
        ' and only a positive remainder is written; otherwise the Amount cell stays empty. For
        ' example, ChqBEAmt of -500 and ChqAmount of -200 give 500 - 200 = 300.
        UsedLastCode = ChqAmount
        If UsedLastCode < 0 Then UsedLastCode = UsedLastCode * -1
        If ChqBEAmt > 0 Then
            ChqBEAmt = ChqBEAmt - UsedLastCode
            If ChqBEAmt > 0 Then
                Item_Total(1) = FormatAmount2(ChqBEAmt, 2)

            End If
        Else
            ChqBEAmt = ChqBEAmt * -1
            ChqBEAmt = ChqBEAmt - UsedLastCode

            If ChqBEAmt > 0 Then
                Item_Total(1) = FormatAmount2(ChqBEAmt, 2)

            End If
        End If

        Item = New ListViewItem(Item_Total)
        ' This row's Tag uses DateForm() where the in-period row uses the from date.
        Item.Tag = "BankUnclearEntries;" & ReportFilters(0) & ";" & DateForm() & ";" & ReportFilters(2) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"

        MastList.Items.Add(Item)

        bnkAmount = 0.0
        BnkBEAmt = 0.0
        ' In-period issued cheques are tran2 rows with a positive v8. A row counts when clrvch is
        ' -1 and its clear date is after the to date, or when clrvch is 0. Unlike deposits, a
        ' later clear date alone does not make a row count unless clrvch is -1.
        QuryStr1 = " select sum(dps2) as withdrawls from (select iif(Cvch  = -1 and IntervalResult < 0,dps1, iif(Cvch  = 0,dps1,0)) as dps2 "
        QuryStr1 += " from (select dps1,cDate,Cvch,DateDiff(" & SqlFindDateEnd & ", cDate, " & FormatDate(CDate(ReportFilters(2)), 0, False) & " ) AS IntervalResult "
        QuryStr1 += " from (select v8   as dps1,clrdated   as cDate,clrvch as cvch  from tran2 where vchtype in (9,14,19,15,16)  "
        QuryStr1 += " and dated >=  " & FormatDate(CDate(ReportFilters(1)), 0, False) & "   and dated <=  " & FormatDate(CDate(ReportFilters(2)), 0, False) & "  and trantype =  0 and mastercode1 = " & _
        MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and v8 > 0 ) as vv1) as vv2) as vv3"
        Records = QueryExecutor.RunSqlQueryReturn(QuryStr1, 1)
        If Records.RecordCount > 0 Then
            If Not IsDBNull(Records.Fields("withdrawls").Value) Then bnkAmount += Records.Fields("withdrawls").Value
        End If

        PrgressBar.Value = 75

        ' Type 1 bankrcopn entries follow the same status and clear-date rules as the deposit
        ' entries but add v1 negated. Todate is then rebuilt exactly as before.
        QuryStr5 = " select v1,type,status,cleardate "
        QuryStr5 += " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and type=1 "
        QuryStr5 += " and entrydate >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
        Todate = ""
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Todate = DateForDisp(ReportFilters(2))
        Else
            Todate = ReportFilters(2)
        End If

        Records = QueryExecutor.RunSqlQueryReturn(QuryStr5, 1)
        If Records.RecordCount > 0 Then
            While Not Records.EOF
                If Records.Fields("status").Value = -1 Then
                    If Not IsDBNull(Records.Fields("cleardate").Value) Then
                        If CDate(Records.Fields("cleardate").Value) > CDate(Todate) Then
                            If Records.Fields("type").Value = 1 Then
                                If Not IsDBNull(Records.Fields("v1").Value) Then bnkAmount += Records.Fields("v1").Value * -1
                            End If
                        End If
                    End If
                Else
                    If Records.Fields("status").Value = 0 Then
                        If Records.Fields("type").Value = 1 Then
                            If Not IsDBNull(Records.Fields("v1").Value) Then bnkAmount += Records.Fields("v1").Value * -1
                        End If
                    End If
                End If
                Records.MoveNext()
            End While
        End If

        PrgressBar.Value = 100
        Item_Total(0) = ""
        Item_Total(1) = ""
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)

        Item_Total(0) = ""
        Item_Total(1) = ""

        Item_Total(0) = "Add : "
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)
        Item_Total(0) = ""
        Item_Total(1) = ""

        Item_Total(0) = "Cheque Issue From " & ReportFilters(1) & " To " & ReportFilters(2) & " but not cleared "


        ' As with deposits, the absolute value of bnkAmount is shown and the variable keeps its
        ' sign.
        If bnkAmount > 0 Then
            Item_Total(1) = FormatAmount2(bnkAmount, 2)

        Else
            Item_Total(1) = FormatAmount2(bnkAmount * -1, 2)
        End If
        Item = New ListViewItem(Item_Total)
        Item.Tag = "BankUnclearEntries;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"

        MastList.Items.Add(Item)
        ' Before-period issues mirror the before-period deposit query, using v8 > 0 in tran2 and
        ' type 1 in bankrcopn.
        QuryStr3 = " select sum(dps2) as withdrawls from (select iif(Cvch  = -1 and IntervalResult < 0,dps1, iif(Cvch  = 0,dps1,0)) as dps2 "
        QuryStr3 += " from (select dps1,cDate,Cvch,DateDiff(" & SqlFindDateEnd & ", cDate, " & FormatDate(CDate(ReportFilters(2)), 0, False) & " ) AS IntervalResult "
        QuryStr3 += " from (select v8   as dps1,clrdated   as cDate,clrvch as cvch  from tran2 where vchtype in (9,14,19,15,16)  "
        QuryStr3 += " and dated <  " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  and trantype =  0 and mastercode1 = " & _
        MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and v8 > 0 ) as vv1) as vv2 "
        QuryStr3 += "  union all   select sum(v1) as dclear  from bankrcopn  where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and type=1   and Status in (0,-1)    and entrydate <  " & FormatDate(CDate(ReportFilters(1)), 0, False) & ""
        QuryStr3 += " ) as vv3"
        Records = QueryExecutor.RunSqlQueryReturn(QuryStr3, 1)
        If Records.RecordCount > 0 Then
            If Not IsDBNull(Records.Fields("withdrawls").Value) Then BnkBEAmt += Records.Fields("withdrawls").Value
        End If
        Item_Total(0) = ""
        Item_Total(1) = ""
        Item_Total(0) = "Cheque Issue Before " & ReportFilters(1) & "  but not cleared "
        ' The reduction works as for deposits: BnkBEAmt of 800 and bnkAmount of -300 make
        ' UsedLastCode 300, so 800 - 300 = 500 is shown, while a result of zero or less leaves the
        ' cell empty.
        UsedLastCode = bnkAmount
        If UsedLastCode < 0 Then UsedLastCode = UsedLastCode * -1
        If BnkBEAmt > 0 Then
            BnkBEAmt = BnkBEAmt - UsedLastCode
            If BnkBEAmt > 0 Then
                Item_Total(1) = FormatAmount2(BnkBEAmt, 2)
            End If

        Else
            BnkBEAmt = BnkBEAmt * -1
            BnkBEAmt = BnkBEAmt - UsedLastCode
            If BnkBEAmt > 0 Then
                Item_Total(1) = FormatAmount2(BnkBEAmt, 2)
            End If

        End If

        Item = New ListViewItem(Item_Total)
        Item.Tag = "BankUnclearEntries;" & ReportFilters(0) & ";" & DateForm() & ";" & ReportFilters(2) & ";" & ReportFilters(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"
        MastList.Items.Add(Item)

        Item_Total(0) = ""
        Item_Total(1) = ""
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)

        ' The actual balance uses only the ledger balance and the two in-period totals, so the
        ' before-period figures appear only as rows. Both totals are made positive first: a ledger
        ' of 10,000, deposits of -2,000 (taken as 2,000) and issues of 1,500 give 10,000 + 2,000 -
        ' 1,500 = 10,500.
        ActualBnkAmount = 0.0
        If ChqAmount < 0 Then ChqAmount = ChqAmount * -1
        If bnkAmount < 0 Then bnkAmount = bnkAmount * -1

        ActualBnkAmount = mBnkAmount + ChqAmount - bnkAmount


        Item_Total(0) = ""
        Item_Total(1) = ""
        Item_Total(0) = "Actual Bank Balance as on " & ReportFilters(2)
        Item_Total(1) = DispAmnt(ActualBnkAmount, Label11)
        Item = New ListViewItem(Item_Total)
        MastList.Items.Add(Item)
        ' After EndUpdate, the same ReportState flags as the early exit are set and the progress
        ' bar is hidden. DoEvents then lets pending UI messages run so the change appears at once.
        MastList.EndUpdate()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
