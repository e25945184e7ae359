' Builds a one-account ledger in a ListView. It sets up the columns and the header and footer
' labels, works out an opening balance, then adds rows for the account's postings within a date
' range, in one of two layouts chosen by ReportFilters(6). Every filter comes from ReportFilters
' by index, or from ReportOptions and InventorySettings, and every SQL statement is built as a
' string and run through QueryExecutor.RunSqlQueryReturn as an ADODB recordset. Ledger amounts
' follow one sign rule: negative is Dr. and positive is Cr., and a running balance carries on from
' the opening figure. Optional blue and chocolate detail rows for a voucher are added when the
' next voucher code appears, and once more after the loop for the last voucher. Debit and credit
' totals build up as strings in Throw_Total_Footer(4) and (5).
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by index. 2 is the account name, 3 and 4 are the From and To dates, 5
    ''' is a master1 column name spliced into the SQL for the account text, and 6 is the layout.
    ''' Slots 7 to 13 and 15 are "Y"/"N" switches for narrations, short narration, optional fields,
    ''' inventory, opening references, zero opening, PDC rows and reconciliation columns.
    ''' Throw_Total_Footer needs at least six slots. ReportReload is set True here, so the next call
    ''' with RefreshReport ticked returns early.
    ''' </summary>
    Public Sub OnePartyAccountLedger(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Writes the start time to the debug output; with the matching print at the end it
        ' brackets the time a run takes.
        Debug.Print(Now)
        ' Early exit when refresh is ticked and ReportReload is already True: the list stays as it
        ' is. The same completion steps as the normal end are applied (tmpentercnt and reportAbort
        ' set True, progress bar hidden, events pumped).
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' First pass, or refresh not ticked. The report is marked as loaded, so a later call
            ' with refresh ticked takes the early exit above.
            ReportReload = True
        End If
        LableHading.Text = "Account Ledger"
        ' Both layouts start from an empty grid. The columns are rebuilt below because which ones
        ' exist depends on filters 15 and 8.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header labels, footer labels and totals array are passed to AddHeader first; every
        ' label text this method assigns comes after that call.
        AddHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Str As String
        Dim doQuery2 As Recordset
        Dim doQuery3 As Recordset
        Dim DateCndn2 As String = ""
        Dim Str2 As String
        Dim Str3 As String
        Dim Opbal1 As Double
        ' This one buffer is reused for every ListViewItem, and slots 0 to 9 are blanked before
        ' each row. Slots 0 to 6 match the fixed columns, and slots from 7 on hold reconcile,
        ' remark and short narration, in that order, when those columns exist.
        Dim Myarr(10) As String
        Dim l As ListViewItem
        ' Signed running balance. It starts at the opening balance and adds each ledger row's
        ' signed amount; a negative value displays as Dr. and a positive one as Cr.
        Dim RunningBal As Double


        ' Branch filter fragment. It is appended to both ledger queries but not to the
        ' opening-balance query. ONE passes False and GROUP passes True to GetBranchSeriesCodes;
        ' with branch ALL, or any other group value, no filter is added.
        DateCndn2 = ""
        If ReportOptions.ReportBranchName <> "ALL" Then
            If ReportOptions.ReportBranchGroup = "ONE" Then
                DateCndn2 = DateCndn2 & " and seriescode in (" & GetBranchSeriesCodes(ReportOptions.ReportBranchName, False) & " ) "
            ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                DateCndn2 = DateCndn2 & " and seriescode in (" & GetBranchSeriesCodes(ReportOptions.ReportBranchName, True) & " ) "


            End If
        End If
        ' Voucher types excluded from the ledger queries. The list always starts with 27, 26, 31
        ' and 36, and 11, 4 and 5 may be added below. Example: with pure inventory on and only
        ' material receipt disabled, the fragment becomes " and Vchtype not in (27,26,31,36 ,4 )
        ' ".
        Str2 = " and Vchtype not in (" & 27 & "," & 26 & "," & 31 & ",36 "
        ' With pure inventory vouchers on, each of 11, 4 and 5 is excluded only when its own
        ' enable flag is False. With the setting off, all three are always excluded.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                Str2 = Str2 & "," & 11
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                Str2 = Str2 & "," & 4
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                Str2 = Str2 & "," & 5
            End If
        Else
            Str2 = Str2 & "," & 11 & "," & 4 & "," & 5
        End If
        ' Closes the parenthesis. The finished fragment goes into both ledger queries but not into
        ' the opening-balance sum, so excluded types still count toward the opening figure.
        Str2 = Str2 & " ) "
        ' Fixed columns 0 to 6 line up with Myarr slots 0 to 6: date, type, voucher number,
        ' account text, debit, credit and running balance. The three amount headers show the
        ' currency symbol from DefaultInfoSettings.
        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        ' Reconcile and Remark take slots 7 and 8 only when filter 15 is Y. Short Narration then
        ' falls at slot 9, or at slot 7 when they are absent, which is why the row code tracks the
        ' next free slot in BankRecoignMyarr.
        If ReportFilters(15) = "Y" Then
            MastList.Columns.Add("Reconcile", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Remark", 150, HorizontalAlignment.Left)
        End If

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
        End If

        ' Details view is what makes the columns visible; grid lines and full-row selection are
        ' set with it.
        MastList.View = View.Details

        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Runs under key Rep5026 after every column has been added and before any row is added.
        LoadUserSettings("Rep5026", MastList)

        ' The company date type chooses between BritishDatedisplay and a fixed dd-MM-yyyy format.
        ' Every date shown in the rows below makes the same choice.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & BritishDatedisplay(CDate(ReportFilters(3))) & " To : " & BritishDatedisplay(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' Ampersands are doubled because a WinForms Label with mnemonics enabled treats a single &
        ' as an access-key marker, so 'R&D' would show as 'RD' with the D underlined.
        Lbl_Header2.Text = "Account Name : " & Replace(ReportFilters(2), "&", "&&")


        ' Opening balance is the account's stored opening (master1.v12) plus every tran2.v8 of the
        ' account dated before the From date. The date and PDC conditions follow the tran2 branch
        ' of the UNION ALL, so they never restrict the master1 value. Example: v12 = -500 and
        ' earlier postings summing +200 give opn = -300, shown as 300 Dr.
        Str = "select sum(v12) as opn " & _
        "from (select v12 from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & _
        " union all select v8 from tran2 where mastercode1=" & _
        MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
        Str = Str & " and dated < " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
        ' With filter 13 = N, post-dated rows (t3 like 'PDC') are left out. NULL t3 has to be
        ' allowed explicitly, because NOT LIKE on a NULL is not true in SQL and would drop those
        ' rows too.
        If ReportFilters(13) = "N" Then
            Str = Str & " and  ( t3 not like  'PDC'  or t3 is null )   "
        End If
        Str = Str & ") as v"

        doQuery2 = New ADODB.Recordset
        ' The SUM query gives a single row. Its opn is NULL when nothing matches, and then Opbal1
        ' keeps the 0 it is reset to.
        doQuery2 = QueryExecutor.RunSqlQueryReturn(Str, 1)
        Opbal1 = 0
        Do While Not doQuery2.EOF
            If Not IsDBNull(doQuery2.Fields("opn").Value) Then
                Opbal1 = doQuery2.Fields("opn").Value
            End If

            doQuery2.MoveNext()

        Loop

        ' Filter 12 = Y starts the ledger from zero and leaves the opening and closing labels as
        ' AddHeader left them. Otherwise the sign picks Dr. (the value shown negated) or Cr. The
        ' closing label starts equal to the opening, so it is still right when no row follows.
        If ReportFilters(12) = "Y" Then
            Opbal1 = 0
        ElseIf Opbal1 < 0 Then
            Lbl_Header5.Text = "Opening Balance : " & FormatAmount(Opbal1 * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
            Lbl_Footer4.Text = "Closing Amt. : " & FormatAmount(Opbal1 * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
        Else
            Lbl_Header5.Text = "Opening Balance : " & FormatAmount(Opbal1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
            Lbl_Footer4.Text = "Closing Amt. : " & FormatAmount(Opbal1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
        End If
        ' Lets the form repaint the new header texts before the long queries below run.
        Application.DoEvents()
        ' Row balances continue from the opening figure, or from 0 when filter 12 is Y.
        RunningBal = Opbal1

        doQuery3 = New ADODB.Recordset
        ' ProgressCounter is not declared in this method. It is reset to 1 here and advanced once
        ' per main-query row in either layout.
        ProgressCounter = 1
        ' Single Account layout: one row per posting of the selected account, with the other side
        ' of its voucher named in the Account column.
        If ReportFilters(6) = "Single Account (Auto)" Then
            ' For pname, when this line is negative (Dr.) the name is the ReportFilters(5) column
            ' of dracr; otherwise it is the ReportFilters(5) column of cracr.
            Str = "select * ,iif(Vchamt<0 ,(select " & ReportFilters(5) & " from master1 where code=v.dracr),(select " & _
             ReportFilters(5) & " from master1 where code=v.cracr)) as pname from ( "

            ' Inner query over the account's own trantype 0 lines. dracr and cracr are the first
            ' other line of the same voucher and date (lowest srno) with positive and with
            ' negative v8. draNarr and CraNarr are the T1 of those same lines, so the account name
            ' and the short narration always come from one line.
            Str = Str & " select seriescode,vchcode,vchno,dated,vchtype,srno,mastercode1,trantype,t22 as tt22,v22 as vv22,t1 as tt1,"
            Str = Str & " (select   top 1   t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode and  t2.dated=tran2.dated " & _
            "   and t2.srno<>tran2.srno and t2.v8>0" & _
        " order by t2.srno) as dracr,"

            Str = Str & " (select   top 1   t2.mastercode1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode" & _
                    " and t2.dated=tran2.dated   and t2.srno<>tran2.srno and t2.v8<0 " & _
                    "order by t2.srno) as cracr,"

            ' Type caption: the Alias of a master1 row of mastertype 21 with code below 5000 whose
            ' v1 equals the voucher type. TOP 1 keeps the subquery scalar if more than one row
            ' matches.
            Str = Str & " (select   top 1   Alias from master1 where mastertype=21 and code<5000 and v1=tran2.vchtype) as vchtypename,"
            Str = Str & " (select   top 1   t2.T1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode " & _
        " and t2.dated=tran2.dated    and t2.srno<>tran2.srno and t2.v8>0 order by t2.srno) as draNarr, "

            Str = Str & " (select   top 1   t2.T1 from tran2 as t2  where trantype in (0)  and t2.vchcode=tran2.vchcode " & _
    " and t2.dated=tran2.dated    and t2.srno<>tran2.srno and t2.v8<0 order by t2.srno) as CraNarr, "

            ' Vchamt is the signed posting to the selected account. Negative is a debit and
            ' positive a credit, which drives the column choice and the running balance below.
            Str = Str & "  v8 as Vchamt "
            ' Only the selected account's trantype 0 rows within the inclusive From to To range,
            ' after the branch filter.
            Str = Str & " from tran2  where mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " And trantype = 0 " & DateCndn2
            Str = Str & " and dated >=   " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            Str = Str & "  and dated <=  " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
            ' Same PDC rule as the opening-balance query, so post-dated rows are either left out
            ' of both or counted in both.
            If ReportFilters(13) = "N" Then
                Str = Str & " and  ( t3 not like  'PDC'  or t3 is null )   "
            End If
            Str = Str & " " & Str2
            ' Sorting by date and then vchcode keeps every line of a voucher adjacent. The
            ' voucher-change test in the loop relies on this to emit each voucher's detail rows
            ' exactly once, right after its last ledger row.
            Str = Str & " ) as v order by dated,vchcode,vchno "
            doQuery3 = QueryExecutor.RunSqlQueryReturn(Str, 1)
            ' -9999 means "no voucher yet", so the first row does not trigger detail rows for a
            ' previous voucher. After the loop it holds the last voucher's code, or still -9999
            ' when no row was read.
            Dim PrevVchcode As Long = -9999
            Dim PrevVch As String = ""
            Dim PrevNar1 As String = ""
            Dim PrevNar2 As String = ""
            Dim VchAmt As Double = 0
            Dim TotQty As Double = 0
            Dim doQuery5 As Recordset = New ADODB.Recordset
            Dim doQuery7 As Recordset = New ADODB.Recordset
            Dim Str1 As String = ""
            Dim SNO As Integer
            Dim iLevel As Integer = 0
            ' The loop runs only when RecordCount is positive. An empty result, or a cursor that
            ' reports -1, goes straight to the trailing detail blocks.
            If doQuery3.RecordCount > 0 Then
                Do While Not doQuery3.EOF

                    ' Checked on every row. When reportAbort is True the method returns at once,
                    ' keeping the rows already added and leaving the progress bar visible. This
                    ' method sets reportAbort True when it finishes, so the caller must set it
                    ' False before each run or the first row ends the run.
                    If ReportOptions.reportAbort = True Then
                        Exit Sub
                    End If
                    ' Percent done from a 1-based counter: with 200 rows the first gives 0.5 and
                    ' the last 100. The Double is converted to the bar's Integer Value on
                    ' assignment.
                    PrgressBar.Value = (ProgressCounter / doQuery3.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    Str1 = ""
                    ' srno of the account's own line, used only in this row's Tag.
                    SNO = doQuery3.Fields("srno").Value
                    iLevel = 0
                    ' pname is NULL when the voucher has no other line on the needed side; the
                    ' Account cell then stays empty.
                    If Not IsDBNull(doQuery3.Fields("pname").Value) Then Str1 = doQuery3.Fields("pname").Value


                    ' Voucher boundary. The rows just written belong to PrevVchcode, so its detail
                    ' rows go in now, below them and above the first row of the new voucher. Each
                    ' block below is switched by its own filter and runs in a fixed order:
                    ' narrations, inventory, opening references, optional fields.
                    If PrevVchcode <> doQuery3.Fields("vchcode").Value And PrevVchcode <> -9999 Then
                        If ReportFilters(7) = "Y" Then
                            'Narrations
                            PrevNar1 = ""
                            PrevNar2 = ""
                            ' Both narrations come from the voucher header table. If several rows
                            ' match, the last non-NULL values win.
                            Str = "select narration1,narration2 from tran1 where  vchcode = " & PrevVchcode & " "

                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                If Not IsDBNull(doQuery5.Fields("narration1").Value) Then PrevNar1 = doQuery5.Fields("narration1").Value
                                If Not IsDBNull(doQuery5.Fields("narration2").Value) Then PrevNar2 = doQuery5.Fields("narration2").Value
                                doQuery5.MoveNext()
                            Loop
                            Myarr(0) = ""
                            Myarr(1) = ""
                            Myarr(2) = ""
                            Myarr(3) = ""
                            Myarr(4) = ""
                            Myarr(5) = ""
                            Myarr(6) = ""
                            Myarr(7) = ""
                            Myarr(8) = ""
                            Myarr(9) = ""
                            ' Len(Trim()) > 0 skips narrations that are empty or only spaces. Each
                            ' narration kept becomes its own blue row with text only in the
                            ' Account column.
                            If Len(Trim(PrevNar1)) > 0 Then
                                Myarr(3) = PrevNar1
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                            End If
                            If Len(Trim(PrevNar2)) > 0 Then
                                Myarr(3) = PrevNar2
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                            End If


                        End If


                        '-----------Inventory Details-----------
                        If ReportFilters(10) = "Y" Then
                            ' Item lines (trantype 1) and other lines (trantype 2) of the finished
                            ' voucher: all item lines first, each group in srno order.
                            Str = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                            Str = Str & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                            Str = Str & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                            Str = Str & " from tran2 where vchcode= " & PrevVchcode & "  and trantype in (1,2) order by trantype,srno"

                            ' doQuery5 is reassigned for every detail query, so each block reads
                            ' only its own recordset.
                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                ' PrevVch is reused as this line's display text and VchAmt as its
                                ' unit rate. Both reset per line, so a missing name or amount
                                ' never carries over from the line before.
                                PrevVch = ""
                                VchAmt = 0
                                TotQty = 0
                                If Not IsDBNull(doQuery5.Fields("ItemName").Value) Then PrevVch = doQuery5.Fields("ItemName").Value

                                ' Item line: the quantity is negated for voucher types 9, 10 and
                                ' 11 and kept as stored for every other type. Types 2, 3 and 4 are
                                ' tested explicitly but also keep it. A NULL v145 leaves the
                                ' quantity at 0.
                                If doQuery5.Fields("trantype").Value = 1 Then
                                    If Not IsDBNull(doQuery5.Fields("v145").Value) Then
                                        TotQty = doQuery5.Fields("v145").Value
                                        If doQuery5.Fields("vchtype").Value = 9 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If

                                        If doQuery5.Fields("vchtype").Value = 3 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If

                                        If doQuery5.Fields("vchtype").Value = 2 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 10 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 11 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 4 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If
                                    End If

                                    ' Text reads 'Item : qty @ rate = amount'. The rate is v151
                                    ' divided by the signed quantity, and stays 0 when the
                                    ' quantity is 0 or v151 is NULL, so there is no division by
                                    ' zero. Example: v145 = 5, type 3, v151 = 250 gives rate 50,
                                    ' the quantity printed through AmtDisplay at QtyDecimal
                                    ' places.
                                    PrevVch = PrevVch & " : " & AmtDisplay(TotQty, InventorySettings.QtyDecimal)
                                    If TotQty <> 0 AndAlso Not IsDBNull(doQuery5.Fields("v151").Value) Then
                                        VchAmt = CDbl(doQuery5.Fields("v151").Value) / TotQty
                                    End If
                                    PrevVch = PrevVch & " @ " & FormatAmount(VchAmt, 2)
                                    If Not IsDBNull(doQuery5.Fields("v151").Value) Then
                                        PrevVch = PrevVch & " = " & FormatAmount(doQuery5.Fields("v151").Value, 2)
                                    End If
                                ElseIf doQuery5.Fields("trantype").Value = 2 Then
                                    If doQuery5.Fields("v7").Value = 0 Then
                                        PrevVch = PrevVch & " " & FormatAmount(doQuery5.Fields("v1").Value + doQuery5.Fields("v2").Value, 2)

                                    ElseIf doQuery5.Fields("v7").Value <> 0 Then
                                        If Not IsDBNull(doQuery5.Fields("v7").Value) Then
                                            PrevVch = PrevVch & " @ " & FormatAmount(doQuery5.Fields("v7").Value, 2)
                                        End If
                                        If Not IsDBNull(doQuery5.Fields("v3").Value) Then
                                            If doQuery5.Fields("v3").Value < 0 Then
                                                PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value * (-1), 2)
                                            Else
                                                PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value, 2)
                                            End If
                                        End If
                                    End If
                                End If
                                ' Each inventory line becomes its own chocolate row, with text
                                ' only in the Account column.
                                Myarr(3) = PrevVch
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Chocolate
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()
                            Loop
                            ' Totals come from quantity and amount summed per voucher type over
                            ' the voucher's item lines, with the same sign rule as the item rows.
                            ' For example, lines of 5 and 3 under type 10 total -8.
                            Myarr(0) = ""
                            Myarr(1) = ""
                            Myarr(2) = ""
                            Myarr(3) = ""
                            Myarr(4) = ""
                            Myarr(5) = ""
                            Myarr(6) = ""
                            Myarr(7) = ""
                            Myarr(8) = ""
                            Myarr(9) = ""
                            Str = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & PrevVchcode & "  and trantype in (1)  group by vchcode,vchtype "

                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                TotQty = 0
                                If Not IsDBNull(doQuery5.Fields("totalqty").Value) Then
                                    TotQty = doQuery5.Fields("totalqty").Value
                                    If doQuery5.Fields("vchtype").Value = 9 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If

                                    If doQuery5.Fields("vchtype").Value = 3 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If

                                    If doQuery5.Fields("vchtype").Value = 2 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 10 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 11 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 4 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If
                                End If
                                ' The totals row formats its amount at the currency's decimal
                                ' places.
                                Myarr(3) = "**** Total Qty = " & AmtDisplay(TotQty, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Chocolate
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()
                            Loop

                        End If

                        '-------------'Opening Consignee Details 

                        If ReportFilters(11) = "Y" Then

                            ' Opening reference entries stored for this voucher and the selected
                            ' account only. dc = 1 shows the stored amount with Dr.; any other dc
                            ' negates it and shows Cr., so -750 displays as 750 Cr.
                            Str = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & PrevVchcode & " and mastercode=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                Str = ""
                                ' Builds 'method : refno Amt. amount Dr./Cr.  Due Date : date ; ',
                                ' leaving out any part whose field is NULL. The due date uses the
                                ' same company date setting as the ledger rows.
                                If Not IsDBNull(doQuery5.Fields("method").Value) Then Str = Str & doQuery5.Fields("method").Value & " : "
                                If Not IsDBNull(doQuery5.Fields("refno").Value) Then Str = Str & doQuery5.Fields("refno").Value & " Amt. "
                                If doQuery5.Fields("dc").Value = 1 Then
                                    If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                Else
                                    If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                End If
                                If Not IsDBNull(doQuery5.Fields("duedate").Value) Then
                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        Str = Str & " Due Date : " & BritishDatedisplay(CDate(doQuery5.Fields("duedate").Value)) & " ; "
                                    Else
                                        Str = Str & " Due Date : " & Format(doQuery5.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                    End If
                                End If
                                Myarr(3) = Str
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()

                            Loop

                        End If
                        If ReportFilters(9) = "Y" Then
                            ' Captions of the optional fields defined for the voucher's series
                            ' (tran1.seriescode). Each caption's srno names a vchotherinfo column
                            ' 'op' plus that number, so srno 3 reads op3. Each value found for the
                            ' voucher becomes a chocolate 'caption : value' row.
                            Str = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & PrevVchcode & " )"
                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Dim StrName As String = "aaaaaaaaaa"
                            Dim Str4 As String
                            Dim doQuery6 As Recordset
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                StrName = "op" & doQuery5.Fields("srno").Value
                                Str4 = "select " & StrName & " as opt from  vchotherinfo  where  vchcode=" & PrevVchcode & "  "

                                doQuery6 = New ADODB.Recordset
                                doQuery6 = QueryExecutor.RunSqlQueryReturn(Str4, 1)
                                Do While Not doQuery6.EOF
                                    Myarr(3) = doQuery5.Fields("caption").Value & " : " & doQuery6.Fields("opt").Value
                                    l = New ListViewItem(Myarr)
                                    l.ForeColor = Color.Chocolate
                                    MastList.Items.Add(l)
                                    doQuery6.MoveNext()
                                Loop


                                doQuery5.MoveNext()
                            Loop

                        End If
                    End If



                    ' Stored after the boundary test so the next row can detect a voucher change.
                    ' It is set even when the row below is skipped for a zero amount, so that
                    ' voucher's detail rows still appear later.
                    PrevVchcode = doQuery3.Fields("vchcode").Value
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""


                    ' The amount goes through FormatAmount at the currency's decimal places and is
                    ' assigned back to a Double, and only a non-zero result produces a row. A
                    ' skipped line adds nothing to the totals, the running balance or the closing
                    ' label.
                    VchAmt = 0
                    If Not IsDBNull(doQuery3.Fields("Vchamt").Value) Then
                        VchAmt = FormatAmount(doQuery3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If VchAmt <> 0 Then
                        ' A NULL date leaves the Date cell blank, but the row is still added.
                        If Not IsDBNull(doQuery3.Fields("dated").Value) Then
                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                Myarr(0) = BritishDatedisplay(CDate(doQuery3.Fields("dated").Value))
                            Else
                                Myarr(0) = Format(doQuery3.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                        End If
                        ' The type caption and voucher number are optional; the number is trimmed
                        ' of padding spaces.
                        If Not IsDBNull(doQuery3.Fields("vchtypename").Value) Then Myarr(1) = doQuery3.Fields("vchtypename").Value
                        If Not IsDBNull(doQuery3.Fields("vchno").Value) Then Myarr(2) = Trim(doQuery3.Fields("vchno").Value)
                        If Not IsDBNull(Str1) Then Myarr(3) = Str1
                        If Not IsDBNull(doQuery3.Fields("Vchamt").Value) Then
                            ' A negative amount goes to Debit as its absolute value and a positive
                            ' one to Credit. Totals in Throw_Total_Footer are kept as formatted
                            ' strings: a blank slot is seeded with 0, then the slot is parsed,
                            ' added to and formatted again on each row.
                            If doQuery3.Fields("Vchamt").Value < 0 Then
                                Myarr(4) = FormatAmount(doQuery3.Fields("Vchamt").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(doQuery3.Fields("Vchamt").Value * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                                Myarr(5) = " "
                            Else
                                Myarr(4) = " "
                                Myarr(5) = FormatAmount(doQuery3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(doQuery3.Fields("Vchamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            ' Signed add. An opening of -300 (300 Dr.) plus a credit of +500 gives
                            ' 200, shown as 200 Cr.
                            RunningBal = RunningBal + CDbl(doQuery3.Fields("Vchamt").Value)
                        End If
                        ' The closing label is rewritten on every ledger row, so after the loop it
                        ' shows the balance of the last row added.
                        If RunningBal < 0 Then
                            Myarr(6) = FormatAmount(RunningBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            Lbl_Footer4.Text = "Closing Amt. : " & Myarr(6)
                        Else
                            Myarr(6) = FormatAmount(RunningBal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            Lbl_Footer4.Text = "Closing Amt. : " & Myarr(6)
                        End If
                        ' Next free slot after the Balance column. It moves past Reconcile and
                        ' Remark only when those columns exist, so the short narration always
                        ' lands under its own header.
                        Dim BankRecoignMyarr As Integer = 7
                        If ReportFilters(15) = "Y" Then
                            ' vv22 = -1 shows Yes; any other value, or NULL, shows No. The slot
                            ' still advances past Remark when tt22 is NULL, so the narration never
                            ' slides into the Remark column.
                            If Not IsDBNull(doQuery3.Fields("vv22").Value) Then
                                If doQuery3.Fields("vv22").Value = -1 Then
                                    Myarr(BankRecoignMyarr) = "Yes"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                Else
                                    Myarr(BankRecoignMyarr) = "No"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                End If
                            Else
                                Myarr(BankRecoignMyarr) = "No"
                                BankRecoignMyarr = BankRecoignMyarr + 1
                            End If
                            If Not IsDBNull(doQuery3.Fields("tt22").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("tt22").Value
                            BankRecoignMyarr = BankRecoignMyarr + 1
                        End If
                        ' The short narration comes from the same line as the account name: the
                        ' positive-side line's T1 for a negative amount, the negative-side line's
                        ' otherwise.
                        If ReportFilters(8) = "Y" Then
                            If doQuery3.Fields("Vchamt").Value < 0 Then
                                If Not IsDBNull(doQuery3.Fields("draNarr").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("draNarr").Value
                            ElseIf Not IsDBNull(doQuery3.Fields("CraNarr").Value) Then
                                Myarr(BankRecoignMyarr) = doQuery3.Fields("CraNarr").Value
                            End If
                        End If


                        l = New ListViewItem(Myarr)
                        ' Tag format is 'vchcode;seriescode;vchtype;srno;', for example
                        ' '1021;5;3;2;'. Only ledger rows get a Tag; narration, inventory,
                        ' reference and optional-field rows have none.
                        l.Tag = doQuery3.Fields("Vchcode").Value & ";" & doQuery3.Fields("seriescode").Value & ";" & doQuery3.Fields("vchtype").Value & ";" & SNO & ";"

                        MastList.Items.Add(l)
                    End If

                    doQuery3.MoveNext()
                Loop

            End If

            ' The boundary test fires only when a new voucher starts, so the last voucher's
            ' details are added here after the loop. With no rows read, PrevVchcode is still -9999
            ' and these queries use that code.
            If ReportFilters(7) = "Y" Then
                'Narrations
                PrevNar1 = ""
                PrevNar2 = ""
                Str = "select narration1,narration2 from tran1 where  vchcode = " & PrevVchcode & " "

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    If Not IsDBNull(doQuery5.Fields("narration1").Value) Then PrevNar1 = doQuery5.Fields("narration1").Value
                    If Not IsDBNull(doQuery5.Fields("narration2").Value) Then PrevNar2 = doQuery5.Fields("narration2").Value
                    doQuery5.MoveNext()
                Loop
                Myarr(0) = ""
                Myarr(1) = ""
                Myarr(2) = ""
                Myarr(3) = ""
                Myarr(4) = ""
                Myarr(5) = ""
                Myarr(6) = ""
                Myarr(7) = ""
                Myarr(8) = ""
                Myarr(9) = ""
                If Len(Trim(PrevNar1)) > 0 Then
                    Myarr(3) = PrevNar1
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                End If
                If Len(Trim(PrevNar2)) > 0 Then
                    Myarr(3) = PrevNar2
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                End If


            End If


            '-----------Inventory Details-----------
            If ReportFilters(10) = "Y" Then
                ' Inventory listing for the last voucher, built the same way as inside the loop.
                Str = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                Str = Str & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                Str = Str & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                Str = Str & " from tran2 where vchcode= " & PrevVchcode & "  and trantype in (1,2) order by trantype,srno"

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    PrevVch = ""
                    VchAmt = 0
                    TotQty = 0
                    If Not IsDBNull(doQuery5.Fields("ItemName").Value) Then PrevVch = doQuery5.Fields("ItemName").Value

                    If doQuery5.Fields("trantype").Value = 1 Then
                        If Not IsDBNull(doQuery5.Fields("v145").Value) Then
                            TotQty = doQuery5.Fields("v145").Value
                            If doQuery5.Fields("vchtype").Value = 9 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If

                            If doQuery5.Fields("vchtype").Value = 3 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If

                            If doQuery5.Fields("vchtype").Value = 2 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If
                            If doQuery5.Fields("vchtype").Value = 10 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If
                            If doQuery5.Fields("vchtype").Value = 11 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If
                            If doQuery5.Fields("vchtype").Value = 4 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If
                        End If

                        PrevVch = PrevVch & " : " & AmtDisplay(TotQty, InventorySettings.QtyDecimal)
                        ' A NULL v145 keeps the quantity and rate at 0, but a non-NULL v151 is
                        ' still shown after '='.
                        If TotQty <> 0 AndAlso Not IsDBNull(doQuery5.Fields("v151").Value) Then
                            VchAmt = CDbl(doQuery5.Fields("v151").Value) / TotQty
                        End If
                        PrevVch = PrevVch & " @ " & FormatAmount(VchAmt, 2)
                        If Not IsDBNull(doQuery5.Fields("v151").Value) Then
                            PrevVch = PrevVch & " = " & FormatAmount(doQuery5.Fields("v151").Value, 2)
                        End If
                    ElseIf doQuery5.Fields("trantype").Value = 2 Then
                        If doQuery5.Fields("v7").Value = 0 Then
                            PrevVch = PrevVch & " " & FormatAmount(doQuery5.Fields("v1").Value + doQuery5.Fields("v2").Value, 2)

                        ElseIf doQuery5.Fields("v7").Value <> 0 Then
                            If Not IsDBNull(doQuery5.Fields("v7").Value) Then
                                PrevVch = PrevVch & " @ " & FormatAmount(doQuery5.Fields("v7").Value, 2)
                            End If
                            If Not IsDBNull(doQuery5.Fields("v3").Value) Then
                                If doQuery5.Fields("v3").Value < 0 Then
                                    PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value * (-1), 2)
                                Else
                                    PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value, 2)
                                End If
                            End If
                        End If
                    End If
                    Myarr(3) = PrevVch
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Chocolate
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()
                Loop
                Myarr(0) = ""
                Myarr(1) = ""
                Myarr(2) = ""
                Myarr(3) = ""
                Myarr(4) = ""
                Myarr(5) = ""
                Myarr(6) = ""
                Myarr(7) = ""
                Myarr(8) = ""
                Myarr(9) = ""
                ' Total quantity row for the last voucher: one row for each voucher type found
                ' among its item lines.
                Str = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & PrevVchcode & "  and trantype in (1)  group by vchcode,vchtype "

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    TotQty = 0
                    If Not IsDBNull(doQuery5.Fields("totalqty").Value) Then
                        TotQty = doQuery5.Fields("totalqty").Value
                        If doQuery5.Fields("vchtype").Value = 9 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If

                        If doQuery5.Fields("vchtype").Value = 3 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If

                        If doQuery5.Fields("vchtype").Value = 2 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If
                        If doQuery5.Fields("vchtype").Value = 10 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If
                        If doQuery5.Fields("vchtype").Value = 11 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If
                        If doQuery5.Fields("vchtype").Value = 4 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If
                    End If
                    Myarr(3) = "**** Total Qty = " & AmtDisplay(TotQty, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Chocolate
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()
                Loop

            End If

            '-------------'Opening Consignee Details 

            If ReportFilters(11) = "Y" Then

                ' Opening reference rows for the last voucher, again limited to the selected
                ' account's code.
                Str = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & PrevVchcode & " and mastercode=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    Str = ""
                    If Not IsDBNull(doQuery5.Fields("method").Value) Then Str = Str & doQuery5.Fields("method").Value & " : "
                    If Not IsDBNull(doQuery5.Fields("refno").Value) Then Str = Str & doQuery5.Fields("refno").Value & " Amt. "
                    If doQuery5.Fields("dc").Value = 1 Then
                        If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                    Else
                        If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                    End If
                    If Not IsDBNull(doQuery5.Fields("duedate").Value) Then
                        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                            Str = Str & " Due Date : " & BritishDatedisplay(CDate(doQuery5.Fields("duedate").Value)) & " ; "
                        Else
                            Str = Str & " Due Date : " & Format(doQuery5.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                        End If
                    End If
                    Myarr(3) = Str
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()

                Loop

            End If
            ' Optional voucher fields for the last voucher. A caption whose vchotherinfo query
            ' returns no row adds nothing.
            If ReportFilters(9) = "Y" Then
                Str = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & PrevVchcode & " )"
                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Dim StrName As String = "aaaaaaaaaa"
                Dim Str4 As String
                Dim doQuery6 As Recordset
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    StrName = "op" & doQuery5.Fields("srno").Value
                    Str4 = "select " & StrName & " as opt from  vchotherinfo  where  vchcode=" & PrevVchcode & "  "

                    doQuery6 = New ADODB.Recordset
                    doQuery6 = QueryExecutor.RunSqlQueryReturn(Str4, 1)
                    Do While Not doQuery6.EOF
                        Myarr(3) = doQuery5.Fields("caption").Value & " : " & doQuery6.Fields("opt").Value
                        l = New ListViewItem(Myarr)
                        l.ForeColor = Color.Chocolate
                        MastList.Items.Add(l)
                        doQuery6.MoveNext()
                    Loop


                    doQuery5.MoveNext()
                Loop

            End If

        ElseIf ReportFilters(6) = "Full Voucher Details" Then
            ' Full Voucher Details layout: every trantype 0 line of every voucher in which the
            ' selected account appears, so whole vouchers are listed. The vchcode subquery has no
            ' date limit; the date, branch, PDC and type filters apply to the lines that are
            ' listed.
            Str = " select dated,SeriesCode,vchno,t1,v22,t22,vchcode,vchtype,mastercode1,srno,v3,v8,"
            Str = Str & " (select top 1 printname from master1 where mastertype=21 and code<5000 and v1=tran2.vchtype) as vchtypename,"
            ' partyname is each line's own account, read from the master1 column named by filter
            ' 5.
            Str = Str & " (select top 1 " & ReportFilters(5) & " from master1 where code=tran2.mastercode1) as partyname,"
            ' dramount, Cramount and Clamount sum v6, v7 and v8 over the selected account's
            ' trantype 0 lines in the same voucher. A voucher that posts the account twice
            ' therefore shows both lines added together, counted once. These subqueries carry no
            ' date or type filter.
            Str = Str & " (select sum(t1.v6) from tran2 as t1  where t1.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as dramount,"
            Str = Str & " (select sum(t1.v7) from tran2 as t1  where t1.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as Cramount,"
            Str = Str & " (select sum(t1.v8) from tran2 as t1  where t1.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and t1.vchcode=tran2.vchcode and t1.trantype=0) as Clamount"
            Str = Str & " from tran2 where vchcode in (select t.vchcode from tran2 as t where t.mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ") and trantype=0 " & DateCndn2
            Str = Str & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            Str = Str & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
            If ReportFilters(13) = "N" Then
                Str = Str & "  and  ( t3 not like  'PDC'  or t3 is null )   "
            End If
            Str = Str & " " & Str2
            ' This layout orders by date, voucher number and vchcode, so rows of two vouchers
            ' with the same date and number stay apart and each voucher's rows are adjacent.
            Str = Str & " order by dated,vchno,vchcode "
            ' The loop writes the first line of each voucher as the row carrying amounts and
            ' balance. Every further line of that voucher becomes a continuation row with blank
            ' date, type, number and amounts.
            doQuery3 = QueryExecutor.RunSqlQueryReturn(Str, 1)
            ' Starts at -9999 so the first line counts as a new voucher without emitting details
            ' for a previous one.
            Dim PrevVchcode As Long = -9999
            Dim PrevVch As String = ""
            Dim PrevNar1 As String = ""
            Dim PrevNar2 As String = ""
            Dim VchAmt As Double = 0
            Dim TotQty As Double = 0
            Dim doQuery5 As Recordset = New ADODB.Recordset
            ' Same RecordCount gate as the Single Account layout; an empty result goes straight to
            ' the trailing blocks.
            If doQuery3.RecordCount > 0 Then
                Do While Not doQuery3.EOF

                    ' Abort check on each line; partial output stays in the list, as in the other
                    ' layout.
                    If ReportOptions.reportAbort = True Then
                        Exit Sub
                    End If
                    ' Progress here counts voucher lines, not vouchers.
                    PrgressBar.Value = (ProgressCounter / doQuery3.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1

                    ' Voucher boundary: detail blocks for the voucher that just ended, in the same
                    ' order and with the same filters as the Single Account layout.
                    If PrevVchcode <> doQuery3.Fields("vchcode").Value And PrevVchcode <> -9999 Then
                        If ReportFilters(7) = "Y" Then
                            'Narrations
                            PrevNar1 = ""
                            PrevNar2 = ""
                            ' Narrations of the finished voucher; blank ones add no row.
                            Str = "select narration1,narration2 from tran1 where  vchcode = " & PrevVchcode & " "

                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                If Not IsDBNull(doQuery5.Fields("narration1").Value) Then PrevNar1 = doQuery5.Fields("narration1").Value
                                If Not IsDBNull(doQuery5.Fields("narration2").Value) Then PrevNar2 = doQuery5.Fields("narration2").Value
                                doQuery5.MoveNext()
                            Loop
                            Myarr(0) = ""
                            Myarr(1) = ""
                            Myarr(2) = ""
                            Myarr(3) = ""
                            Myarr(4) = ""
                            Myarr(5) = ""
                            Myarr(6) = ""
                            Myarr(7) = ""
                            Myarr(8) = ""
                            Myarr(9) = ""
                            If Len(Trim(PrevNar1)) > 0 Then
                                Myarr(3) = PrevNar1
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                            End If
                            If Len(Trim(PrevNar2)) > 0 Then
                                Myarr(3) = PrevNar2
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                            End If


                        End If


                        '-----------Inventory Details-----------
                        If ReportFilters(10) = "Y" Then
                            ' Item and other lines of the finished voucher, item lines first.
                            Str = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                            Str = Str & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                            Str = Str & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                            Str = Str & " from tran2 where vchcode= " & PrevVchcode & "  and trantype in (1,2) order by trantype,srno"

                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                PrevVch = ""
                                VchAmt = 0
                                TotQty = 0
                                If Not IsDBNull(doQuery5.Fields("ItemName").Value) Then PrevVch = doQuery5.Fields("ItemName").Value

                                If doQuery5.Fields("trantype").Value = 1 Then
                                    If Not IsDBNull(doQuery5.Fields("v145").Value) Then
                                        TotQty = doQuery5.Fields("v145").Value
                                        If doQuery5.Fields("vchtype").Value = 9 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If

                                        If doQuery5.Fields("vchtype").Value = 3 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If

                                        If doQuery5.Fields("vchtype").Value = 2 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 10 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 11 Then
                                            TotQty = doQuery5.Fields("v145").Value * (-1)
                                        End If
                                        If doQuery5.Fields("vchtype").Value = 4 Then
                                            TotQty = doQuery5.Fields("v145").Value
                                        End If
                                    End If

                                    ' The quantity shown is the signed value after the type rule,
                                    ' so a type 9 line with v145 = -4 shows 4 and a rate of v151 /
                                    ' 4.
                                    PrevVch = PrevVch & " : " & AmtDisplay(TotQty, InventorySettings.QtyDecimal)
                                    If TotQty <> 0 AndAlso Not IsDBNull(doQuery5.Fields("v151").Value) Then
                                        VchAmt = CDbl(doQuery5.Fields("v151").Value) / TotQty
                                    End If
                                    PrevVch = PrevVch & " @ " & FormatAmount(VchAmt, 2)
                                    If Not IsDBNull(doQuery5.Fields("v151").Value) Then
                                        PrevVch = PrevVch & " = " & FormatAmount(doQuery5.Fields("v151").Value, 2)
                                    End If
                                ElseIf doQuery5.Fields("trantype").Value = 2 Then
                                    If doQuery5.Fields("v7").Value = 0 Then
                                        PrevVch = PrevVch & " " & FormatAmount(doQuery5.Fields("v1").Value + doQuery5.Fields("v2").Value, 2)

                                    ElseIf doQuery5.Fields("v7").Value <> 0 Then
                                        If Not IsDBNull(doQuery5.Fields("v7").Value) Then
                                            PrevVch = PrevVch & " @ " & FormatAmount(doQuery5.Fields("v7").Value, 2)
                                        End If
                                        If Not IsDBNull(doQuery5.Fields("v3").Value) Then
                                            If doQuery5.Fields("v3").Value < 0 Then
                                                PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value * (-1), 2)
                                            Else
                                                PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value, 2)
                                            End If
                                        End If
                                    End If
                                End If
                                Myarr(3) = PrevVch
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Chocolate
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()
                            Loop
                            Myarr(0) = ""
                            Myarr(1) = ""
                            Myarr(2) = ""
                            Myarr(3) = ""
                            Myarr(4) = ""
                            Myarr(5) = ""
                            Myarr(6) = ""
                            Myarr(7) = ""
                            Myarr(8) = ""
                            Myarr(9) = ""
                            ' Grouped per vchtype. Because vchcode is fixed, each distinct type on
                            ' the voucher's item lines gives one totals row.
                            Str = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & PrevVchcode & "  and trantype in (1)  group by vchcode,vchtype "

                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                TotQty = 0
                                If Not IsDBNull(doQuery5.Fields("totalqty").Value) Then
                                    TotQty = doQuery5.Fields("totalqty").Value
                                    If doQuery5.Fields("vchtype").Value = 9 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If

                                    If doQuery5.Fields("vchtype").Value = 3 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If

                                    If doQuery5.Fields("vchtype").Value = 2 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 10 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 11 Then
                                        TotQty = doQuery5.Fields("totalqty").Value * (-1)
                                    End If
                                    If doQuery5.Fields("vchtype").Value = 4 Then
                                        TotQty = doQuery5.Fields("totalqty").Value
                                    End If
                                End If
                                Myarr(3) = "**** Total Qty = " & AmtDisplay(TotQty, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Chocolate
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()
                            Loop

                        End If


                        '-------------'Opening Consignee Details 

                        If ReportFilters(11) = "Y" Then

                            ' Opening references of the finished voucher that belong to the
                            ' selected account.
                            Str = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & PrevVchcode & " and mastercode=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                Str = ""
                                If Not IsDBNull(doQuery5.Fields("method").Value) Then Str = Str & doQuery5.Fields("method").Value & " : "
                                If Not IsDBNull(doQuery5.Fields("refno").Value) Then Str = Str & doQuery5.Fields("refno").Value & " Amt. "
                                ' dc sets the side: 1 is Dr. with the stored amount, any other
                                ' value is Cr. with the sign flipped.
                                If doQuery5.Fields("dc").Value = 1 Then
                                    If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                Else
                                    If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                End If
                                If Not IsDBNull(doQuery5.Fields("duedate").Value) Then
                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        Str = Str & " Due Date : " & BritishDatedisplay(CDate(doQuery5.Fields("duedate").Value)) & " ; "
                                    Else
                                        Str = Str & " Due Date : " & Format(doQuery5.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                    End If
                                End If
                                Myarr(3) = Str
                                l = New ListViewItem(Myarr)
                                l.ForeColor = Color.Blue
                                MastList.Items.Add(l)
                                doQuery5.MoveNext()

                            Loop

                        End If
                        If ReportFilters(9) = "Y" Then
                            ' The value query is rebuilt for each caption because the column name
                            ' changes with srno.
                            Str = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & PrevVchcode & " )"
                            doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            Dim StrName As String = "aaaaaaaaaa"
                            Dim Str4 As String
                            Dim doQuery6 As Recordset
                            Do While Not doQuery5.EOF
                                Myarr(0) = ""
                                Myarr(1) = ""
                                Myarr(2) = ""
                                Myarr(3) = ""
                                Myarr(4) = ""
                                Myarr(5) = ""
                                Myarr(6) = ""
                                Myarr(7) = ""
                                Myarr(8) = ""
                                Myarr(9) = ""
                                StrName = "op" & doQuery5.Fields("srno").Value
                                Str4 = "select " & StrName & " as opt from  vchotherinfo  where  vchcode=" & PrevVchcode & "  "

                                doQuery6 = New ADODB.Recordset
                                doQuery6 = QueryExecutor.RunSqlQueryReturn(Str4, 1)
                                ' Each vchotherinfo row of the voucher adds one 'caption : value'
                                ' row.
                                Do While Not doQuery6.EOF
                                    Myarr(3) = doQuery5.Fields("caption").Value & " : " & doQuery6.Fields("opt").Value
                                    l = New ListViewItem(Myarr)
                                    l.ForeColor = Color.Chocolate
                                    MastList.Items.Add(l)
                                    doQuery6.MoveNext()
                                Loop


                                doQuery5.MoveNext()
                            Loop

                        End If
                    End If


                    ' Fresh buffer for this line; Str is reused to build the Account text.
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    Str = ""
                    ' First line of a voucher, while PrevVchcode still holds the previous voucher.
                    ' This row carries the voucher's date, type, number, amounts and balance.
                    ' Later lines of the same voucher go to the Else branch.
                    If PrevVchcode <> doQuery3.Fields("vchcode").Value Then
                        If Not IsDBNull(doQuery3.Fields("dated").Value) Then
                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                Myarr(0) = BritishDatedisplay(CDate(doQuery3.Fields("dated").Value))
                            Else
                                Myarr(0) = Format(doQuery3.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                        End If
                        ' The Type cell here comes from MasterData.Vchtype2ShortName, not from the
                        ' master1 caption used in the Single Account layout.
                        If Not IsDBNull(doQuery3.Fields("vchtype").Value) Then Myarr(1) = MasterData.Vchtype2ShortName(CLng(doQuery3.Fields("vchtype").Value))
                        If Not IsDBNull(doQuery3.Fields("vchno").Value) Then Myarr(2) = Trim(doQuery3.Fields("vchno").Value)
                        ' The Account cell is 'party : amount Dr./Cr.' for this line's own
                        ' account, with a negative v8 shown as a positive Dr. figure. For example,
                        ' v8 = -1000 gives the name, ' : ', 1000 formatted to two places and '
                        ' Dr.'.
                        If Not IsDBNull(doQuery3.Fields("partyname").Value) Then Str = doQuery3.Fields("partyname").Value
                        If doQuery3.Fields("v8").Value < 0 Then
                            Str = Str & " : " & FormatAmount(doQuery3.Fields("v8").Value * (-1), 2) & " Dr."
                        Else
                            Str = Str & " : " & FormatAmount(doQuery3.Fields("v8").Value, 2) & " Cr."
                        End If
                        Myarr(3) = Str
                        ' Debit and Credit cells show the selected account's summed v6 and v7 for
                        ' the whole voucher, not this line's values. They are added to the footer
                        ' totals by the same blank-seeded string method as the other layout.
                        If Not IsDBNull(doQuery3.Fields("dramount").Value) Then
                            Myarr(4) = FormatAmount(doQuery3.Fields("dramount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            ' The footer debit total grows once per voucher. A blank slot becomes
                            ' 0, then 0 + 1000 for a voucher whose dramount is 1000.
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(doQuery3.Fields("dramount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If Not IsDBNull(doQuery3.Fields("Cramount").Value) Then
                            Myarr(5) = FormatAmount(doQuery3.Fields("Cramount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(doQuery3.Fields("Cramount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        ' The balance moves by the account's net v8 for the voucher, once per
                        ' voucher. Example: opening 0 and account lines summing -1000 give 1000
                        ' Dr. on that voucher's first row.
                        If Not IsDBNull(doQuery3.Fields("Clamount").Value) Then
                            RunningBal = RunningBal + CDbl(doQuery3.Fields("Clamount").Value)
                        End If
                        ' The balance cell and closing label change only on a voucher's first
                        ' line, so the label ends on the last voucher's balance.
                        If RunningBal < 0 Then
                            Myarr(6) = FormatAmount(RunningBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            Lbl_Footer4.Text = "Closing Amt. : " & FormatAmount(RunningBal * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            Myarr(6) = FormatAmount(RunningBal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            Lbl_Footer4.Text = "Closing Amt. : " & FormatAmount(RunningBal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If
                        ' Reconcile, remark and short narration come from this line's own v22, t22
                        ' and t1; the slot counter works as in the Single Account layout.
                        Dim BankRecoignMyarr As Integer = 7
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(doQuery3.Fields("v22").Value) Then
                                If doQuery3.Fields("v22").Value = -1 Then
                                    Myarr(BankRecoignMyarr) = "Yes"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                Else
                                    Myarr(BankRecoignMyarr) = "No"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                End If
                            Else
                                Myarr(BankRecoignMyarr) = "No"
                                BankRecoignMyarr = BankRecoignMyarr + 1
                            End If
                            If Not IsDBNull(doQuery3.Fields("t22").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("t22").Value
                            BankRecoignMyarr = BankRecoignMyarr + 1
                        End If
                        ' The short narration here is this line's own T1, not a counter line's.
                        If ReportFilters(8) = "Y" Then
                            If Not IsDBNull(doQuery3.Fields("t1").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("t1").Value
                        End If
                    Else
                        ' Continuation line of the same voucher. Only the Account text and the
                        ' optional columns are filled; the amount and balance cells stay blank, so
                        ' totals and balance count each voucher once.
                        Myarr(0) = ""
                        Myarr(1) = ""
                        Myarr(2) = ""
                        If Not IsDBNull(doQuery3.Fields("partyname").Value) Then Str = doQuery3.Fields("partyname").Value
                        If doQuery3.Fields("v8").Value < 0 Then
                            ' Continuation lines format the line amount at the currency's decimal
                            ' places.
                            Str = Str & " : " & FormatAmount(doQuery3.Fields("v8").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            Str = Str & " : " & FormatAmount(doQuery3.Fields("v8").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If
                        Myarr(3) = Str
                        Myarr(4) = ""
                        Myarr(5) = ""
                        Myarr(6) = ""
                        Dim BankRecoignMyarr As Integer = 7
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(doQuery3.Fields("v22").Value) Then
                                If doQuery3.Fields("v22").Value = -1 Then
                                    Myarr(BankRecoignMyarr) = "Yes"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                Else
                                    Myarr(BankRecoignMyarr) = "No"
                                    BankRecoignMyarr = BankRecoignMyarr + 1
                                End If
                            Else
                                Myarr(BankRecoignMyarr) = "No"
                                BankRecoignMyarr = BankRecoignMyarr + 1
                            End If
                            If Not IsDBNull(doQuery3.Fields("t22").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("t22").Value
                            BankRecoignMyarr = BankRecoignMyarr + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            If Not IsDBNull(doQuery3.Fields("t1").Value) Then Myarr(BankRecoignMyarr) = doQuery3.Fields("t1").Value
                        End If


                    End If
                    ' Set after both branches, so the next line is compared against this voucher.
                    PrevVchcode = doQuery3.Fields("vchcode").Value

                    l = New ListViewItem(Myarr)
                    ' In this layout every line gets a Tag, continuation lines included, each
                    ' carrying its own srno.
                    l.Tag = doQuery3.Fields("Vchcode").Value & ";" & doQuery3.Fields("seriescode").Value & ";" & doQuery3.Fields("vchtype").Value & ";" & doQuery3.Fields("srno").Value & ";"
                    MastList.Items.Add(l)
                    doQuery3.MoveNext()
                Loop

            End If

            ' After the loop: details of the last voucher, which no later boundary triggers; -9999
            ' is used when no line was read.
            If ReportFilters(7) = "Y" Then
                'Narrations
                PrevNar1 = ""
                PrevNar2 = ""
                Str = "select narration1,narration2 from tran1 where  vchcode = " & PrevVchcode & " "

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                ' The last non-NULL narration values found in tran1 for that voucher are kept.
                Do While Not doQuery5.EOF
                    If Not IsDBNull(doQuery5.Fields("narration1").Value) Then PrevNar1 = doQuery5.Fields("narration1").Value
                    If Not IsDBNull(doQuery5.Fields("narration2").Value) Then PrevNar2 = doQuery5.Fields("narration2").Value
                    doQuery5.MoveNext()
                Loop
                Myarr(0) = ""
                Myarr(1) = ""
                Myarr(2) = ""
                Myarr(3) = ""
                Myarr(4) = ""
                Myarr(5) = ""
                Myarr(6) = ""
                Myarr(7) = ""
                Myarr(8) = ""
                Myarr(9) = ""
                If Len(Trim(PrevNar1)) > 0 Then
                    Myarr(3) = PrevNar1
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                End If
                If Len(Trim(PrevNar2)) > 0 Then
                    Myarr(3) = PrevNar2
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                End If


            End If


            '-----------Inventory Details-----------
            If ReportFilters(10) = "Y" Then
                ' Inventory lines of the last voucher in this layout.
                Str = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                Str = Str & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                Str = Str & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                Str = Str & " from tran2 where vchcode= " & PrevVchcode & "  and trantype in (1,2) order by trantype,srno"

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    PrevVch = ""
                    VchAmt = 0
                    TotQty = 0
                    If Not IsDBNull(doQuery5.Fields("ItemName").Value) Then PrevVch = doQuery5.Fields("ItemName").Value

                    If doQuery5.Fields("trantype").Value = 1 Then
                        If Not IsDBNull(doQuery5.Fields("v145").Value) Then
                            TotQty = doQuery5.Fields("v145").Value
                            If doQuery5.Fields("vchtype").Value = 9 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If

                            If doQuery5.Fields("vchtype").Value = 3 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If

                            If doQuery5.Fields("vchtype").Value = 2 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If
                            If doQuery5.Fields("vchtype").Value = 10 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If
                            If doQuery5.Fields("vchtype").Value = 11 Then
                                TotQty = doQuery5.Fields("v145").Value * (-1)
                            End If
                            If doQuery5.Fields("vchtype").Value = 4 Then
                                TotQty = doQuery5.Fields("v145").Value
                            End If
                        End If

                        PrevVch = PrevVch & " : " & AmtDisplay(TotQty, InventorySettings.QtyDecimal)
                        ' A zero quantity leaves the rate at 0 instead of dividing.
                        If TotQty <> 0 AndAlso Not IsDBNull(doQuery5.Fields("v151").Value) Then
                            VchAmt = CDbl(doQuery5.Fields("v151").Value) / TotQty
                        End If
                        PrevVch = PrevVch & " @ " & FormatAmount(VchAmt, 2)
                        If Not IsDBNull(doQuery5.Fields("v151").Value) Then
                            PrevVch = PrevVch & " = " & FormatAmount(doQuery5.Fields("v151").Value, 2)
                        End If
                    ElseIf doQuery5.Fields("trantype").Value = 2 Then
                        If doQuery5.Fields("v7").Value = 0 Then
                            PrevVch = PrevVch & " " & FormatAmount(doQuery5.Fields("v1").Value + doQuery5.Fields("v2").Value, 2)

                        ElseIf doQuery5.Fields("v7").Value <> 0 Then
                            If Not IsDBNull(doQuery5.Fields("v7").Value) Then
                                PrevVch = PrevVch & " @ " & FormatAmount(doQuery5.Fields("v7").Value, 2)
                            End If
                            If Not IsDBNull(doQuery5.Fields("v3").Value) Then
                                If doQuery5.Fields("v3").Value < 0 Then
                                    PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value * (-1), 2)
                                Else
                                    PrevVch = PrevVch & " % = " & FormatAmount(doQuery5.Fields("v3").Value, 2)
                                End If
                            End If
                        End If

                    End If
                    Myarr(3) = PrevVch
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Chocolate
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()
                Loop

                Myarr(0) = ""
                Myarr(1) = ""
                Myarr(2) = ""
                Myarr(3) = ""
                Myarr(4) = ""
                Myarr(5) = ""
                Myarr(6) = ""
                Myarr(7) = ""
                Myarr(8) = ""
                Myarr(9) = ""
                ' Totals row for the last voucher's item lines.
                Str = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & PrevVchcode & "  and trantype in (1)  group by vchcode,vchtype "

                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    TotQty = 0
                    If Not IsDBNull(doQuery5.Fields("totalqty").Value) Then
                        TotQty = doQuery5.Fields("totalqty").Value
                        If doQuery5.Fields("vchtype").Value = 9 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If

                        If doQuery5.Fields("vchtype").Value = 3 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If

                        If doQuery5.Fields("vchtype").Value = 2 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If
                        If doQuery5.Fields("vchtype").Value = 10 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If
                        If doQuery5.Fields("vchtype").Value = 11 Then
                            TotQty = doQuery5.Fields("totalqty").Value * (-1)
                        End If
                        If doQuery5.Fields("vchtype").Value = 4 Then
                            TotQty = doQuery5.Fields("totalqty").Value
                        End If
                    End If
                    Myarr(3) = "**** Total Qty = " & AmtDisplay(TotQty, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Chocolate
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()
                Loop

            End If

            '-------------'Opening Consignee Details 

            If ReportFilters(11) = "Y" Then

                ' Opening references of the last voucher for the selected account.
                Str = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & PrevVchcode & " and mastercode=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    Str = ""
                    If Not IsDBNull(doQuery5.Fields("method").Value) Then Str = Str & doQuery5.Fields("method").Value & " : "
                    If Not IsDBNull(doQuery5.Fields("refno").Value) Then Str = Str & doQuery5.Fields("refno").Value & " Amt. "
                    If doQuery5.Fields("dc").Value = 1 Then
                        If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                    Else
                        If Not IsDBNull(doQuery5.Fields("amount").Value) Then Str = Str & "" & FormatAmount(doQuery5.Fields("amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                    End If
                    If Not IsDBNull(doQuery5.Fields("duedate").Value) Then
                        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                            Str = Str & " Due Date : " & BritishDatedisplay(CDate(doQuery5.Fields("duedate").Value)) & " ; "
                        Else
                            Str = Str & " Due Date : " & Format(doQuery5.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                        End If
                    End If
                    Myarr(3) = Str
                    l = New ListViewItem(Myarr)
                    l.ForeColor = Color.Blue
                    MastList.Items.Add(l)
                    doQuery5.MoveNext()

                Loop

            End If
            ' Optional fields of the last voucher in this layout.
            If ReportFilters(9) = "Y" Then
                Str = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & PrevVchcode & " )"
                doQuery5 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                Dim StrName As String = "aaaaaaaaaa"
                Dim Str4 As String
                Dim doQuery6 As Recordset
                Do While Not doQuery5.EOF
                    Myarr(0) = ""
                    Myarr(1) = ""
                    Myarr(2) = ""
                    Myarr(3) = ""
                    Myarr(4) = ""
                    Myarr(5) = ""
                    Myarr(6) = ""
                    Myarr(7) = ""
                    Myarr(8) = ""
                    Myarr(9) = ""
                    StrName = "op" & doQuery5.Fields("srno").Value
                    Str4 = "select " & StrName & " as opt from  vchotherinfo  where  vchcode=" & PrevVchcode & "  "

                    doQuery6 = New ADODB.Recordset
                    doQuery6 = QueryExecutor.RunSqlQueryReturn(Str4, 1)
                    Do While Not doQuery6.EOF
                        Myarr(3) = doQuery5.Fields("caption").Value & " : " & doQuery6.Fields("opt").Value
                        l = New ListViewItem(Myarr)
                        l.ForeColor = Color.Chocolate
                        MastList.Items.Add(l)
                        doQuery6.MoveNext()
                    Loop


                    doQuery5.MoveNext()
                Loop

            End If

        End If
        ' Normal completion, reached also when ReportFilters(6) matches neither layout, in which
        ' case only the columns and headers were set. The flags match the early exit. reportAbort
        ' stays True, so the next run gets past its first row check only if the caller resets it.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        ' End time to the debug output, matching the print at the start.
        Debug.Print(Now)
        Exit Sub
    End Sub
End Class
