' Builds the ledger of the account named in ReportFilters(2) for a date range and puts it into a
' ListView. OnePartyAccountLedger2 lays out the columns and sums the opening balance. It then
' walks the account's voucher lines in date order, adding one row per line with a running balance.
' Once a voucher is passed, it adds detail rows for that voucher's narrations, items, bill
' references and optional fields. ReportFilters(6) chooses between one row per ledger entry and
' every accounting line of each voucher. Most other members here only hand a call on to a shared
' helper, while LedgerBalance turns AccountBalances' text into a single number.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' Every option arrives by position in ReportFilters. (0) is the account the contra lookup
    ''' leaves out, (2) the ledger account's name, (3) and (4) the from and to dates, and (5) the
    ''' master1 column shown as the party. (6) is the layout. (7) narrations, (8) short narration,
    ''' (9) optional fields, (10) items, (11) bill references, (12) zero opening and (15) reconcile
    ''' columns compare with "Y", while (13) compares with "N" to drop PDC lines.
    ''' Throw_Total_Footer(4) and (5) collect the debit and credit totals as text.
    ''' </summary>
    Public Sub OnePartyAccountLedger2(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, _
                                   ByVal PrgressBar As System.Windows.Forms.ProgressBar, _
                                   ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                   ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                   ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                   ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                   ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                   ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                   ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        Debug.Print("Start : " & Now)

        Dim Str1, Str2, Str3 As String

        Dim lastrowSno() As String
        Dim LsRec As System.Windows.Forms.ListViewItem
        Dim OpnBal, ClosingAmt As Double
        Dim LedRec, LedRec1 As ADODB.Recordset
        Dim VchNarration, VchNarration2 As String
        Dim ItemPrice As Double
        Dim RecItem1, RecItem2, Recv11, Recv12 As ADODB.Recordset
        Dim StrItem1, StrItem2 As String
        Dim VchCode As Long
        Dim VchAmt As Double
        Dim RestRecs As ADODB.Recordset
        Dim StrContraAcc As String
        Dim VchSrno As Integer
        Dim TotalRowno As Integer
        Dim RecOp As ADODB.Recordset

        Dim RecOther As ADODB.Recordset
        Dim StrOther As String
        Dim StrOpDesc As String
        Dim StrVch As String
        Dim RecVch As ADODB.Recordset
        Dim TotalQty2 As Double
        Dim ItemName2 As String

        Dim MasterName2 As String
        ' True only when the refresh box is ticked and an earlier call has already set
        ' ReportReload. A first call with ReportReload False therefore always builds the report,
        ' and later calls with the box ticked do nothing but finish.
        Dim RemvNarr As Boolean = RefreshReport.Checked And ReportReload

        ' The early exit sets the same two ReportOptions flags and hides the progress bar exactly
        ' as the normal end does, but it leaves the list, columns and labels from the previous run
        ' untouched. DoEvents lets the form repaint before control returns.
        If RemvNarr = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting the ByRef flag here is what sends the next call with the refresh box ticked
            ' into the early exit above. The caller sees the change because the argument is ByRef.
            ReportReload = True
        End If

        LableHading.Text = "Account Ledger"
        ' Both the items and the columns are removed, because the set of columns added below
        ' depends on filters (15) and (8) and may differ from the previous run's set.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        'refresh the listview as it is not updating if in debug state of VB6
        MastList.Refresh()

        ' This call runs before any label text is written in this method. The heading, date range,
        ' account name, opening and closing texts set further down are therefore the ones left
        ' showing.
        Call StockValuationReport.MovHeader1(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                        Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Builds the list of voucher types that both ledger queries leave out; the parenthesis
        ' stays open until the pure-inventory types are appended. Trace: with pure inventory on
        ' and only material issue enabled, it ends as " and Vchtype not in (12,13,27,26,31,36 ,4,5
        ' ) ". With pure inventory off, 11, 4 and 5 are always appended.
        Str3 = " and Vchtype not in (" & 12 & "," & 13 & "," & 27 & "," & 26 & "," & 31 & ",36 "

        ' A pure-inventory voucher type stays in the report only when pure inventory is on and
        ' that type's own switch is exactly True. A False switch adds the type to the exclusion
        ' list.
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then

            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue <> True Then
                Str3 = Str3 & "," & 11
            End If

            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece <> True Then
                Str3 = Str3 & "," & 4
            End If

            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans <> True Then
                Str3 = Str3 & "," & 5
            End If

        Else
            Str3 = Str3 & "," & 11 & "," & 4 & "," & 5
        End If

        Str3 = Str3 & " ) "

        ' The seven fixed columns sit at indexes 0 to 6, and every row later fills lastrowSno at
        ' those same indexes. The order is 0 date, 1 type, 2 number, 3 account or detail text, 4
        ' debit, 5 credit and 6 running balance. Detail rows write only index 3.
        MastList.Columns.Add(("Date"), 80, HorizontalAlignment.Left)
        MastList.Columns.Add(("Type"), 70, HorizontalAlignment.Left)
        MastList.Columns.Add(("Vch No"), 100, HorizontalAlignment.Left)
        MastList.Columns.Add(("Account"), 250, HorizontalAlignment.Left)
        MastList.Columns.Add(("Debit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")"), 150, HorizontalAlignment.Right)
        MastList.Columns.Add(("Credit(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")"), 150, HorizontalAlignment.Right)
        MastList.Columns.Add(("Balance(" & AppGlobals.DefaultInfoSettings.CurrencySymbol & ")"), 150, HorizontalAlignment.Right)

        ' Optional columns are added in a fixed order: reconcile and remark take indexes 7 and 8.
        ' Short narration then takes index 9, or index 7 when filter (15) is off. The index
        ' counters in the row code follow this same order, so the two must change together.
        If ReportFilters(15) = "Y" Then
            MastList.Columns.Add(("Reconcile"), 70, HorizontalAlignment.Left)
            MastList.Columns.Add(("Remark"), 150, HorizontalAlignment.Left)
        End If


        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add(("Short Narration"), 150, HorizontalAlignment.Left)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after every column has been added, with the report key "Rep5026", so the
        ' call sees the final set of columns.
        Call StockValuationReport.MoveListHead("Rep5026", MastList)

        ' ReDim gives indexes 0 to 10, and one array is reused for every row. A ListViewItem built
        ' from a string array takes its texts when it is constructed. Clearing and refilling the
        ' array afterwards therefore leaves the rows already added unchanged.
        ReDim lastrowSno(10)
        ' The date range uses the company's display format when its date type equals
        ' DateFormatTag, and a fixed dd-MM-yyyy otherwise. ReportFilters(3) and (4) must be
        ' convertible with CDate, or this step throws before any query runs.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header3.Text = "From : " & DisplayDate(CDate(ReportFilters(3))) & " To : " & DisplayDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        Lbl_Header2.Text = "Account Name : " & ReportFilters(2)


        'Opening Balance Calculations
        Str2 = "select sum(v12) as opn from (select v12 from master1 where code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " union all select v8" & _
                " from tran2 where mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
        ' The opening balance is master1.v12 for the account plus v8 of every tran2 row for it
        ' dated strictly before the from date. Those rows are taken whatever their trantype or
        ' vchtype, because Str3 is not appended here. Example: v12 of 1000 and earlier rows of
        ' -300 and 200 give an opening balance of 900.
        Str2 = Str2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
        ' With filter (13) "N", rows whose t3 is 'PDC' are dropped. NULL t3 values have to be kept
        ' by an explicit test, because a NOT LIKE comparison on NULL is not true in SQL.
        If ReportFilters(13) = "N" Then
            Str2 = Str2 & " and  ( t3 not like  'PDC'  or t3 is null )   "
        End If
        ' The union sits in a derived table named v, so that the outer SUM can add the master row
        ' and the transaction rows into one figure.
        Str2 = Str2 & "   ) as v"
        RecOp = New ADODB.Recordset
        RecOp = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
        OpnBal = 0
        ' SUM returns one row, which is NULL when neither part of the union has rows. The IsDBNull
        ' check then leaves OpnBal at 0, so a new account with no history opens at zero.
        Do While Not RecOp.EOF
            If Not IsDBNull(RecOp.Fields("opn").Value) Then OpnBal = RecOp.Fields("opn").Value
            RecOp.MoveNext()
        Loop

        ' With filter (12) "Y", the running balance starts at zero. Neither the opening nor the
        ' closing label is written in that case, so both keep the text they already had.
        If ReportFilters(12) = "Y" Then
            OpnBal = 0
        Else
            Lbl_Header5.Text = "Opening Balance" & " : " & StockValuationReport.HtmlInrFormat(OpnBal, Label11)
            Lbl_Footer4.Text = " Closing Amt. : " & StockValuationReport.HtmlInrFormat(OpnBal, Label11)
        End If

        ' ClosingAmt is the running balance. Each listed entry adds its signed amount to it, so
        ' the balance column of the last main row equals the closing amount shown in the footer.
        ClosingAmt = OpnBal

        'Account Ledger Master Bind

        LedRec = New ADODB.Recordset
        ' The shared ProgressCounter starts at 1, so the first row already moves the bar and the
        ' last row brings it to exactly 100.
        ProgressCounter = 1

        ' The layout name is compared exactly. A value that is neither this one nor "Full Voucher
        ' Details" leaves the list with its columns but no rows, although the headers, the opening
        ' balance and the closing steps are still written.
        If ReportFilters(6) = "Single Account (Auto)" Then

            ' Party column. For a negative (debit) line it is the ReportFilters(5) column of the
            ' first other account in the voucher with a positive amount. Otherwise it is the
            ' ReportFilters(5) column of the first other account with a negative amount. Both look
            ' only at accounting lines (trantype 0), in srno order.
            Str1 = Str1 & "  select * ,iif(Vchamt<0 ,(select " & ReportFilters(5) & " from master1 where code=v.dracr),(select " & ReportFilters(5) & _
                       "  from master1 where code=v.cracr)) as partyname "

            ' The inner query keeps one row per group of the ledger account's accounting lines.
            ' Because srno is among the grouping columns, each group is normally a single line,
            ' and Vchamt is that line's v8.
            Str1 = Str1 & "      from ( select seriescode,vchcode,vchno,dated,vchtype,srno,mastercode1,trantype,"
            ' These correlated lookups run once per grouped line. They fetch the voucher total
            ' from tran1 and the first other accounting lines on each side, and the outer iif
            ' turns those lines into partyname.
            Str1 = Str1 & " (select amount from tran1 where vchcode=tran2.vchcode) as amount, "
            Str1 = Str1 & " (select v12 from master1 where code=4) as opbal, "
            Str1 = Str1 & "  (select v6 from master1 where code=4) as DrCr, "
            Str1 = Str1 & "  (select   top 1   t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno and t2.v8>0 "
            Str1 = Str1 & " order by t2.srno) as dracr, "
            Str1 = Str1 & " (select   top 1   t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode  and t2.srno<>tran2.srno "
            Str1 = Str1 & " and t2.v8<0 order by t2.srno) as cracr, "
            Str1 = Str1 & "  (select   top 1   Alias from master1 where mastertype=21 and code<5000 and v1=tran2.vchtype) as vchtypename, "
            ' tt22, vv22 and tt1 read the line's own t22, v22 and t1 back through a subquery keyed
            ' on vchcode, account, trantype and srno. The subquery is needed because those columns
            ' are not in the GROUP BY and so cannot be selected directly.
            Str1 = Str1 & "  (select t.t22 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1=tran2.mastercode1 and t.trantype= tran2.trantype "
            Str1 = Str1 & "  and t.srno=tran2.srno) as tt22, "
            Str1 = Str1 & "  (select t.v22 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1=tran2.mastercode1 and t.trantype= tran2.trantype "
            Str1 = Str1 & "  and t.srno=tran2.srno) as vv22,"
            Str1 = Str1 & "  (select t.t1 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1=tran2.mastercode1 and t.trantype= tran2.trantype "
            Str1 = Str1 & " and t.srno=tran2.srno) as tt1, "
            ' A negative Vchamt is a debit to the ledger account and a positive one is a credit,
            ' as the row code below splits them into the debit and credit columns.
            Str1 = Str1 & " sum(v8) as Vchamt"
            ' Takes only the ledger account's accounting lines (trantype 0) whose date falls
            ' within the range, with both ends included.
            Str1 = Str1 & "  from tran2  where mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " And trantype = 0 "
            Str1 = Str1 & " and dated >=   " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            Str1 = Str1 & "  and dated <=  " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False)
            Str1 = Str1 & " "
            ' In this layout PDC lines are always left out, whatever filter (13) says. The
            ' full-voucher query applies that filter instead.
            Str1 = Str1 & " and ( t3 <>'PDC' or t3 is null ) "

            ' The same type exclusion list as built above, so excluded voucher types never reach
            ' the loop or the running balance.
            Str1 = Str1 & " " & Str3

            ' Ordered by date, voucher number and vchcode, which keeps the lines of one voucher
            ' together even when two series number a voucher alike on one date. The deferred
            ' detail block depends on that grouping.
            Str1 = Str1 & " group by seriescode,vchcode,vchno,dated,vchtype,srno ,mastercode1,trantype) as v  order by dated,vchno,vchcode  "

            ' The recordset is read forward once. Every lookup inside the loop runs its own
            ' separate query, so the cost grows with the number of rows.
            LedRec = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str1, 1)

            ' -9999 marks that no voucher has been seen yet, so the first row triggers no detail
            ' block for a previous voucher.
            VchCode = -9999
            ItemName2 = ""
            VchNarration = ""
            VchNarration2 = ""
            ItemPrice = 0
            TotalQty2 = 0

            Recv11 = New ADODB.Recordset
            Recv12 = New ADODB.Recordset
            MasterName2 = ""
            VchSrno = 0
            TotalRowno = 0

            ' Both the loop guard and the progress division rely on RecordCount being the real
            ' number of rows. ADO reports -1 when a cursor cannot count, and in that case no rows
            ' would be shown.
            If LedRec.RecordCount > 0 Then

                Do While Not LedRec.EOF
                    ' An abort leaves at once. The rows already added stay in the list, the
                    ' progress bar stays visible, and the closing steps at the end of the method
                    ' do not run.
                    If StockValuationReport.ReportOptions.reportAbort = True Then
                        Exit Sub
                    End If
                    ' The percentage comes from the counter and the total. With 4 rows the bar
                    ' reads 25, 50, 75 and then 100; with 3 rows, 33.3 is rounded when it is
                    ' stored as an Integer.
                    PrgressBar.Value = (ProgressCounter / LedRec.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1

                    ' These are reset on every row, so values from the previous voucher's contra
                    ' lookup cannot carry over when this voucher finds no contra line.
                    MasterName2 = ""
                    VchSrno = 0
                    TotalRowno = 0

                    ' Finds the first line, by srno, of an account other than the one named by
                    ' ReportFilters(0) on the opposite side. A debit row looks for a positive v8
                    ' and a credit row for a negative one.
                    If LedRec.Fields("Vchamt").Value < 0 Then
                        StrContraAcc = "select top 1 mastercode1,(select name from master1 where code=tran2.mastercode1) as acc,srno,v22 from tran2 where mastercode1 <> " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " And trantype = 0 and vchcode=" & LedRec.Fields("vchcode").Value & " and v8 > 0  order by srno"
                    Else
                        StrContraAcc = "select top 1 mastercode1,(select name from master1 where code=tran2.mastercode1) as acc,srno,v22 from tran2 where mastercode1 <> " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " And trantype = 0 and vchcode=" & LedRec.Fields("vchcode").Value & " and v8 < 0  order by srno"
                    End If


                    ' TOP 1 allows at most one pass through this loop. VchSrno ends as that line's
                    ' srno, or 0 when nothing matched, and it is later written into the row's Tag.
                    LedRec1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrContraAcc, 1)
                    If LedRec1.RecordCount > 0 Then
                        Do While Not LedRec1.EOF
                            If Not IsDBNull(LedRec1.Fields("acc").Value) Then
                                MasterName2 = LedRec1.Fields("acc").Value
                            End If
                            VchSrno = LedRec1.Fields("srno").Value
                            If Not IsDBNull(LedRec1.Fields("v22").Value) Then TotalRowno = LedRec1.Fields("v22").Value
                            LedRec1.MoveNext()
                        Loop
                    End If

                    ' A voucher's details are written only once its last ledger row has passed,
                    ' which is why the query must keep a voucher's rows together. At this point
                    ' VchCode still holds the previous voucher, so every lookup in this block is
                    ' for that voucher, not for the current row.
                    If VchCode <> LedRec.Fields("vchcode").Value And VchCode <> -9999 Then
                        VchNarration = ""
                        VchNarration2 = ""


                        ' Narrations come from the voucher header. The last non-NULL narration1
                        ' and narration2 are kept, and both are blanked first so that a voucher
                        ' without narrations shows nothing.
                        If ReportFilters(7) = "Y" Then
                            Str2 = "select narration1,narration2 from tran1 where  vchcode = " & VchCode & " "
                            RestRecs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                            Do While Not RestRecs.EOF
                                If Not IsDBNull(RestRecs.Fields("narration1").Value) Then
                                    VchNarration = RestRecs.Fields("narration1").Value
                                End If
                                If Not IsDBNull(RestRecs.Fields("narration2").Value) Then
                                    VchNarration2 = RestRecs.Fields("narration2").Value
                                End If
                                RestRecs.MoveNext()
                            Loop

                            ' The row slots are cleared before each detail row, so no date, amount
                            ' or balance from the previous main row reappears beside a detail
                            ' line.
                            lastrowSno(0) = ""
                            lastrowSno(1) = ""
                            lastrowSno(2) = ""
                            lastrowSno(3) = ""
                            lastrowSno(4) = ""
                            lastrowSno(5) = ""
                            lastrowSno(6) = ""
                            lastrowSno(7) = ""
                            lastrowSno(8) = ""
                            lastrowSno(9) = ""

                            ' Each non-blank narration becomes its own blue row. The text goes in
                            ' the account column and every other cell is left empty.
                            If Len(Trim(VchNarration)) > 0 Then
                                lastrowSno(3) = VchNarration
                                LsRec = New ListViewItem(lastrowSno)
                                LsRec.ForeColor = Color.Blue
                                MastList.Items.Add(LsRec)
                            End If
                            If Len(Trim(VchNarration2)) > 0 Then
                                lastrowSno(3) = VchNarration2
                                LsRec = New ListViewItem(lastrowSno)
                                LsRec.ForeColor = Color.Blue
                                MastList.Items.Add(LsRec)
                            End If

                        End If

                        ' Item details list the voucher's trantype 1 lines, then its trantype 2
                        ' lines, and finish with one total row. All of it is drawn in chocolate
                        ' beneath the voucher's ledger rows.
                        If ReportFilters(10) = "Y" Then
                            StrItem2 = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                            StrItem2 = StrItem2 & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                            StrItem2 = StrItem2 & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                            ' Ordering by trantype and then srno keeps the stock lines together
                            ' ahead of the other lines, each group in entry order.
                            StrItem2 = StrItem2 & " from tran2 where vchcode= " & VchCode & "  and trantype in (1,2) order by trantype,srno"

                            RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrItem2, 1)
                            Do While Not RecItem2.EOF
                                lastrowSno(0) = ""
                                lastrowSno(1) = ""
                                lastrowSno(2) = ""
                                lastrowSno(3) = ""
                                lastrowSno(4) = ""
                                lastrowSno(5) = ""
                                lastrowSno(6) = ""
                                lastrowSno(7) = ""
                                lastrowSno(8) = ""
                                lastrowSno(9) = ""


                                'ALL STRING VARAIBLE BLANK HERE
                                ItemName2 = ""
                                ItemPrice = 0
                                TotalQty2 = 0
                                'ALL STRING VARAIBLE BLANK HERE


                                If Not IsDBNull(RecItem2.Fields("ItemName").Value) Then
                                    ItemName2 = RecItem2.Fields("ItemName").Value
                                End If


                                ' Quantity v145 is negated only for vchtypes 9, 10 and 11. Types
                                ' 2, 3 and 4, and any other type through the first assignment,
                                ' keep the stored value. Example: vchtype 9 with a v145 of -5
                                ' shows 5.
                                If RecItem2.Fields("trantype").Value = 1 Then 'Receipt
                                    If Not IsDBNull(RecItem2.Fields("v145").Value) Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        If RecItem2.Fields("vchtype").Value = 9 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        End If
                                    End If
                                    ' The text is built as name, quantity, unit price and amount.
                                    ' Example: a quantity of 5 and a v151 of 250 give a price of
                                    ' 50. A zero quantity leaves the price at 0 instead of
                                    ' dividing by it.
                                    ItemName2 = ItemName2 & " : " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal)
                                    ' The division uses the signed, rounded quantity, so the price
                                    ' takes whatever sign the vchtype rule left on the quantity.
                                    If TotalQty2 <> 0 Then
                                        If Not IsDBNull(RecItem2.Fields("v151").Value) Then ItemPrice = RecItem2.Fields("v151").Value / TotalQty2
                                    End If

                                    ' The price is formatted to ItemPriceDecimal places and the
                                    ' amount to 2 places.
                                    ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(ItemPrice, AppGlobals.InventorySettings.ItemPriceDecimal))
                                    If Not IsDBNull(RecItem2.Fields("v151").Value) Then
                                        ItemName2 = ItemName2 & " = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v151").Value, 2))
                                    End If
                                Else
                                    ' For trantype 2 lines, a v7 of zero shows the sum of v1 and
                                    ' v2. Any other v7 is shown after "@", followed by v2 after "%
                                    ' =".
                                    If RecItem2.Fields("trantype").Value = 2 Then 'Dr Side
                                        If RecItem2.Fields("v7").Value = 0 Then
                                            ItemName2 = ItemName2 & " " & NumberToWords.FormatAmount((RecItem2.Fields("v1").Value + RecItem2.Fields("v2").Value), 2)
                                        ElseIf RecItem2.Fields("v7").Value <> 0 Then
                                            If Not IsDBNull(RecItem2.Fields("v7").Value) Then
                                                ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v7").Value, 2))
                                            End If
                                            If Not IsDBNull(RecItem2.Fields("v2").Value) Then
                                                ItemName2 = ItemName2 & " % = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v2").Value, 2))
                                            End If
                                        End If
                                    End If
                                End If
                                ' The built text goes in the account column, and the chocolate
                                ' colour sets item lines apart from the blue narration and bill
                                ' rows.
                                lastrowSno(3) = ItemName2
                                LsRec = New ListViewItem(lastrowSno)
                                LsRec.ForeColor = Color.Chocolate
                                MastList.Items.Add(LsRec)

                                RecItem2.MoveNext()
                            Loop

                            lastrowSno(0) = ""
                            lastrowSno(1) = ""
                            lastrowSno(2) = ""
                            lastrowSno(3) = ""
                            lastrowSno(4) = ""
                            lastrowSno(5) = ""
                            lastrowSno(6) = ""
                            lastrowSno(7) = ""
                            lastrowSno(8) = ""
                            lastrowSno(9) = ""

                            ' SQL sums the quantities and amounts of the voucher's trantype 1
                            ' lines, grouped by vchcode and vchtype, which gives one total row per
                            ' voucher. The total quantity is then signed by the same vchtype rule
                            ' as the single lines.
                            Str2 = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & VchCode & "  and trantype in (1)  group by vchcode,vchtype "
                            RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                            Do While Not RecItem2.EOF

                                TotalQty2 = 0
                                If Not IsDBNull(RecItem2.Fields("totalqty").Value) Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                    If RecItem2.Fields("vchtype").Value = 9 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                    ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                    ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                    ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                    ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                    ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                    End If
                                End If


                                ' The total amount uses the currency's decimal places, whereas the
                                ' per-line amounts above use 2 places.
                                lastrowSno(3) = "**** Total Qty = " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                LsRec = New ListViewItem(lastrowSno)
                                LsRec.ForeColor = Color.Chocolate
                                MastList.Items.Add(LsRec)
                                RecItem2.MoveNext()
                            Loop

                        End If

                        ' Bill references come from the masteropening rows tied to the voucher,
                        ' and each one becomes its own blue row.
                        If ReportFilters(11) = "Y" Then

                            Str2 = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & VchCode & " "
                            RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                            Do While Not RecItem2.EOF

                                lastrowSno(0) = ""
                                lastrowSno(1) = ""
                                lastrowSno(2) = ""
                                lastrowSno(3) = ""
                                lastrowSno(4) = ""
                                lastrowSno(5) = ""
                                lastrowSno(6) = ""
                                lastrowSno(7) = ""
                                lastrowSno(8) = ""
                                lastrowSno(9) = ""
                                ItemName2 = ""

                                If Not IsDBNull(RecItem2.Fields("method").Value) Then
                                    ItemName2 = ItemName2 & "" & RecItem2.Fields("method").Value & " : "
                                End If

                                If Not IsDBNull(RecItem2.Fields("refno").Value) Then
                                    ItemName2 = ItemName2 & "" & RecItem2.Fields("refno").Value & " Amt. "
                                End If

                                ' A dc of 1 shows the amount as Dr.; any other dc negates it and
                                ' shows Cr. Example: a dc of 2 with an amount of -1200 reads 1200
                                ' Cr.
                                If RecItem2.Fields("dc").Value = 1 Then
                                    If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                        ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                    End If
                                Else
                                    If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                        ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount((RecItem2.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                    End If
                                End If

                                ' A due date, when present, is always written as dd-MM-yyyy,
                                ' whatever the company's date type.
                                If Not IsDBNull(RecItem2.Fields("duedate").Value) Then
                                    ItemName2 = ItemName2 & " Due Date : " & Format(RecItem2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                End If

                                lastrowSno(3) = ItemName2
                                LsRec = New ListViewItem(lastrowSno)
                                LsRec.ForeColor = Color.Blue
                                MastList.Items.Add(LsRec)

                                RecItem2.MoveNext()
                            Loop

                        End If


                        ' Optional fields work in two steps. Each caption defined in
                        ' masteroptional for the voucher's series names a vchotherinfo column,
                        ' "op" followed by its srno, and that column is read for this voucher.
                        If ReportFilters(9) = "Y" Then

                            StrOther = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & VchCode & " )"
                            RecOther = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrOther, 1)
                            ' The placeholder is replaced before it is used in each pass, and it
                            ' is never queried when the series defines no captions.
                            StrOpDesc = "aaaaaaaaaa"
                            Do While Not RecOther.EOF

                                lastrowSno(0) = ""
                                lastrowSno(1) = ""
                                lastrowSno(2) = ""
                                lastrowSno(3) = ""
                                lastrowSno(4) = ""
                                lastrowSno(5) = ""
                                lastrowSno(6) = ""
                                lastrowSno(7) = ""
                                lastrowSno(8) = ""
                                lastrowSno(9) = ""
                                ' Example: srno 3 selects column op3 under the alias opt.
                                StrOpDesc = "op" & RecOther.Fields("srno").Value


                                StrVch = "select " & StrOpDesc & " as opt from  vchotherinfo  where  vchcode=" & VchCode & "  "
                                RecVch = New ADODB.Recordset
                                RecVch = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrVch, 1)
                                Do While Not RecVch.EOF

                                    ' One row is added for each vchotherinfo record of the
                                    ' voucher, as "caption : value".
                                    lastrowSno(3) = RecOther.Fields("caption").Value & " : " & RecVch.Fields("opt").Value
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Chocolate
                                    MastList.Items.Add(LsRec)
                                    RecVch.MoveNext()
                                Loop
                                RecOther.MoveNext()
                            Loop

                        End If

                    End If


                    ' VchCode moves to the current voucher before the zero-amount check below. A
                    ' voucher whose row is hidden for a zero amount therefore still gets its
                    ' detail rows when the next voucher starts.
                    VchCode = LedRec.Fields("vchcode").Value

                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""
                    VchAmt = 0

                    ' The amount is rounded to the currency's decimal places on its way into a
                    ' Double. A line that rounds to 0, such as 0.004 at 2 places, is not listed
                    ' and does not change the balance or the totals.
                    If Not IsDBNull(LedRec.Fields("Vchamt").Value) Then VchAmt = NumberToWords.FormatAmount(LedRec.Fields("Vchamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    ' Only a nonzero rounded amount produces a main row. The date, type, number,
                    ' party, totals and balance below all depend on passing this test.
                    If VchAmt <> 0 Then
                        If Not IsDBNull(LedRec.Fields("dated").Value) Then
                            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                lastrowSno(0) = DisplayDate(LedRec.Fields("dated").Value)
                            Else
                                lastrowSno(0) = Format(LedRec.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                        End If
                        ' The type column shows the short name from Vchtype2ShortName, and the
                        ' number column shows vchno trimmed.
                        If Not IsDBNull(LedRec.Fields("vchtype").Value) Then lastrowSno(1) = AppGlobals.MasterData.Vchtype2ShortName(LedRec.Fields("vchtype").Value)
                        If Not IsDBNull(LedRec.Fields("vchno").Value) Then lastrowSno(2) = Trim(CStr(LedRec.Fields("vchno").Value))
                        ' partyname is the opposite-side account chosen by the query's iif, shown
                        ' in the account column.
                        If Not IsDBNull(LedRec.Fields("partyname").Value) Then lastrowSno(3) = LedRec.Fields("partyname").Value

                        If Not IsDBNull(LedRec.Fields("Vchamt").Value) Then
                            ' A debit goes into the debit column as a positive number, and its
                            ' magnitude is added to footer total 4. A credit goes into column 5
                            ' unchanged and adds to footer total 5. The unused side of the row
                            ' gets a single space.
                            If LedRec.Fields("Vchamt").Value < 0 Then
                                lastrowSno(4) = NumberToWords.FormatAmount((LedRec.Fields("Vchamt").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ' A blank total is set to 0 first so that CDbl has a number to
                                ' read. Each running sum is rounded to 2 places as it is stored
                                ' back as text.
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(LedRec.Fields("Vchamt").Value * -1), 2)
                                lastrowSno(5) = " "

                            Else
                                lastrowSno(4) = " "
                                lastrowSno(5) = NumberToWords.FormatAmount(LedRec.Fields("Vchamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + (LedRec.Fields("Vchamt").Value), 2)
                            End If
                            ' The signed amount moves the balance. Example: an opening balance of
                            ' 1000 followed by a 300 debit and a 200 credit gives balances of 700
                            ' and then 900.
                            ClosingAmt = ClosingAmt + LedRec.Fields("Vchamt").Value
                        End If


                        ' The balance cell is formatted by HtmlInrFormat with Label11. The footer
                        ' label below is rewritten on every row, so it ends up showing the last
                        ' listed row's balance.
                        lastrowSno(6) = StockValuationReport.HtmlInrFormat(ClosingAmt, Label11)
                        ' A balance below zero reads Dr. with its magnitude. A balance of zero or
                        ' above reads Cr.
                        If ClosingAmt < 0 Then
                            Lbl_Footer4.Text = "Closing Amt. : " & NumberToWords.FormatAmount((ClosingAmt * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            Lbl_Footer4.Text = "Closing Amt. : " & NumberToWords.FormatAmount(ClosingAmt, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If


                        Dim i As Integer
                        ' i tracks the next optional column, so each value lands under the header
                        ' added earlier. Reconcile goes at 7 and remark at 8, then short narration
                        ' at 9, or at 7 when filter (15) is off.
                        i = 7
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(LedRec.Fields("vv22").Value) Then
                                ' Only a v22 of -1 counts as reconciled. Any other value, or NULL,
                                ' shows No.
                                If LedRec.Fields("vv22").Value = -1 Then
                                    lastrowSno(i) = "Yes"
                                    i = i + 1
                                Else
                                    lastrowSno(i) = "No"
                                    i = i + 1
                                End If
                            Else
                                lastrowSno(i) = "No"
                                i = i + 1
                            End If

                            ' Remark is filled only when t22 is present, but i still advances, so
                            ' short narration always stays at index 9 while filter (15) is on.
                            If Not IsDBNull(LedRec.Fields("tt22").Value) Then
                                lastrowSno(i) = LedRec.Fields("tt22").Value
                            End If
                            i = i + 1
                        End If

                        ' Short narration is the line's own t1, placed at whatever index the
                        ' reconcile columns left for it.
                        If ReportFilters(8) = "Y" Then
                            If Not IsDBNull(LedRec.Fields("tt1").Value) Then
                                lastrowSno(i) = LedRec.Fields("tt1").Value
                            End If
                        End If

                        LsRec = New ListViewItem(lastrowSno)
                        ' The Tag reads "vchcode;seriescode;vchtype;srno;" with a trailing
                        ' semicolon, where srno is the contra line's number from the lookup above.
                        ' Example: "1520;7;9;2;". Narration and detail rows get no Tag.
                        LsRec.Tag = LedRec.Fields("Vchcode").Value & ";" & LedRec.Fields("seriescode").Value & ";" & LedRec.Fields("vchtype").Value & ";" & VchSrno & ";"
                        MastList.Items.Add(LsRec)

                    End If
                    LedRec.MoveNext()
                Loop
            End If


            ' The last voucher never meets a change of vchcode inside the loop, so its detail
            ' blocks are repeated here once the loop ends. When no rows came back at all, VchCode
            ' is still -9999, and these lookups run with that code.
            If ReportFilters(7) = "Y" Then
                VchNarration = ""
                VchNarration2 = ""
                Str2 = "select narration1,narration2 from tran1 where  vchcode = " & VchCode & " "
                RecItem1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                Do While Not RecItem1.EOF
                    If Not IsDBNull(RecItem1.Fields("narration1").Value) Then
                        VchNarration = RecItem1.Fields("narration1").Value
                    End If
                    If Not IsDBNull(RecItem1.Fields("narration2").Value) Then
                        VchNarration2 = RecItem1.Fields("narration2").Value
                    End If
                    RecItem1.MoveNext()
                Loop


                lastrowSno(0) = ""
                lastrowSno(1) = ""
                lastrowSno(2) = ""
                lastrowSno(3) = ""
                lastrowSno(4) = ""
                lastrowSno(5) = ""
                lastrowSno(6) = ""
                lastrowSno(7) = ""
                lastrowSno(8) = ""
                lastrowSno(9) = ""

                If Len(Trim(VchNarration)) > 0 Then
                    lastrowSno(3) = VchNarration
                    LsRec = New ListViewItem(lastrowSno)
                    LsRec.ForeColor = Color.Blue
                    MastList.Items.Add(LsRec)
                End If
                If Len(Trim(VchNarration2)) > 0 Then
                    lastrowSno(3) = VchNarration2
                    LsRec = New ListViewItem(lastrowSno)
                    LsRec.ForeColor = Color.Blue
                    MastList.Items.Add(LsRec)
                End If

            End If

            ' Item lines for the last voucher, built the same way as in the deferred block, with
            ' the same vchtype sign rule and the same colour.
            If ReportFilters(10) = "Y" Then
                StrItem1 = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                StrItem1 = StrItem1 & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                StrItem1 = StrItem1 & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"

                StrItem1 = StrItem1 & " from tran2 where vchcode= " & VchCode & "  and trantype in (1,2) order by trantype,srno"

                RecItem1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrItem1, 1)
                Do While Not RecItem1.EOF
                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""


                    'ALL STRING VARAIBLE BLANK HERE
                    ItemName2 = ""
                    ItemPrice = 0
                    TotalQty2 = 0
                    'ALL STRING VARAIBLE BLANK HERE


                    If Not IsDBNull(RecItem1.Fields("ItemName").Value) Then
                        ItemName2 = RecItem1.Fields("ItemName").Value
                    End If


                    ' Trantype 1 again takes the quantity, its sign by vchtype, the unit price
                    ' from v151 and the amount.
                    If RecItem1.Fields("trantype").Value = 1 Then 'Receipt
                        If Not IsDBNull(RecItem1.Fields("v145").Value) Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                            If RecItem1.Fields("vchtype").Value = 9 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem1.Fields("vchtype").Value = 3 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem1.Fields("vchtype").Value = 2 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem1.Fields("vchtype").Value = 10 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem1.Fields("vchtype").Value = 11 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem1.Fields("vchtype").Value = 4 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                            End If
                        End If
                        ItemName2 = ItemName2 & " : " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal)
                        If TotalQty2 <> 0 Then
                            If Not IsDBNull(RecItem1.Fields("v151").Value) Then ItemPrice = RecItem1.Fields("v151").Value / TotalQty2
                        End If

                        ' This copy formats the unit price to 2 places, not to ItemPriceDecimal as
                        ' the deferred block does.
                        ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(ItemPrice, 2))
                        If Not IsDBNull(RecItem1.Fields("v151").Value) Then
                            ItemName2 = ItemName2 & " = " & CStr(NumberToWords.FormatAmount(RecItem1.Fields("v151").Value, 2))
                        End If
                    Else
                        If RecItem1.Fields("trantype").Value = 2 Then 'Dr Side
                            If RecItem1.Fields("v7").Value = 0 Then
                                ItemName2 = ItemName2 & " " & NumberToWords.FormatAmount((RecItem1.Fields("v1").Value + RecItem1.Fields("v2").Value), 2)
                            ElseIf RecItem1.Fields("v7").Value <> 0 Then
                                If Not IsDBNull(RecItem1.Fields("v7").Value) Then
                                    ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(RecItem1.Fields("v7").Value, 2))
                                End If
                                If Not IsDBNull(RecItem1.Fields("v2").Value) Then
                                    ItemName2 = ItemName2 & " % = " & CStr(NumberToWords.FormatAmount(RecItem1.Fields("v2").Value, 2))
                                End If
                            End If
                        End If
                    End If
                    lastrowSno(3) = ItemName2
                    LsRec = New ListViewItem(lastrowSno)
                    LsRec.ForeColor = Color.Chocolate
                    MastList.Items.Add(LsRec)

                    RecItem1.MoveNext()
                Loop

                lastrowSno(0) = ""
                lastrowSno(1) = ""
                lastrowSno(2) = ""
                lastrowSno(3) = ""
                lastrowSno(4) = ""
                lastrowSno(5) = ""
                lastrowSno(6) = ""
                lastrowSno(7) = ""
                lastrowSno(8) = ""
                lastrowSno(9) = ""

                ' This is the last voucher's total row, summed in SQL and signed by the same
                ' vchtype rule.
                Str2 = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & VchCode & "  and trantype in (1)  group by vchcode,vchtype "
                RecItem1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                Do While Not RecItem1.EOF

                    TotalQty2 = 0
                    If Not IsDBNull(RecItem1.Fields("totalqty").Value) Then
                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                        If RecItem1.Fields("vchtype").Value = 9 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                        ElseIf RecItem1.Fields("vchtype").Value = 3 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                        ElseIf RecItem1.Fields("vchtype").Value = 2 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                        ElseIf RecItem1.Fields("vchtype").Value = 10 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                        ElseIf RecItem1.Fields("vchtype").Value = 11 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                        ElseIf RecItem1.Fields("vchtype").Value = 4 Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem1.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                        End If
                    End If


                    lastrowSno(3) = "**** Total Qty = " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(RecItem1.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    LsRec = New ListViewItem(lastrowSno)
                    LsRec.ForeColor = Color.Chocolate
                    MastList.Items.Add(LsRec)
                    RecItem1.MoveNext()
                Loop

            End If

            ' The last voucher's bill references, one blue row for each masteropening record.
            If ReportFilters(11) = "Y" Then

                Str2 = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & VchCode & " "
                RecItem1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                Do While Not RecItem1.EOF

                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""
                    ItemName2 = ""

                    If Not IsDBNull(RecItem1.Fields("method").Value) Then
                        ItemName2 = ItemName2 & "" & RecItem1.Fields("method").Value & " : "
                    End If

                    If Not IsDBNull(RecItem1.Fields("refno").Value) Then
                        ItemName2 = ItemName2 & "" & RecItem1.Fields("refno").Value & " Amt. "
                    End If

                    ' The same dc rule as above: 1 reads Dr., and anything else is negated and
                    ' reads Cr.
                    If RecItem1.Fields("dc").Value = 1 Then
                        If Not IsDBNull(RecItem1.Fields("amount").Value) Then
                            ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount(RecItem1.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                        End If
                    Else
                        If Not IsDBNull(RecItem1.Fields("amount").Value) Then
                            ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount((RecItem1.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                        End If
                    End If

                    If Not IsDBNull(RecItem1.Fields("duedate").Value) Then
                        ItemName2 = ItemName2 & " Due Date : " & Format(RecItem1.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                    End If

                    lastrowSno(3) = ItemName2
                    LsRec = New ListViewItem(lastrowSno)
                    LsRec.ForeColor = Color.Blue
                    MastList.Items.Add(LsRec)

                    RecItem1.MoveNext()
                Loop

            End If

            ' The last voucher's optional fields, read column by column from vchotherinfo.
            If ReportFilters(9) = "Y" Then

                Str2 = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & VchCode & " )"
                RecOther = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                StrOpDesc = "aaaaaaaaaa"
                Do While Not RecOther.EOF

                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""
                    ' The column name comes from the caption's srno, so each defined caption reads
                    ' its own op column.
                    StrOpDesc = "op" & RecOther.Fields("srno").Value


                    StrVch = "select " & StrOpDesc & " as opt from  vchotherinfo  where  vchcode=" & VchCode & "  "
                    RecVch = New ADODB.Recordset
                    RecVch = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrVch, 1)
                    Do While Not RecVch.EOF

                        lastrowSno(3) = RecOther.Fields("caption").Value & " : " & RecVch.Fields("opt").Value

                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Chocolate
                        MastList.Items.Add(LsRec)

                        RecVch.MoveNext()
                    Loop
                    RecOther.MoveNext()
                Loop

            End If

        Else

            ' The full voucher layout lists every accounting line of each voucher that touches the
            ' account, one row per line, including the ledger account's own line. The first line
            ' of a voucher carries its date, number and the account's debit, credit and balance.
            If ReportFilters(6) = "Full Voucher Details" Then

                Str1 = " select dated,SeriesCode,vchno,t1,v22,t22,vchcode,vchtype,mastercode1,srno,v3,v8,"
                ' In this layout partyname is the ReportFilters(5) column of each line's own
                ' account, not that of a contra account.
                Str1 = Str1 & " (select " & ReportFilters(5) & " from master1 where code=tran2.mastercode1) as partyname,"

                ' These sum the ledger account's accounting lines within the voucher: v6 as debit,
                ' v7 as credit, and v8 as the signed net that moves the balance. Every line of a
                ' voucher carries the same three sums.
                Str1 = Str1 & " (select sum(t1.v6) from tran2 as t1  where t1.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as dramount,"
                Str1 = Str1 & " (select sum(t1.v7) from tran2 as t1  where t1.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as Cramount,"
                Str1 = Str1 & " (select sum(t1.v8) from tran2 as t1  where t1.mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as Clamount"

                ' A voucher qualifies if any of its tran2 rows, of any trantype or date, names the
                ' account. The date range, PDC and type filters then apply to the lines
                ' themselves.
                Str1 = Str1 & " from tran2 where vchcode in (select t.vchcode from tran2 as t where t.mastercode1=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ") and trantype=0 "


                Str1 = Str1 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
                Str1 = Str1 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False)
                Str1 = Str1 & " "
                ' Unlike the single-entry layout, PDC lines are dropped here only when filter (13)
                ' is "N".
                If ReportFilters(13) = "N" Then
                    Str1 = Str1 & " and ( t3 <>'PDC' or t3 is null ) "
                End If

                Str1 = Str1 & " " & Str3

                ' vchcode keeps a voucher's lines together after date and number, and srno in
                ' entry order.
                Str1 = Str1 & " order by dated,vchno,vchcode,srno "
                ' Ordered by srno within each voucher, so the voucher's first line in entry order
                ' is the one that receives the date and the amounts.
                LedRec = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str1, 1)


                ' The same -9999 start as in the other layout, marking that no previous voucher
                ' exists yet.
                VchCode = -9999
                ItemName2 = ""
                VchNarration = ""
                VchNarration2 = ""
                ItemPrice = 0
                TotalQty2 = 0
                Recv11 = New ADODB.Recordset
                ' The same RecordCount dependence as in the single-entry loop.
                If LedRec.RecordCount > 0 Then

                    Do While Not LedRec.EOF

                        If StockValuationReport.ReportOptions.reportAbort = True Then
                            Exit Sub
                        End If
                        PrgressBar.Value = (ProgressCounter / LedRec.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1


                        ' The same deferred detail blocks as in the single-entry layout, written
                        ' for the previous voucher before the first line of a new one.
                        If VchCode <> LedRec.Fields("vchcode").Value And VchCode <> -9999 Then
                            If ReportFilters(7) = "Y" Then
                                VchNarration = ""
                                VchNarration2 = ""
                                Str2 = "select narration1,narration2 from tran1 where  vchcode = " & VchCode & " "
                                RestRecs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                                Do While Not RestRecs.EOF
                                    If Not IsDBNull(RestRecs.Fields("narration1").Value) Then
                                        VchNarration = RestRecs.Fields("narration1").Value
                                    End If
                                    If Not IsDBNull(RestRecs.Fields("narration2").Value) Then
                                        VchNarration2 = RestRecs.Fields("narration2").Value
                                    End If
                                    RestRecs.MoveNext()
                                Loop

                                lastrowSno(0) = ""
                                lastrowSno(1) = ""
                                lastrowSno(2) = ""
                                lastrowSno(3) = ""
                                lastrowSno(4) = ""
                                lastrowSno(5) = ""
                                lastrowSno(6) = ""
                                lastrowSno(7) = ""
                                lastrowSno(8) = ""
                                lastrowSno(9) = ""

                                If Len(Trim(VchNarration)) > 0 Then
                                    lastrowSno(3) = VchNarration
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Blue
                                    MastList.Items.Add(LsRec)
                                End If
                                If Len(Trim(VchNarration2)) > 0 Then
                                    lastrowSno(3) = VchNarration2
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Blue
                                    MastList.Items.Add(LsRec)
                                End If

                            End If

                            ' The item lines for the voucher just passed, with the unit price at 2
                            ' places as in the trailing copies.
                            If ReportFilters(10) = "Y" Then
                                StrItem2 = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                                StrItem2 = StrItem2 & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                                StrItem2 = StrItem2 & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"

                                StrItem2 = StrItem2 & " from tran2 where vchcode= " & VchCode & "  and trantype in (1,2) order by trantype,srno"

                                RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrItem2, 1)
                                Do While Not RecItem2.EOF
                                    lastrowSno(0) = ""
                                    lastrowSno(1) = ""
                                    lastrowSno(2) = ""
                                    lastrowSno(3) = ""
                                    lastrowSno(4) = ""
                                    lastrowSno(5) = ""
                                    lastrowSno(6) = ""
                                    lastrowSno(7) = ""
                                    lastrowSno(8) = ""
                                    lastrowSno(9) = ""

                                    'ALL STRING VARAIBLE BLANK HERE
                                    ItemName2 = ""
                                    ItemPrice = 0
                                    TotalQty2 = 0
                                    'ALL STRING VARAIBLE BLANK HERE


                                    If Not IsDBNull(RecItem2.Fields("ItemName").Value) Then
                                        ItemName2 = RecItem2.Fields("ItemName").Value
                                    End If
                                    If RecItem2.Fields("trantype").Value = 1 Then 'Receipt
                                        If Not IsDBNull(RecItem2.Fields("v145").Value) Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                            If RecItem2.Fields("vchtype").Value = 9 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                            ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                            ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                            ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                            ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                            ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                            End If
                                        End If
                                        ItemName2 = ItemName2 & " : " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal)
                                        If TotalQty2 <> 0 Then
                                            If Not IsDBNull(RecItem2.Fields("v151").Value) Then ItemPrice = RecItem2.Fields("v151").Value / TotalQty2
                                        End If

                                        ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(ItemPrice, 2))
                                        If Not IsDBNull(RecItem2.Fields("v151").Value) Then
                                            ItemName2 = ItemName2 & " = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v151").Value, 2))
                                        End If
                                    Else
                                        If RecItem2.Fields("trantype").Value = 2 Then 'Dr Side
                                            If RecItem2.Fields("v7").Value = 0 Then
                                                ItemName2 = ItemName2 & " " & NumberToWords.FormatAmount((RecItem2.Fields("v1").Value + RecItem2.Fields("v2").Value), 2)
                                            ElseIf RecItem2.Fields("v7").Value <> 0 Then
                                                If Not IsDBNull(RecItem2.Fields("v7").Value) Then
                                                    ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v7").Value, 2))
                                                End If
                                                If Not IsDBNull(RecItem2.Fields("v2").Value) Then
                                                    ItemName2 = ItemName2 & " % = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v2").Value, 2))
                                                End If
                                            End If
                                        End If
                                    End If

                                    lastrowSno(3) = ItemName2
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Chocolate
                                    MastList.Items.Add(LsRec)

                                    RecItem2.MoveNext()
                                Loop

                                lastrowSno(0) = ""
                                lastrowSno(1) = ""
                                lastrowSno(2) = ""
                                lastrowSno(3) = ""
                                lastrowSno(4) = ""
                                lastrowSno(5) = ""
                                lastrowSno(6) = ""
                                lastrowSno(7) = ""
                                lastrowSno(8) = ""
                                lastrowSno(9) = ""

                                ' That voucher's one total row.
                                Str2 = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & VchCode & "  and trantype in (1)  group by vchcode,vchtype "
                                RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                                Do While Not RecItem2.EOF

                                    TotalQty2 = 0
                                    If Not IsDBNull(RecItem2.Fields("totalqty").Value) Then
                                        TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        If RecItem2.Fields("vchtype").Value = 9 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                        ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                                        End If
                                    End If


                                    lastrowSno(3) = "**** Total Qty = " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Chocolate
                                    MastList.Items.Add(LsRec)
                                    RecItem2.MoveNext()
                                Loop

                            End If

                            ' That voucher's bill references.
                            If ReportFilters(11) = "Y" Then

                                Str2 = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & VchCode & " "
                                RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                                Do While Not RecItem2.EOF

                                    lastrowSno(0) = ""
                                    lastrowSno(1) = ""
                                    lastrowSno(2) = ""
                                    lastrowSno(3) = ""
                                    lastrowSno(4) = ""
                                    lastrowSno(5) = ""
                                    lastrowSno(6) = ""
                                    lastrowSno(7) = ""
                                    lastrowSno(8) = ""
                                    lastrowSno(9) = ""
                                    ItemName2 = ""

                                    If Not IsDBNull(RecItem2.Fields("method").Value) Then
                                        ItemName2 = ItemName2 & "" & RecItem2.Fields("method").Value & " : "
                                    End If

                                    If Not IsDBNull(RecItem2.Fields("refno").Value) Then
                                        ItemName2 = ItemName2 & "" & RecItem2.Fields("refno").Value & " Amt. "
                                    End If

                                    If RecItem2.Fields("dc").Value = 1 Then
                                        If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                            ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                        End If
                                    Else
                                        If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                            ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount((RecItem2.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                        End If
                                    End If

                                    If Not IsDBNull(RecItem2.Fields("duedate").Value) Then
                                        ItemName2 = ItemName2 & " Due Date : " & Format(RecItem2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                    End If

                                    lastrowSno(3) = ItemName2
                                    LsRec = New ListViewItem(lastrowSno)
                                    LsRec.ForeColor = Color.Blue
                                    MastList.Items.Add(LsRec)

                                    RecItem2.MoveNext()
                                Loop

                            End If

                            ' That voucher's optional captions and values.
                            If ReportFilters(9) = "Y" Then

                                StrOther = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & VchCode & " )"
                                RecOther = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrOther, 1)
                                StrOpDesc = "aaaaaaaaaa"
                                Do While Not RecOther.EOF

                                    lastrowSno(0) = ""
                                    lastrowSno(1) = ""
                                    lastrowSno(2) = ""
                                    lastrowSno(3) = ""
                                    lastrowSno(4) = ""
                                    lastrowSno(5) = ""
                                    lastrowSno(6) = ""
                                    lastrowSno(7) = ""
                                    lastrowSno(8) = ""
                                    lastrowSno(9) = ""
                                    StrOpDesc = "op" & RecOther.Fields("srno").Value


                                    StrVch = "select " & StrOpDesc & " as opt from  vchotherinfo  where  vchcode=" & VchCode & "  "
                                    RecVch = New ADODB.Recordset
                                    RecVch = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrVch, 1)
                                    Do While Not RecVch.EOF

                                        lastrowSno(3) = RecOther.Fields("caption").Value & " : " & RecVch.Fields("opt").Value

                                        LsRec = New ListViewItem(lastrowSno)
                                        LsRec.ForeColor = Color.Chocolate
                                        MastList.Items.Add(LsRec)

                                        RecVch.MoveNext()
                                    Loop
                                    RecOther.MoveNext()
                                Loop

                            End If

                        End If


                        ' All slots are cleared before each line row, because continuation lines
                        ' must not show the date or amounts of the line before.
                        lastrowSno(0) = ""
                        lastrowSno(1) = ""
                        lastrowSno(2) = ""
                        lastrowSno(3) = ""
                        lastrowSno(4) = ""
                        lastrowSno(5) = ""
                        lastrowSno(6) = ""
                        lastrowSno(7) = ""
                        lastrowSno(8) = ""
                        lastrowSno(9) = ""

                        ' A Dim with an initializer inside the loop body resets side to blank on
                        ' every pass.
                        Dim side As String = ""
                        ' This is true only on a voucher's first line, because VchCode is updated
                        ' after the row is built. That line carries the date, type, number, the
                        ' voucher's sums and the new balance; later lines of the same voucher
                        ' leave those cells blank.
                        If VchCode <> LedRec.Fields("vchcode").Value Then
                            If Not IsDBNull(LedRec.Fields("dated").Value) Then
                                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                                    lastrowSno(0) = DisplayDate(LedRec.Fields("dated").Value)
                                Else
                                    lastrowSno(0) = Format(LedRec.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                            End If
                            If Not IsDBNull(LedRec.Fields("vchtype").Value) Then lastrowSno(1) = AppGlobals.MasterData.Vchtype2ShortName(LedRec.Fields("vchtype").Value)
                            If Not IsDBNull(LedRec.Fields("vchno").Value) Then lastrowSno(2) = Trim(CStr(LedRec.Fields("vchno").Value))
                            If Not IsDBNull(LedRec.Fields("partyname").Value) Then
                                side = LedRec.Fields("partyname").Value

                            End If

                            ' The line's own v8 follows the account name: a negative value shows
                            ' its magnitude with Dr., and zero or a positive value shows Cr.
                            ' Example: -500 reads 500 Dr.
                            If LedRec.Fields("v8").Value < 0 Then
                                side = side & " : " & NumberToWords.FormatAmount((LedRec.Fields("v8").Value * -1), 2) & " Dr."
                            Else
                                side = side & " : " & NumberToWords.FormatAmount(LedRec.Fields("v8").Value, 2) & " Cr."
                            End If

                            lastrowSno(3) = side
                            ' The debit and credit columns show the account's summed v6 and v7 for
                            ' the voucher, not this line's amount. These sums also feed footer
                            ' totals 4 and 5.
                            If Not IsDBNull(LedRec.Fields("dramount").Value) Then
                                lastrowSno(4) = NumberToWords.FormatAmount(LedRec.Fields("dramount").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + (LedRec.Fields("dramount").Value), 2)
                            End If

                            If Not IsDBNull(LedRec.Fields("Cramount").Value) Then
                                lastrowSno(5) = NumberToWords.FormatAmount(LedRec.Fields("Cramount").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + (LedRec.Fields("Cramount").Value), 2)
                            End If


                            ' The net v8 moves the balance once per voucher. Amounts and the
                            ' footer in this layout are formatted to 2 places, not to the
                            ' currency's decimal places.
                            If Not IsDBNull(LedRec.Fields("Clamount").Value) Then
                                ClosingAmt = ClosingAmt + LedRec.Fields("Clamount").Value
                            End If

                            lastrowSno(6) = StockValuationReport.HtmlInrFormat(ClosingAmt, Label11)

                            ' The same Dr. and Cr. wording as in the single-entry layout,
                            ' rewritten on every first line.
                            If ClosingAmt < 0 Then
                                Lbl_Footer4.Text = "Closing Amt. : " & NumberToWords.FormatAmount((ClosingAmt * -1), 2) & " Dr."
                            Else
                                Lbl_Footer4.Text = "Closing Amt. : " & NumberToWords.FormatAmount(ClosingAmt, 2) & " Cr."
                            End If


                            Dim a As Integer
                            a = 7
                            ' The same column placement as in the single-entry rows, but reading
                            ' this line's own v22, t22 and t1.
                            If ReportFilters(15) = "Y" Then
                                If Not IsDBNull(LedRec.Fields("v22").Value) Then
                                    If LedRec.Fields("v22").Value = -1 Then
                                        lastrowSno(a) = "Yes"
                                        a = a + 1
                                    Else
                                        lastrowSno(a) = "No"
                                        a = a + 1
                                    End If
                                Else
                                    lastrowSno(a) = "No"
                                    a = a + 1
                                End If

                                If Not IsDBNull(LedRec.Fields("t22").Value) Then
                                    lastrowSno(a) = LedRec.Fields("t22").Value
                                End If
                                a = a + 1
                            End If

                            If ReportFilters(8) = "Y" Then
                                If Not IsDBNull(LedRec.Fields("t1").Value) Then
                                    lastrowSno(a) = LedRec.Fields("t1").Value
                                End If
                            End If
                        Else
                            ' On a voucher's continuation lines, the identifying and amount cells
                            ' stay empty, so the voucher reads as one block under its first row.
                            lastrowSno(0) = ""
                            lastrowSno(1) = ""
                            lastrowSno(2) = ""

                            If Not IsDBNull(LedRec.Fields("partyname").Value) Then
                                side = LedRec.Fields("partyname").Value

                            End If

                            ' Each continuation line still shows its own account and signed amount
                            ' with Dr. or Cr.
                            If LedRec.Fields("v8").Value < 0 Then
                                side = side & " : " & NumberToWords.FormatAmount((LedRec.Fields("v8").Value * -1), 2) & " Dr."
                            Else
                                side = side & " : " & NumberToWords.FormatAmount(LedRec.Fields("v8").Value, 2) & " Cr."
                            End If

                            lastrowSno(3) = side
                            lastrowSno(4) = ""
                            lastrowSno(5) = ""
                            lastrowSno(6) = ""

                            Dim a As Integer
                            a = 7
                            If ReportFilters(15) = "Y" Then
                                If Not IsDBNull(LedRec.Fields("v22").Value) Then
                                    If LedRec.Fields("v22").Value = -1 Then
                                        lastrowSno(a) = "Yes"
                                        a = a + 1
                                    Else
                                        lastrowSno(a) = "No"
                                        a = a + 1
                                    End If
                                Else
                                    lastrowSno(a) = "No"
                                    a = a + 1
                                End If

                                If Not IsDBNull(LedRec.Fields("t22").Value) Then
                                    lastrowSno(a) = LedRec.Fields("t22").Value
                                End If
                                a = a + 1
                            End If

                            If ReportFilters(8) = "Y" Then
                                If Not IsDBNull(LedRec.Fields("t1").Value) Then
                                    lastrowSno(a) = LedRec.Fields("t1").Value
                                End If
                            End If

                        End If

                        ' Updated after the row is built, so the first-line test above compares
                        ' each line with the previous line's voucher.
                        VchCode = LedRec.Fields("vchcode").Value


                        LsRec = New ListViewItem(lastrowSno)
                        ' The Tag here carries the line's own srno, so each line of a voucher can
                        ' be told apart.
                        LsRec.Tag = LedRec.Fields("Vchcode").Value & ";" & LedRec.Fields("seriescode").Value & ";" & LedRec.Fields("vchtype").Value & ";" & LedRec.Fields("srno").Value & ";"
                        MastList.Items.Add(LsRec)
                        LedRec.MoveNext()
                    Loop
                End If
                ' The trailing details for the last voucher, as in the other layout, with the same
                ' -9999 case when no rows came back.
                If ReportFilters(7) = "Y" Then
                    VchNarration = ""
                    VchNarration2 = ""
                    Str2 = "select narration1,narration2 from tran1 where  vchcode = " & VchCode & " "
                    RecItem1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                    Do While Not RecItem1.EOF
                        If Not IsDBNull(RecItem1.Fields("narration1").Value) Then
                            VchNarration = RecItem1.Fields("narration1").Value
                        End If
                        If Not IsDBNull(RecItem1.Fields("narration2").Value) Then
                            VchNarration2 = RecItem1.Fields("narration2").Value
                        End If
                        RecItem1.MoveNext()
                    Loop

                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""

                    If Len(Trim(VchNarration)) > 0 Then
                        lastrowSno(3) = VchNarration
                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Blue
                        MastList.Items.Add(LsRec)
                    End If
                    If Len(Trim(VchNarration2)) > 0 Then
                        lastrowSno(3) = VchNarration2
                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Blue
                        MastList.Items.Add(LsRec)
                    End If

                End If

                ' The last voucher's item lines and total row.
                If ReportFilters(10) = "Y" Then
                    StrItem2 = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                    StrItem2 = StrItem2 & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                    StrItem2 = StrItem2 & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"

                    StrItem2 = StrItem2 & " from tran2 where vchcode= " & VchCode & "  and trantype in (1,2) order by trantype,srno"

                    RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrItem2, 1)
                    Do While Not RecItem2.EOF
                        lastrowSno(0) = ""
                        lastrowSno(1) = ""
                        lastrowSno(2) = ""
                        lastrowSno(3) = ""
                        lastrowSno(4) = ""
                        lastrowSno(5) = ""
                        lastrowSno(6) = ""
                        lastrowSno(7) = ""
                        lastrowSno(8) = ""
                        lastrowSno(9) = ""


                        'ALL STRING VARAIBLE BLANK HERE
                        ItemName2 = ""
                        ItemPrice = 0
                        TotalQty2 = 0
                        'ALL STRING VARAIBLE BLANK HERE


                        If Not IsDBNull(RecItem2.Fields("ItemName").Value) Then
                            ItemName2 = RecItem2.Fields("ItemName").Value
                        End If


                        If RecItem2.Fields("trantype").Value = 1 Then 'Receipt
                            If Not IsDBNull(RecItem2.Fields("v145").Value) Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                If RecItem2.Fields("vchtype").Value = 9 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                                ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                    TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("v145").Value, AppGlobals.InventorySettings.QtyDecimal))
                                End If
                            End If
                            ItemName2 = ItemName2 & " : " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal)
                            If TotalQty2 <> 0 Then
                                If Not IsDBNull(RecItem2.Fields("v151").Value) Then ItemPrice = RecItem2.Fields("v151").Value / TotalQty2
                            End If

                            ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(ItemPrice, 2))
                            If Not IsDBNull(RecItem2.Fields("v151").Value) Then
                                ItemName2 = ItemName2 & " = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v151").Value, 2))
                            End If
                        Else
                            If RecItem2.Fields("trantype").Value = 2 Then 'Dr Side
                                If RecItem2.Fields("v7").Value = 0 Then
                                    ItemName2 = ItemName2 & " " & NumberToWords.FormatAmount((RecItem2.Fields("v1").Value + RecItem2.Fields("v2").Value), 2)
                                ElseIf RecItem2.Fields("v7").Value <> 0 Then
                                    If Not IsDBNull(RecItem2.Fields("v7").Value) Then
                                        ItemName2 = ItemName2 & " @ " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v7").Value, 2))
                                    End If
                                    If Not IsDBNull(RecItem2.Fields("v2").Value) Then
                                        ItemName2 = ItemName2 & " % = " & CStr(NumberToWords.FormatAmount(RecItem2.Fields("v2").Value, 2))
                                    End If
                                End If
                            End If
                        End If

                        lastrowSno(3) = ItemName2
                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Chocolate
                        MastList.Items.Add(LsRec)

                        RecItem2.MoveNext()
                    Loop

                    lastrowSno(0) = ""
                    lastrowSno(1) = ""
                    lastrowSno(2) = ""
                    lastrowSno(3) = ""
                    lastrowSno(4) = ""
                    lastrowSno(5) = ""
                    lastrowSno(6) = ""
                    lastrowSno(7) = ""
                    lastrowSno(8) = ""
                    lastrowSno(9) = ""

                    ' The last voucher's summed quantity and amount.
                    Str2 = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & VchCode & "  and trantype in (1)  group by vchcode,vchtype "
                    RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                    Do While Not RecItem2.EOF

                        TotalQty2 = 0
                        If Not IsDBNull(RecItem2.Fields("totalqty").Value) Then
                            TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                            If RecItem2.Fields("vchtype").Value = 9 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem2.Fields("vchtype").Value = 3 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem2.Fields("vchtype").Value = 2 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem2.Fields("vchtype").Value = 10 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem2.Fields("vchtype").Value = 11 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value * (-1), AppGlobals.InventorySettings.QtyDecimal))
                            ElseIf RecItem2.Fields("vchtype").Value = 4 Then
                                TotalQty2 = CDbl(StockValuationReport.GetNumText(RecItem2.Fields("totalqty").Value, AppGlobals.InventorySettings.QtyDecimal))
                            End If
                        End If


                        lastrowSno(3) = "**** Total Qty = " & StockValuationReport.GetNumText(TotalQty2, AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Chocolate
                        MastList.Items.Add(LsRec)
                        RecItem2.MoveNext()
                    Loop
                End If

                ' The last voucher's bill references.
                If ReportFilters(11) = "Y" Then

                    Str2 = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & VchCode & " "
                    RecItem2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                    Do While Not RecItem2.EOF

                        lastrowSno(0) = ""
                        lastrowSno(1) = ""
                        lastrowSno(2) = ""
                        lastrowSno(3) = ""
                        lastrowSno(4) = ""
                        lastrowSno(5) = ""
                        lastrowSno(6) = ""
                        lastrowSno(7) = ""
                        lastrowSno(8) = ""
                        lastrowSno(9) = ""
                        ItemName2 = ""

                        If Not IsDBNull(RecItem2.Fields("method").Value) Then
                            ItemName2 = ItemName2 & "" & RecItem2.Fields("method").Value & " : "
                        End If

                        If Not IsDBNull(RecItem2.Fields("refno").Value) Then
                            ItemName2 = ItemName2 & "" & RecItem2.Fields("refno").Value & " Amt. "
                        End If

                        If RecItem2.Fields("dc").Value = 1 Then
                            If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount(RecItem2.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                            End If
                        Else
                            If Not IsDBNull(RecItem2.Fields("amount").Value) Then
                                ItemName2 = ItemName2 & "" & NumberToWords.FormatAmount((RecItem2.Fields("amount").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                            End If
                        End If

                        If Not IsDBNull(RecItem2.Fields("duedate").Value) Then
                            ItemName2 = ItemName2 & " Due Date : " & Format(RecItem2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                        End If

                        lastrowSno(3) = ItemName2
                        LsRec = New ListViewItem(lastrowSno)
                        LsRec.ForeColor = Color.Blue
                        MastList.Items.Add(LsRec)

                        RecItem2.MoveNext()
                    Loop

                End If

                ' The last voucher's optional fields.
                If ReportFilters(9) = "Y" Then

                    Str2 = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & VchCode & " )"
                    RecOther = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str2, 1)
                    StrOpDesc = "aaaaaaaaaa"
                    Do While Not RecOther.EOF

                        lastrowSno(0) = ""
                        lastrowSno(1) = ""
                        lastrowSno(2) = ""
                        lastrowSno(3) = ""
                        lastrowSno(4) = ""
                        lastrowSno(5) = ""
                        lastrowSno(6) = ""
                        lastrowSno(7) = ""
                        lastrowSno(8) = ""
                        lastrowSno(9) = ""
                        StrOpDesc = "op" & RecOther.Fields("srno").Value


                        StrVch = "select " & StrOpDesc & " as opt from  vchotherinfo  where  vchcode=" & VchCode & "  "
                        RecVch = New ADODB.Recordset
                        RecVch = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrVch, 1)
                        Do While Not RecVch.EOF

                            lastrowSno(3) = RecOther.Fields("caption").Value & " : " & RecVch.Fields("opt").Value
                            LsRec = New ListViewItem(lastrowSno)
                            LsRec.ForeColor = Color.Chocolate
                            MastList.Items.Add(LsRec)

                            RecVch.MoveNext()
                        Loop
                        RecOther.MoveNext()
                    Loop

                End If

            End If
        End If
        ' At the normal end the flags are set exactly as in the early exit, so the caller sees the
        ' same finished state either way.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form paint the finished list and the hidden bar before control
        ' returns.
        Application.DoEvents()
        Debug.Print("End : " & Now)
    End Sub

#Region "Report helpers (trial balances, interest, cost centre and depreciation reports)"
    ' What these reports call around their rows, each name handing on to the one helper that does
    ' the step: AppGlobals' ClearReportLabels, ApplyListViewStyle, LoadColumnWidths, FillListValues,
    ' ShowListTotal, GetSubGroupCodes and GetBranchSeriesCodes, SqlFormatter's FormatCompanyDate,
    ' NumberToWords' FormatAmount and FormatBalanceDrCr, or the month and balance helpers of
    ' AccRepModule.vb.

    ''' <summary>
    ''' The voucher types a report's "Vchtype not in (...)" list names, as OnePartyAccountLedger2
    ''' lists them by number: the quotations (27, 26) and the indent (31), then the material issue
    ''' (11), material receipt (4) and stock transfer (5) that the pure-inventory settings leave out.
    ''' </summary>
    Private Enum TranType
        Cr_Debtors = GlobalConstant.PURCHASE_QUOTATION
        Dr_Creditors = GlobalConstant.SALE_QUOTATION
        Opening_Stock = GlobalConstant.MATERIAL_ISSUE
        Closing_Stock = GlobalConstant.MATERIAL_RECEIPT
        Stk_Transfer = GlobalConstant.STOCK_TRANSFER
    End Enum
    ''' <summary>
    ''' The same five GlobalConstant values as TranType, in the same order, under other member
    ''' names.
    ''' </summary>
    Private Enum EnumAcVchType
        StockHeader = GlobalConstant.PURCHASE_QUOTATION
        Stock = GlobalConstant.SALE_QUOTATION
        MaterialIssue = GlobalConstant.MATERIAL_ISSUE
        MaterialReceipt = GlobalConstant.MATERIAL_RECEIPT
        StockJournal = GlobalConstant.STOCK_TRANSFER
    End Enum
    ''' <summary>
    ''' Holds only the two quotation constants.
    ''' </summary>
    Private Enum VoucherPostings
        Sales = GlobalConstant.PURCHASE_QUOTATION
        StockJournal = GlobalConstant.SALE_QUOTATION
    End Enum
    ''' <summary>
    ''' Holds only the material issue, material receipt and stock transfer constants.
    ''' </summary>
    Private Enum InvVoucherPostings
        MaterialIssue = GlobalConstant.MATERIAL_ISSUE
        MaterialReceipt = GlobalConstant.MATERIAL_RECEIPT
        Stock_Transfer = GlobalConstant.STOCK_TRANSFER
    End Enum
    ''' <summary>What the trial balance joins its group code lists with: nothing, as "" elsewhere.</summary>
    Private NotInheritable Class L
        Public Const RepV As String = ""
    End Class

    ''' <summary>
    ''' Every Sub from here to ClearHeaderFooterLables forwards its whole ParamArray to
    ''' ClearReportLabels unchanged, whatever its name says. A call with no arguments passes an
    ''' empty array, not Nothing.
    ''' </summary>
    Private Sub makeBlank(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Select_To_Print(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetAllLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearAllHeaderFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub stockHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitializeLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Report_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Populate_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Init_ReportCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub remheadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DefineReportHDFRLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayFixedHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub resetTotalFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_ReportHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AccReport_ShowHide_Footer_Headers_MainForm(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FooterLableVisible(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Refresh_all_Btn_in_Report(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterHeadLbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Like its neighbours, this forwards to ClearReportLabels and does nothing else.
    ''' </summary>
    Private Sub Heading_All_Done_old(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RepDesign(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AssignFooterValues(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportLableUpdate(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub intialise_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankTotalFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AddReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AddHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearHeaderFooterLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    ''' <summary>
    ''' From here to setSortableColumns, each alias passes the list to ApplyListViewStyle, whatever
    ''' its name says about alignment, widths, checkboxes or sorting.
    ''' </summary>
    Private Sub SetColumnsTextAlignmentBasedOnFormatType(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FitColumnsToSize(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub CheckBoxAdd(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub AutoColumnWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub AddCodeColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ChkForTrialView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ReportRangeColumnCenter(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub List_Formatting(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setSortableColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ''' <summary>
    ''' From here to CFOpenRecordReportColumns, each alias passes the report name and the list to
    ''' LoadColumnWidths and does nothing else.
    ''' </summary>
    Private Sub SetColumnSizeToViewPort(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListViewLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadMaster_Grp_Trial(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub reportregularmast(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub PrepareReportTemplate(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AccountprvRefresh(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setheaderdetailsSavedBalFormat(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AdjustReportListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnVisibilty(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AccReportView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SearchListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddColumnHeadingsOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateReportMenuHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Chk_Active_RepView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub report_Formating(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub rptsetReportView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub funcListViewHeader_Ended(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListviewHeadingPositions(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub save1stcolumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RefreshGridFromXMLConfig(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadSettings_Header_SplitWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Load_Grid_Filters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub VISIBLE_FALSE_COLUMNS(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Like the others in this group, this hands the report name and list to LoadColumnWidths.
    ''' </summary>
    Private Sub Fill_TrialBalList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MastList_Define(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillGST_Segment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub OpenCustomLayoutA2(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadUserSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CFOpenRecordReportColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    ''' <summary>
    ''' These aliases pass MastList and Cells to FillListValues.
    ''' </summary>
    Private Sub List_EntryItems(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PutToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AccReport_Add_Acc_List_Difference(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddToMastList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub DisplayInGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddRowToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemsToGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub Add2LstV(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub DrillDown_Field_Removal(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    ''' <summary>
    ''' These return ShowListTotal's string array for the list and totals, unchanged.
    ''' </summary>
    Private Function SetGroup(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CalculateFooterTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function AccReportFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function AutoalignSubTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function ChkFooter_Values(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Calculate_Total(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Get_EnterList(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function ThrowTotalToListview(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CF_TotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ''' <summary>
    ''' These aliases take a group code and return GetSubGroupCodes' text, whatever they are named.
    ''' </summary>
    Private Function SubGroupCodes(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function GrpCloseGrpBal(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function CodeToString(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function Get_MastName_Alias(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function getpid(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function getAcName(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function GetGroupCodes(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function MasterNameToCode(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function Get_All_SubParentCodes(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function GroupShowReportF4(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function GetTReportTitleName(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    ''' <summary>
    ''' These reach the same helper by name through its overload with an IsGroup switch.
    ''' </summary>
    Private Function cl(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function funGetAccountGroupCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function Disp_Data3(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function MasterList(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function getAllParentgroups(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function getGrpName(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function CompTxt(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GroupList(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetGrpMasterCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetChildGrpQueryFromParents(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' Passes a branch name and the IsGroup switch to GetBranchSeriesCodes.
    ''' </summary>
    Private Function BranchMultiSelect(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' Material centre and item groups by name, as the stock reports take them.
    Private Function GroupNameMCList(ByVal GroupNames As String) As String
        ' Group names go to GroupCodeWithUnderGroup, and its text comes back unchanged.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MaterialCenter(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function StockGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' ReportFilters is an ArrayList, which is a reference type, so any changes GetStockValuation
    ''' makes to its contents are seen by the caller.
    ''' </summary>
    Private Function GetGroupStockValuation(ByVal GroupCode As Double, ByVal ChkFrom As Integer, ByRef ReportFilters As ArrayList) As String
        Return GetStockValuation(GroupCode, ChkFrom, ReportFilters)
    End Function

    ''' <summary>
    ''' Each of these eight names passes an amount and a caption label to FormatBalanceDrCr.
    ''' </summary>
    Private Function Dec2(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function GetAmntWithSymb(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function curreny(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function FormatBalance(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function FCur(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function DisplayDrCr(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function UpdateDoubleValues(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Private Function CheckForNegativeBalance(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    ''' <summary>
    ''' Decimals is a Double here and is passed to FormatAmount as given.
    ''' </summary>
    Private Function AmtDisplay(ByVal Amount As Double, ByVal Decimals As Double) As String
        Return FormatAmount(Amount, Decimals)
    End Function
    Private Function ConvQty2Others(ByVal Amount As Double, ByVal Decimals As Double) As String
        Return FormatAmount(Amount, Decimals)
    End Function
    ''' <summary>
    ''' Every name from here to FormatShortDateString gives the same FormatCompanyDate text for the
    ''' same date.
    ''' </summary>
    Private Function updateDateField(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function BritishDatedisplay(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function indian_date(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function convDateEnglish(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function convertToOtherCal(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function Datetoproduction(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function DateToStringBs(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function getFreeNonReservedDate(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function ConvOrgDate2Others(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function GetSsaDate(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function dtos(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function ConvDateEngtoDES(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function cvror(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function Date2Sitdet(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function ConvDateToMN1(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function ConvRomanDateToNepali(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function isToDate(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function BSDateString(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function MIS_Date(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Private Function FormatShortDateString(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function

    ' The financial year's first day as dd-MM-yyyy (ReportFromDateText): the reports count the
    ' accounts' opening balances only when the books start on it, the depreciation charts count
    ' their days from it, and a drill-down to a ledger starts there.
    Private Function GetYearStartDateText() As String
        Return ReportFromDateText()
    End Function
    Private Function GetSQLformat() As String
        Return ReportFromDateText()
    End Function
    Private Function GetBooksFromDateText() As String
        Return ReportFromDateText()
    End Function
    Private Function getFinFromDt() As String
        Return ReportFromDateText()
    End Function
    Private Function GetReportFromDateText() As String
        Return ReportFromDateText()
    End Function
    Private Function GetFinancialYearFrom() As String
        Return ReportFromDateText()
    End Function
    ''' <summary>
    ''' Despite its name, this returns ReportFromDateText like its neighbours.
    ''' </summary>
    Private Function GetTodayDate() As String
        Return ReportFromDateText()
    End Function
    Private Function CompDate() As String
        Return ReportFromDateText()
    End Function
    Private Function fn_FindOpeningDate() As String
        Return ReportFromDateText()
    End Function
    Private Function GetStartDate_old(ByVal Value As String) As String
        Return ReportFromDateText()
    End Function
    Private Function stod(ByVal Value As String) As String
        Return ReportFromDateText()
    End Function
    Private Function LoadOtherCurrencyLedger(ByVal Value As String) As String
        Return ReportFromDateText()
    End Function

    ' A month of the financial year named in the filters (FyMonthStart): the day before its first
    ' day, its first day, its last day and the first day of the month after it.
    Private Function MonthFromDate(ByVal Month As Object) As Date
        ' These five pass the month to AccInt_Format.
        Return AccInt_Format(Month)
    End Function
    Private Function ToMonthStartDate(ByVal Month As Object) As Date
        Return AccInt_Format(Month)
    End Function
    Private Function GetMonthOpeningDate(ByVal Month As Object) As Date
        Return AccInt_Format(Month)
    End Function
    Private Function MthCsFrom(ByVal Month As Object) As Date
        Return AccInt_Format(Month)
    End Function
    Private Function MthCsPLFrom(ByVal Month As Object) As Date
        Return AccInt_Format(Month)
    End Function
    ''' <summary>
    ''' These pass the month to FyMonthStart.
    ''' </summary>
    Private Function GetMonthFirstDate(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    Private Function Mn1ToDate(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    Private Function DD_MM_YYYY(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    ''' <summary>
    ''' These pass the month to ReportIndStringtoDateFormat.
    ''' </summary>
    Private Function MonthToDate(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    Private Function ToMonthEndDate(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    Private Function GetMonthClosingDate(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    Private Function GetMonthLastDate(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    Private Function Mn1ToClosingDate(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    Private Function MthCePLTo(ByVal Month As Object) As Date
        Return ReportIndStringtoDateFormat(Month)
    End Function
    ''' <summary>
    ''' These pass the month to ReportStringtoDateFormat.
    ''' </summary>
    Private Function MM_DD_YYYY(ByVal Month As Object) As Date
        Return ReportStringtoDateFormat(Month)
    End Function
    Private Function MthCEFrombck(ByVal Month As Object) As Date
        Return ReportStringtoDateFormat(Month)
    End Function
    ''' <summary>
    ''' The date goes to CalenderStringToDate, and its Date result comes back.
    ''' </summary>
    Private Function BS2AD(ByVal Value As Date) As Date
        Return CalenderStringToDate(Value)
    End Function
    ''' <summary>
    ''' These return the month number that DateMonth gives.
    ''' </summary>
    Private Function ConvertCharDateToMonth_Numerical_DDMMYY(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    Private Function ConvertCharDatToMonth_Numerical_YYYYMMDD(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    Private Function Get_FCMonthName(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    Private Function MonthToNepali(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    ''' <summary>
    ''' Abbreviate is optional and defaults to False; it is passed on to Full_date_month.
    ''' </summary>
    Private Function MonthNameIntLatterConvert(ByVal MonthNo As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        Return Full_date_month(MonthNo, Abbreviate)
    End Function
    Private Function DtmToCharMonthfiltr(ByVal MonthNo As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        Return Full_date_month(MonthNo, Abbreviate)
    End Function
    ''' <summary>
    ''' The month number goes to Full_Month, and its name text comes back.
    ''' </summary>
    Private Function NepaliMonthName(ByVal MonthNo As Integer) As String
        Return Full_Month(MonthNo)
    End Function
    Private Function Format_Month(ByVal MonthNo As Integer) As String
        Return Full_Month(MonthNo)
    End Function
    ''' <summary>
    ''' A date as the SQL date literal, as the monthly summary of SalesmanReports' version takes
    ''' FormatDate(date) (the other reports here pass the style and time as well).
    ''' </summary>
    Private Function FormatDate(ByVal Value As Date, Optional ByVal Style As Integer = 0, Optional ByVal IncludeTime As Boolean = False) As String
        ' The defaults of Style 0 and IncludeTime False make a one-argument call match what the
        ' ledger's date filters pass, FormatDateLiteral(date, 0, False).
        Return FormatDateLiteral(Value, Style, IncludeTime)
    End Function
    ''' <summary>The month at position Index of the financial year's month numbers.</summary>
    Private Function GetMonthFromArray(ByVal Months() As Integer, ByVal Index As Integer) As Integer
        ' Index is zero-based. An index outside the array's bounds throws
        ' IndexOutOfRangeException.
        Return Months(Index)
    End Function
    Private Function ConvertOpposte_CharToDate_DDMMYY(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    Private Function ConvertOpposte_CharToDateOther(ByVal Month As Object) As Date
        Return ReportStringtoDateFormat(Month)
    End Function
    ''' <summary>
    ''' Full_Date and Full_EndDate each return their text for the month unchanged.
    ''' </summary>
    Private Function ConvertCharToDate_FromText(ByVal Month As Object) As String
        Return Full_Date(Month)
    End Function
    Private Function ConvertCharToDate_ToText(ByVal Month As Object) As String
        Return Full_EndDate(Month)
    End Function
    ''' <summary>
    ''' Both month bounds go to Full_DateFilter, and its filter text comes back unchanged.
    ''' </summary>
    Private Function GetDateRangeFilter(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return Full_DateFilter(FromMonth, ToMonth)
    End Function

    ' The balances of an account or of an account group with every group under it, as
    ' "closing;opening;credit;debit" (AccountBalances).
    Private Function OpenClose(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        ' OpenClose and AccountValue ask for a single account, and Groupvalue for a group with
        ' everything under it. All three return AccountBalances' "closing;opening;credit;debit"
        ' text.
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, False)
    End Function
    Private Function AccountValue(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, False)
    End Function
    Private Function Groupvalue(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, True)
    End Function
    ''' <summary>
    ''' The balances as on AsOn of group Code (CheckBalance) or of account Code (CheckBalance_Group),
    ''' the opening balance in: the tree trial balance lists closing balances.
    ''' </summary>
    Private Function CheckBalance(ByVal Code As Long, ByVal AsOn As Date, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        ' When this text is split on ";", its first part is the as-on balance that LedgerBalance
        ' reads.
        Return AccountBalances(Code, AsOn, True, AsOn, True)
    End Function
    Private Function CheckBalance_Group(ByVal Code As Long, ByVal AsOn As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccountBalances(Code, AsOn, True, AsOn, False)
    End Function
    ''' <summary>
    ''' The balance of account Code, or with IsGroup of group Code: as on ToDate when FromDate is
    ''' Nothing, else the movement from FromDate to ToDate alone (credit less debit), as the profit
    ''' and loss groups (v55 108, 109) count theirs. Credit balances are above zero.
    ''' </summary>
    Friend Shared Function LedgerBalance(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date, ByVal IsGroup As Boolean) As Double
        ' A Date of Nothing is DateTime.MinValue, so passing that date also takes the as-on
        ' branch. Because this member is Shared, each call builds a new AccRepModule to reach
        ' AccountBalances.
        Dim Parts() As String
        If FromDate = Nothing Then
            ' Example: "1500;200;4000;2700" gives 1500 as on ToDate. AccountBalances must return
            ' at least four parts, or the indexing below throws.
            Parts = Split(New AccRepModule().AccountBalances(Code, ToDate, True, ToDate, IsGroup), ";")
            Return CDbl(Parts(0))
        End If
        ' With a FromDate, the same example gives 4000 - 2700 = 1300 over the period, so a net
        ' credit is positive.
        Parts = Split(New AccRepModule().AccountBalances(Code, ToDate, False, FromDate, IsGroup), ";")
        Return CDbl(Parts(2)) - CDbl(Parts(3))
    End Function
    Friend Shared Function LedgerBalances(ByVal Code As Long, ByVal ToDate As Date, ByVal WithOpening As Boolean, ByVal FromDate As Date, ByVal IsGroup As Boolean) As String
        ' A Shared entry, so that the module can reach AccountBalances without holding an instance
        ' of its own.
        Return New AccRepModule().AccountBalances(Code, ToDate, WithOpening, FromDate, IsGroup)
    End Function
    ''' <summary>
    ''' The balance of the accounts directly under group Code, each as LedgerBalance counts it:
    ''' the grouped trial balance listing every group shows each group's own accounts only, so
    ''' that no account is counted under two rows.
    ''' </summary>
    Private Function GroupOwnAccountsBalance(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date) As Double
        Dim Total As Double = 0
        ' Code fills the ? placeholder, so only MasterType 2 rows whose ParentGrp is the group are
        ' summed; sub-groups and their accounts are not included. An empty group gives 0.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 2 AND ParentGrp = ?", New Object() {Code})
        Do Until rs.EOF
            ' Each account costs one AccountBalances call. With FromDate Nothing, each adds its
            ' as-on balance; otherwise each adds its credit less debit for the period.
            Total = Total + LedgerBalance(rs.Fields("Code").Value, FromDate, ToDate, False)
            rs.MoveNext()
        Loop
        Return Total
    End Function
    ' A primary group's balance takes in the groups under it (GetGrpTotalBal, GetAsOnBalGroups);
    ' a group listed with all the others takes its own accounts.
    Private Function GetGrpTotalBal(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date) As Double
        ' These take the group's total through IsGroup True, over a period or as on a date.
        Return LedgerBalance(Code, FromDate, ToDate, True)
    End Function
    Private Function GetGrpTotalBalWithSubGrp(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date) As Double
        ' These take only the group's own accounts, summed one by one.
        Return GroupOwnAccountsBalance(Code, FromDate, ToDate)
    End Function
    Private Function GetAsOnBalGroups(ByVal Code As Long, ByVal AsOn As Date) As Double
        Return LedgerBalance(Code, Nothing, AsOn, True)
    End Function
    Private Function GetClosingDrCrBalWithInSubGroup(ByVal Code As Long, ByVal AsOn As Date) As Double
        Return GroupOwnAccountsBalance(Code, Nothing, AsOn)
    End Function

    ''' <summary>The ledger of the account the ledger window names in another way than "ONE".</summary>
    Private Sub FillLedgerReport(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' All arguments are passed ByRef as OnePartyAccountLedger2 takes them, so ReportReload and
        ' the footer totals it sets reach this method's caller.
        OnePartyAccountLedger2(LableHading, Label11, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
    End Sub
#End Region

End Class

''' <summary>
''' The names the account reports above reach through ReportHelper (GALRAZO). Each hands on to the
''' helper that does the step, as in AccRepModule.vb.
''' </summary>
Partial Module StockValuationReport
    ''' <summary>The report globals (ReportOptions) under the name the cash and bank book uses.</summary>
    Public ReadOnly tp As New ReportOptions
    ''' <summary>The row counter a report steps its progress bar by, under another name.</summary>
    Public Property tmpCntr As Long
        Get
            ' tmpCntr stores nothing itself; reads and writes go straight to
            ' AppGlobals.ProgressCounter.
            Return AppGlobals.ProgressCounter
        End Get
        Set(ByVal Value As Long)
            AppGlobals.ProgressCounter = Value
        End Set
    End Property
    ''' <summary>
    ''' The module's aliases forward as the class's do, passing the label arguments to
    ''' ClearReportLabels.
    ''' </summary>
    Public Sub ReportFormatCreator(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub aa(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FilterHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub DisplayDateType(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FrameVisibility(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub assignheading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub envelopline(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearAllReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Both of these hand the list to ApplyListViewStyle.
    ''' </summary>
    Public Sub List_DoFrmting(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetDoubleBuffers(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Each of these passes the report name and the list to LoadColumnWidths.
    ''' </summary>
    Public Sub ApplyColumnWidths(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetColumHeaderText(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub af(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LBreportlayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ReportLayoutAppliedOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub resetList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FetchFromDB(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FormatListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Passes MastList and Cells to FillListValues.
    ''' </summary>
    Public Sub AddSubTotalRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' Both return ShowListTotal's array unchanged.
    ''' </summary>
    Public Function setFooterValue(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AccountDrCrTotDiff(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' These return GetSubGroupCodes' text for a group code.
    ''' </summary>
    Public Function mastercode1(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Public Function AG(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Public Function FetchIndirectExpGrp(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    ''' <summary>
    ''' These return GetSubGroupCodes' text for a name and the IsGroup switch.
    ''' </summary>
    Public Function Remove_Last_Character_Pass_Departmentcode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function removeGrpc_SundryDb(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' Returns GetBranchSeriesCodes' text for a branch name.
    ''' </summary>
    Public Function GetSeriesCodeList(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ''' <summary>
    ''' These three pass the amount and the label to FormatBalanceDrCr.
    ''' </summary>
    Public Function ah(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Public Function AccountRepLoadCrDr(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    Public Function ReportBalance(ByVal Amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(Amount, Caption)
    End Function
    ''' <summary>
    ''' These five return FormatCompanyDate's text.
    ''' </summary>
    Public Function dspDate1(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Public Function ReportDateFormat(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Public Function StrDate(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Public Function CalDateLabeling(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Public Function ShortDateText(ByVal Value As Date) As String
        Return FormatCompanyDate(Value)
    End Function
    Public Function TodayDateText() As String
        ' Today's text comes from CurrentDateString.
        Return CurrentDateString()
    End Function
    ''' <summary>The first day of a month of the financial year, and of the month after it (conDate).</summary>
    Public Function CheckDateFormate(ByVal Month As Object) As Date
        Return conDate(Month)
    End Function
    Public Function CheckEndDateFormate(ByVal Month As Object) As Date
        ' AddMonths moves conDate's result one calendar month on. Example: the first of April
        ' gives the first of May.
        Return conDate(Month).AddMonths(1)
    End Function
    ''' <summary>
    ''' The balances of group Code (ClosingAmount) or account Code (GroupClosing) as
    ''' "closing;opening;credit;debit", and one balance of a group (Trialbalance as on a date,
    ''' closingAmt its movement over a period) or of an account (Trialbalancegroup,
    ''' closingAmtgroupsearch): AccRepModule.LedgerBalance.
    ''' </summary>
    Public Function ClosingAmount(ByVal Code As Long, ByVal ToDate As Date, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccRepModule.LedgerBalances(Code, ToDate, WithOpening, FromDate, True)
    End Function
    Public Function GroupClosing(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccRepModule.LedgerBalances(Code, ToDate, WithOpening, FromDate, False)
    End Function
    ''' <summary>
    ''' The movement from FromDate to ToDate for a group, as credit less debit.
    ''' </summary>
    Public Function closingAmt(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date) As Double
        Return AccRepModule.LedgerBalance(Code, FromDate, ToDate, True)
    End Function
    ''' <summary>
    ''' Passing Nothing as FromDate selects LedgerBalance's as-on branch.
    ''' </summary>
    Public Function Trialbalance(ByVal Code As Long, ByVal AsOn As Date) As Double
        Return AccRepModule.LedgerBalance(Code, Nothing, AsOn, True)
    End Function
    ''' <summary>
    ''' The same two forms for a single account, with IsGroup False.
    ''' </summary>
    Public Function closingAmtgroupsearch(ByVal Code As Long, ByVal FromDate As Date, ByVal ToDate As Date) As Double
        Return AccRepModule.LedgerBalance(Code, FromDate, ToDate, False)
    End Function
    Public Function Trialbalancegroup(ByVal Code As Long, ByVal AsOn As Date) As Double
        Return AccRepModule.LedgerBalance(Code, Nothing, AsOn, False)
    End Function
End Module

