' Fills a ListView with a reconciliation ledger for the one account named in ReportFilters(0), in
' one of two layouts chosen by ReportFilters(4). It first turns the account into SQL text
' fragments, builds the columns and header labels, and takes the opening balance from the latest
' TB_AccountLedger row dated before the From date. It then walks the ordered tran2 rows and adds
' one main line per voucher line. Each time vchcode changes it adds detail lines for the voucher
' just finished, and it does one last flush after the loop. The running balance, the
' previous-voucher fields and the string totals in Throw_Total_Footer carry across rows, while
' AppGlobals.reportAbort and ReportReload control early exit.
Partial Public Class MixReport


    ''' <summary>
    ''' Every argument is ByRef, so the controls, the filter list, the footer totals array and
    ''' ReportReload are changed in the caller's own variables. ReportFilters is read by fixed
    ''' index: 0 is the account name, 1 and 2 the From and To dates, and 4 the layout. 11 is the
    ''' reconciled filter, 15 the PDC switch and 16 the unapproved switch, with 20 and 21 the remark
    ''' search. 5 to 10, 12 and 14 are "Y" switches for extra columns or detail lines.
    ''' Throw_Total_Footer holds the running debit and credit totals as strings, indexed like the
    ''' list columns.
    ''' </summary>
    Public Sub LoadReconcilationLedger(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                            ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label,
                                                  ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label,
                            ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim VchPrintModule As String = DatabaseHandles.ActiveModel
        Dim BalanceRecalc As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim ReportRowCount As Long


        ' A second call while RefreshReport is ticked skips the whole report. Once any run has set
        ' ReportReload to True, a ticked box jumps straight to the shared exit, which only raises
        ' the flags and hides the progress bar. Example: a first call with the box ticked and
        ' ReportReload False builds the report and leaves ReportReload True. A second call with
        ' the box still ticked returns at once and leaves the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True

            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo Aborting
        End If

        ' Set before any work, so the refresh guard above fires on the next call even if this run
        ' is later aborted part way.
        ReportReload = True


        MastList.CheckBoxes = True


        Dim rs_AcLedger As New ADODB.Recordset
        Dim sSql, sqlsr As String
        Dim isSubAccount As Boolean = False
        Dim vSubAcc, vMaster, PdqAndDraCrNarr, PdqAndCraDraNarr As String
        Dim lvItem As ListViewItem
        vSubAcc = "" : vMaster = ""


        ' vSubAcc and vMaster are not values but SQL tails pasted right after a column name, such
        ' as " in (1234 )" or " = 1234 ". Every later query compares against them as text. With
        ' sub-accounts enabled, the master2 row (mastertype 2) for the account decides the case.
        ' V16 = 1 marks a sub-account: its v17 list becomes vSubAcc and the account's own code
        ' moves into vMaster. Otherwise vSubAcc stays the account's own code and vMaster stays
        ' empty.
        If AccountSettings.EnableSubAccount Then

            vSubAcc = " in (" & MasterData.MasterName2Code(ReportFilters(0), 2) & " )"

            sqlsr = "Select v16 , v17  from master2 where mastertype = 2 and code  " & vSubAcc & ""

            ' ADODB reports RecordCount as -1 for some cursor types, and -1 would skip this block.
            ' The recordset returned here must therefore give a real count for the sub-account
            ' test to run. The same holds for every RecordCount check and for the progress
            ' calculation below.
            rs_AcLedger = QueryExecutor.RunSqlQueryReturn(sqlsr, 1)

            If rs_AcLedger.RecordCount > 0 Then
                ' The dialog is modal, so the report waits until the user closes it. It is
                ' disposed right after because a form shown with ShowDialog is not disposed when
                ' it closes.
                If rs_AcLedger.Fields("V16").Value = 1 Then

                    Dim frmMsgOk As New frmMsgOk
                    frmMsgOk.TitleLabel.Text = "Sub Account"
                    frmMsgOk.MessageLabel.Text = "You Are Opening Sub Account's Ledger."
                    frmMsgOk.ShowDialog()
                    frmMsgOk.Dispose()

                    ' v17 is pasted verbatim inside the parentheses, so it must already be a
                    ' comma-separated list of codes: a v17 of "12,15" gives " in (12,15 )". When
                    ' v17 is NULL, both fragments keep their earlier values and vMaster stays
                    ' empty.
                    If IsDBNull(rs_AcLedger.Fields("v17").Value) = False Then
                        vSubAcc = " in (" & rs_AcLedger.Fields("v17").Value & " )"
                        vMaster = "  in (" & MasterData.MasterName2Code(ReportFilters(0), 2) & ") "
                    End If

                    ' isSubAccount only picks which opening-balance query runs below. The ledger
                    ' queries test whether vMaster is non-empty instead.
                    isSubAccount = True
                Else
                    If IsDBNull(rs_AcLedger.Fields("v17").Value) = False Then
                        vSubAcc = " in (" & MasterData.MasterName2Code(ReportFilters(0), 2) & " )"
                    End If
                End If

            End If
        Else
            ' Without sub-accounts the tail is an equality, e.g. " = 1234 ". vMaster stays empty,
            ' so the v24 conditions in the ledger queries are not added.
            vSubAcc = " = " & MasterData.MasterName2Code(ReportFilters(0), 2) & " "

        End If
        LableHading.Text = "Account Reconcilation Ledger"

        ' Both items and columns are cleared because the column set depends on the current
        ' filters: the marker, reconcile, remark and narration columns are optional. A layout from
        ' a previous run must not survive into this one.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ClearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3,
                       Lbl_Footer4, Throw_Total_Footer)

        Dim sql_Branch As String = ""
        ' The branch condition restricts only tran2 rows aliased t2, by seriescode. MakeRepString
        ' builds the list from the selected branch names, and "ALL" adds no condition at all.
        If AppGlobals.ReportBranchName <> "ALL" Then
            sql_Branch = sql_Branch & " and t2.seriescode in (" & MakeRepString(AppGlobals.ReportBranchName, False) & " ) "
        End If

        Dim vchtype, vchtype1 As String
        vchtype = " and Vchtype not in (" & enVchType.ApprovalReceipt & "," & enVchType.DelChalan & "," & enVchType.ManufacDocNo & ",36 "

        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then vchtype = vchtype & "," & enVchType.MaterialIssue
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then vchtype = vchtype & "," & enVchType.MaterialReceipt
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then vchtype = vchtype & "," & enVchType.StockTransfer
        Else
            vchtype = vchtype & "," & enVchType.MaterialIssue & "," & enVchType.MaterialReceipt & "," & enVchType.StockTransfer
        End If
        vchtype = vchtype & " ) "

        vchtype1 = " and t2.Vchtype not in (" & enVchType.ApprovalReceipt & "," & enVchType.DelChalan & "," & enVchType.ManufacDocNo & ",36 "

        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then vchtype1 = vchtype1 & "," & enVchType.MaterialIssue
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then vchtype1 = vchtype1 & "," & enVchType.MaterialReceipt
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then vchtype1 = vchtype1 & "," & enVchType.StockTransfer
        Else
            vchtype1 = vchtype1 & "," & enVchType.MaterialIssue & "," & enVchType.MaterialReceipt & "," & enVchType.StockTransfer
        End If
        vchtype1 = vchtype1 & " ) "

        Dim cntcol As Integer
        cntcol = 0
        ' cntcol shifts every data slot by one when the unapproved-voucher marker column is shown.
        ' With ReportFilters(16) = "Y", slot 0 holds the "*" marker, Date moves to slot 1 and
        ' Debit to slot 5. With any other value, Date is slot 0 and Debit slot 4. Every later
        ' write therefore uses the form n + cntcol, and Throw_Total_Footer is indexed the same
        ' way.
        If ReportFilters(16) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Left)
            cntcol = 1
        End If

        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance(" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)

        ' The two interest columns are added on every run. Nothing in this method puts interest
        ' figures into them.
        MastList.Columns.Add("Interest Debit", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Interest Credit", 140, HorizontalAlignment.Right)

        ' Reconcile and Remark, then Short Narration, are appended only on request, so their slot
        ' numbers depend on which earlier optional columns exist. The row-filling code tracks this
        ' with a moving counter cnt rather than fixed slots.
        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Reconcile", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Remark", 150, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Short Narration", 150, HorizontalAlignment.Left)
        End If

        ' Headings are applied only after every column exists, so both helpers see the final
        ' column list for this filter set.
        MakeHeading(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MakeheadingList("Reconcile_Ledger", MastList)

        Dim tmpRvcollen() As String

        ' tmpRvcollen is the single scratch row reused for every list line. Its 16 slots exceed
        ' the widest layout of 13 columns: marker, nine fixed columns, reconcile, remark and short
        ' narration. New ListViewItem(String()) builds its own sub-items from the array, so
        ' refilling the array for the next line does not change lines already added.
        ReDim tmpRvcollen(0 To 15)

        ' The header dates follow the company calendar setting. ReportFilters(1) and (2) must be
        ' text that CDate can parse, or this line throws before any query runs.
        If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
            Lbl_Header3.Text = "From : " & FormatAltCalendarDate(CDate(ReportFilters(1))) & " To : " & FormatAltCalendarDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' The & is doubled because a WinForms Label with the default UseMnemonic treats a single &
        ' as an access-key prefix. An account name such as "A & B" would otherwise lose its
        ' ampersand.
        Lbl_Header2.Text = "Account Name : " & Replace(ReportFilters(0), "&", "&&")


        Dim sqlstr_MasterAddress As String
        Dim rsMaster2 As ADODB.Recordset
        Dim MyAdd1, MyAdd2, MyAdd3, MyAdd4, MyAdd5, MyAdd6 As String

        ' Address parts go into Lbl_Header4 as "add1,add2,add3". add2 and add3 are appended only
        ' when they are neither NULL nor empty. Example: add1 "Main Rd", empty add2 and add3
        ' "Town" give "Main Rd,Town".
        sqlstr_MasterAddress = "select T2  as add1,T3 as add2,T4 as add3,T7 as pan1  from Master1 where Code  = " & MasterData.MasterName2Code(ReportFilters(0), 2)

        rsMaster2 = New ADODB.Recordset

        rsMaster2 = QueryExecutor.RunSqlQueryReturn(sqlstr_MasterAddress, 1)
        If rsMaster2.RecordCount > 0 Then

            If IsDBNull(rsMaster2.Fields("add1").Value) = False Then
                Lbl_Header4.Text = rsMaster2.Fields("add1").Value
            End If

            If IsDBNull(rsMaster2.Fields("add2").Value) = False Then
                If Len(rsMaster2.Fields("add2").Value) > 0 Then
                    Lbl_Header4.Text = Lbl_Header4.Text & "," & rsMaster2.Fields("add2").Value
                End If
            End If
            If IsDBNull(rsMaster2.Fields("add3").Value) = False Then
                If Len(rsMaster2.Fields("add3").Value) > 0 Then
                    Lbl_Header4.Text = Lbl_Header4.Text & "," & rsMaster2.Fields("add3").Value
                End If

            End If

        End If

        sSql = "select defgrp from master1 where code =" & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
        Dim lngopeningbalance As Double
        lngopeningbalance = 0
        rs_AcLedger = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
        While rs_AcLedger.EOF = False
            lngopeningbalance = rs_AcLedger.Fields("defgrp").Value
            rs_AcLedger.MoveNext()
        End While


        MyAdd1 = getvariable(122)
        MyAdd2 = getvariable(123)
        MyAdd3 = getvariable(124)
        MyAdd4 = getvariable(126)
        MyAdd5 = getvariable(125)
        MyAdd6 = getvariable(127)

        Dim MyAdd7 As String = getvariable(115)

        Dim MyAdd8 As String = getvariable(108)

        PdqAndDraCrNarr = ""

        If Date.ParseExact(GetCurrentDate(), "dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) = AppGlobals.Comp_BooksFrom_Roman.Date Then

            MyAdd7 = ""

        End If

        PdqAndDraCrNarr = PdqAndDraCrNarr & MyAdd1 & MyAdd2 & MyAdd3 & MyAdd4 & MyAdd5 & MyAdd6 & MyAdd7 & MyAdd8 & "-1"
        PdqAndCraDraNarr = ""
        PdqAndCraDraNarr = PdqAndCraDraNarr & MyAdd1 & MyAdd2 & MyAdd3 & MyAdd4 & MyAdd5 & MyAdd6 & "-1"


        ' The opening balance comes from the latest TB_AccountLedger row dated before the From
        ' date. Its balamt2 is taken as the balance carried to that day; rows are not summed. The
        ' top 1 row sits inside an outer SUM, so the query returns exactly one row even when
        ' nothing precedes the From date. SUM over no rows yields NULL, which the loop below
        ' treats as 0. For a sub-account the row must match both vMaster on mastercode1 and
        ' vSubAcc on SubLedAcc.
        If isSubAccount = True Then
            sSql = "" : sSql = sSql & "   SELECT    sum(vv.opening) as op ,sum(vv.bal) as bl  FROM "
            sSql = sSql & "("
            sSql = sSql & " select top 1   0 as opening , balamt2 as bal  from  TB_AccountLedger  where  mastercode1 " & vMaster & " and SubLedAcc " & vSubAcc
            sSql = sSql & " and  date < " & CDTS(CDate(ReportFilters(1)), 0, False) & "  order by date desc "
            sSql = sSql & ") AS vv "

        Else
            sSql = "" : sSql = sSql & "   SELECT    sum(vv.opening) as op ,sum(vv.bal) as bl  FROM "
            sSql = sSql & "("
            sSql = sSql & " select top 1  0 as opening , balamt2 as bal  from  TB_AccountLedger  where  mastercode1 " & vSubAcc
            sSql = sSql & " and  date < " & CDTS(CDate(ReportFilters(1)), 0, False) & "  order by date desc "
            sSql = sSql & ") AS vv "

        End If


        Dim lngbal As Double
        Dim rs_OpBal As New ADODB.Recordset

        rs_OpBal = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
        lngbal = 0

        ' Both op and bl are added, but op is always 0 from the inner select, so lngbal equals the
        ' carried balance. Example: the last earlier row has balamt2 -500, giving lngbal -500.
        While rs_OpBal.EOF = False
            If IsDBNull(rs_OpBal.Fields("op").Value) = False Then
                lngbal = lngbal + rs_OpBal.Fields("op").Value
            End If
            If IsDBNull(rs_OpBal.Fields("bl").Value) = False Then
                lngbal = lngbal + rs_OpBal.Fields("bl").Value
            End If
            rs_OpBal.MoveNext()
        End While

        ' Sign convention throughout: negative means debit, positive means credit. When Lable11
        ' reads "Show DrCr" the signed figure is shown as it is. Otherwise the absolute value gets
        ' "Dr." or "Cr.", so -500 shows as "500 Dr.". The closing label starts equal to the
        ' opening, so a period with no printed rows still reports a closing figure.
        If Lable11.Text = "Show DrCr" Then
            Lbl_Header5.Text = "Opening Balance : " & FR(lngbal, DefaultInfoSettings.CurrencyDecimalPlace) & ""
            Lbl_Footer4.Text = "Closing Amt. : " & FR(lngbal, DefaultInfoSettings.CurrencyDecimalPlace) & ""

        Else

            If lngbal < 0 Then
                Lbl_Header5.Text = "Opening Balance : " & FR(lngbal * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                Lbl_Footer4.Text = "Closing Amt. : " & FR(lngbal * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
            Else
                Lbl_Header5.Text = "Opening Balance : " & FR(lngbal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                Lbl_Footer4.Text = "Closing Amt. : " & FR(lngbal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
            End If

        End If

        ' DoEvents lets the header labels paint before the long ledger query blocks the UI thread.
        Application.DoEvents()

        Dim lngAmt As Double
        ' lngAmt is the running balance. It starts at the opening balance, and each printed line
        ' adds its signed amount.
        lngAmt = lngbal


        Dim rs_Ledger As New ADODB.Recordset

        ' The counter is read before it is incremented, so row k of N sets the bar to k/N*100 and
        ' the last row reaches exactly 100.
        ReportRowCount = 1

        ' Two layouts are available. "Single Account (Auto)" shows one line per voucher line
        ' posted to the account, named by its counter-account. "Full Voucher Details" shows every
        ' line of each voucher that touches the account. Any other value of ReportFilters(4) adds
        ' no rows and goes straight on to the totals and exit.
        If ReportFilters(4) = "Single Account (Auto)" Then

            ' pname is the counter-account shown in the Account column. A negative line amount
            ' takes dracr, the first other line of the same voucher with a positive v8. A positive
            ' amount takes cracr, the first other line with a negative v8. Example: a line of -200
            ' on a voucher whose other line is Cash at +200 shows Cash.
            sSql = " select distinct *  "
            ' Acc_Model uses the iif function and the other database model uses a standard CASE
            ' expression. Both compute the same pname choice.
            If VchPrintModule = "Acc_Model" Then
                sSql = sSql & ",iif(Vchamt<0 ,dracr,cracr) as pname"
            Else

                sSql = sSql & ",case when Vchamt<0  then dracr "
                sSql = sSql & " else cracr end as pname"
            End If
            sSql = sSql & " from ( select "
            ' The inner select renames columns so that the outer DISTINCT * has unique names. v8
            ' becomes Vchamt (the signed amount), t22 and v22 become tt22 and vv22 (remark and
            ' reconcile flag), t1 becomes tt1 and tran1.Dated2 becomes pdcDate. tran1's v40 and
            ' approvalstatus appear as vchaproval and vchaproval1 for the unapproved marker.
            sSql = sSql & " t2.seriescode,t2.vchcode,t2.vchno,t2.dated,t2.vchtype,t2.srno,t2.mastercode1,t2.trantype,t2.t3,t2.t22 as tt22,t2.v22 as vv22,t2.t1 as tt1,t2.v8 as Vchamt,tran1.Dated2 as pdcDate "

            sSql = sSql & " ,tran1.v40 as vchaproval ,tran1.approvalstatus as vchaproval1"
            sSql = sSql & " ,(select top 1 master1.Alias from tran2 as t Left Join master1 on t.seriescode=master1.code  where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode and t.dated = tran1.dated) as vchtypename "

            ' Each counter-account lookup reads the voucher's other lines (srno differs) with the
            ' same trantype and date, ordered by srno, and takes the first name. Grouping by name
            ' and srno keeps one row per line, so top 1 picks the lowest srno.
            sSql = sSql & " ,(select top 1 master1.name from tran2 as t Left Join master1 on t.mastercode1=master1.code "
            sSql = sSql & " where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0  and t.srno<>t2.srno and t.trantype = t2.trantype and t.dated = tran1.dated group by master1.name ,  t.srno  order by t.srno ) as dracr"
            sSql = sSql & " ,(select top 1 master1.name from tran2 as t Left Join master1 on t.mastercode1=master1.code "
            sSql = sSql & " where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0  and t.srno<>t2.srno and t.trantype = t2.trantype and t.dated = tran1.dated group by master1.name ,  t.srno  order by t.srno) as cracr"
            ' These are the short-narration candidates. draNarr and CraNarr read T1 of this very
            ' line (same srno) when its v8 is negative or positive. draNarr2 and CraNarr2 read T1
            ' of the first line of the voucher with that sign, whatever its srno. The row code
            ' later prefers the line's own text and falls back to the first line of the opposite
            ' side.
            sSql = sSql & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0    and t.trantype = t2.trantype and t.dated = tran1.dated and t.srno = t2.srno group by t.T1 ,  t.srno  order by t.srno) as draNarr"
            sSql = sSql & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8<0    and t.trantype = t2.trantype and t.dated = tran1.dated group by t.T1 ,  t.srno  order by t.srno) as draNarr2"
            sSql = sSql & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0   and t.trantype = t2.trantype and t.dated = tran1.dated and t.srno = t2.srno group by t.T1 ,  t.srno  order by t.srno) as CraNarr"
            sSql = sSql & " ,(select top 1 t.T1 from tran2 as t where t.vchcode=tran1.vchcode and t.vchtype=tran1.vchtype and t.seriescode=tran1.seriescode  and t.v8>0   and t.trantype = t2.trantype and t.dated = tran1.dated group by t.T1 ,  t.srno  order by t.srno) as CraNarr2"

            ' The join on vchcode and seriescode brings in the voucher header used for the PDC
            ' date and the approval columns.
            sSql = sSql & " from tran2  as t2 Left Join tran1 ON t2.vchcode = tran1.vchcode AND t2.seriescode = tran1.seriescode "

            ' Only lines posted to the account or its sub-account list, with trantype 0, 1000 or
            ' 2000, are read. The branch condition built earlier is appended here.
            sSql = sSql & " where t2.mastercode1  " & vSubAcc & " And t2.trantype in (0,1000,2000) " & sql_Branch

            ' A v22 of -1 or 1 counts as reconciled; any other value or NULL is un-reconciled.
            If ReportFilters(11) = "Reconciled Entries" Then
                sSql = sSql & " and t2.v22 in(-1,1) "
            ElseIf ReportFilters(11) = "Un-Reconciled Entries" Then
                sSql = sSql & " and (t2.v22 not in(-1,1) or t2.v22 is null) "
            End If
            ' The remark search matches any t22 that contains ReportFilters(21). Single quotes are
            ' doubled so that a search text such as it's stays inside the SQL literal as it''s.
            If ReportFilters(20) = "Y" Then
                sSql = sSql & " and t2.t22 like('%" & Replace(CStr(ReportFilters(21)), "'", "''") & "%')"
            End If
            ' For a sub-account, lines are further limited to those whose v24 matches vMaster, the
            ' code of the account named in ReportFilters(0). vMaster is empty otherwise, so
            ' nothing is added.
            If vMaster.Trim <> "" Then
                sSql = sSql & "and t2.v24 " & vMaster
            End If
            ' Both ends of the range are inclusive. Each date passes through CDTS before being
            ' pasted into the SQL text.
            sSql = sSql & " and t2.dated >=   " & CDTS(CDate(ReportFilters(1)), 0, False) & "  and t2.dated <=  " & CDTS(CDate(ReportFilters(2)), 0, False) & " "

            ' With "N", PDC lines are dropped. The explicit IS NULL branch keeps lines with no t3,
            ' which NOT LIKE alone would exclude because a comparison with NULL is never true.
            If ReportFilters(15) = "N" Then
                sSql = sSql & "  and  ( t2.t3 not like  'PDC'  or t2.t3 is null )   "
            End If

            ' Unless unapproved vouchers are requested, only headers with Approvalstatus 0 or a
            ' non-zero v40 are kept. The marker test in the row code is the exact opposite of this
            ' condition: v40 = 0 with a non-zero approvalstatus. With "Y", the extra rows admitted
            ' are therefore exactly the flagged ones.
            If ReportFilters(16) <> "Y" Then
                sSql = sSql & "  and (tran1.Approvalstatus = 0 or tran1.v40 <> 0) "
            End If

            sSql = sSql & " ) as v "
            ' Ordering by date and then vchcode keeps all lines of one voucher together. The row
            ' loop relies on this, because it detects the end of a voucher only when vchcode
            ' changes. srno comes last so each voucher's lines appear in entry order.
            sSql = sSql & " order by v.dated,v.vchcode,v.Vchtype,v.vchno,v.srno "


            rs_Ledger = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


            Dim Lang_StrPrint, Lang_StrNarr1, Lang_StrNarr2, PdcDate As String

            ' These four fields remember the voucher of the previous row, and -9999 means no row
            ' has been read yet. Because of that sentinel the first row never triggers a detail
            ' flush. Detail lines are tagged with these values, not with the current row's.
            Dim oldloopcode, Oldseriescode, oldVchType, oldsrno As Long

            oldloopcode = -9999
            PdcDate = ""
            Oldseriescode = -9999
            oldVchType = -9999
            oldsrno = -9999
            Lang_StrPrint = ""
            Lang_StrNarr1 = ""
            Lang_StrNarr2 = ""


            Dim amtQty, ratePerunitQty As Double
            amtQty = 0
            ratePerunitQty = 0

            Dim rs_Ledger2, rs_Ledger3 As New ADODB.Recordset

            Dim PrevmasterRComm As String
            Dim pdcCnt, cntpdc, pdcCntPrint As Integer
            ' PreVchAmtBill2 holds the vchcode of the last printed main line, so date, type and
            ' number appear only on the first printed line of a voucher. Its starting value of
            ' -99999 ensures the very first printed line shows them.
            Dim PreVchAmtBill2 As Long
            Dim vnVchAmt As Double

            PrevmasterRComm = ""
            pdcCnt = 0
            cntpdc = 0
            pdcCntPrint = 0
            PreVchAmtBill2 = -99999
            vnVchAmt = 0

            ' BeginUpdate suspends repainting while many items are added. The matching EndUpdate
            ' comes after the AbortLedger label, so it also runs when the loop is cut short.
            MastList.BeginUpdate()

            If rs_Ledger.RecordCount > 0 Then
                While rs_Ledger.EOF = False


                    ' reportAbort is polled once per row, so a request to stop takes effect at the
                    ' next row. If the flag is already True on entry, the loop leaves at its first
                    ' row. This method itself only ever sets it to True.
                    If AppGlobals.reportAbort = True Then
                        GoTo AbortLedger
                    End If

                    ' ProgressBar.Value is an Integer, so the Double is rounded on assignment: row
                    ' 1 of 200 gives 0.5, which rounds to 0, and row 200 of 200 gives 100. The
                    ' value stays within 0 to 100 because the counter never exceeds RecordCount
                    ' inside the loop.
                    PrgressBar.Value = (ReportRowCount / rs_Ledger.RecordCount) * 100
                    ReportRowCount = ReportRowCount + 1
                    PrevmasterRComm = ""
                    cntpdc = 0

                    ' Despite its name, pdcCntPrint holds the current line's srno in this layout.
                    ' It becomes oldsrno and the fourth field of each row's Tag.
                    pdcCntPrint = rs_Ledger.Fields("srno").Value

                    If IsDBNull(rs_Ledger.Fields("pname").Value) = False Then
                        PrevmasterRComm = Trim(rs_Ledger.Fields("pname").Value)
                    End If

                    ' This is the flush point. When the row starts a new voucher, every detail
                    ' line requested for the previous voucher is added first, so details sit
                    ' directly under that voucher's lines. The checks are independent of each
                    ' other, and each one queries by oldloopcode, the voucher just finished.
                    If oldloopcode <> rs_Ledger.Fields("vchcode").Value And oldloopcode <> -9999 Then

                        ' pdcCnt and PdcDate were set from the previous row, so the PDC Date line
                        ' belongs to the voucher being closed, not the one starting.
                        If pdcCnt = 1 Then

                            ' Slots 0 to 9 + cntcol are blanked before each detail line. Only the
                            ' Account slot (3 + cntcol) then gets text, so detail lines read as
                            ' notes under the voucher.
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                            tmpRvcollen(3 + cntcol) = "PDC Date : " & PdcDate

                            InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                            lvItem = New ListViewItem(tmpRvcollen)
                            lvItem.ForeColor = Color.Chocolate
                            ' Detail lines are tagged "vchcode;seriescode;vchtype;srno;" for the
                            ' finished voucher, so selecting one resolves to that voucher. Main
                            ' lines add the date as a fifth field.
                            lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                            MastList.Items.Add(lvItem)
                        End If


                        ' If tran1 returns several rows for the vchcode, the last non-NULL
                        ' narration1 and narration2 win. Each non-blank narration becomes its own
                        ' blue line.
                        If ReportFilters(5) = "Y" Then

                            Lang_StrNarr1 = ""
                            Lang_StrNarr2 = ""
                            sSql = "select narration1,narration2 from tran1 where  vchcode = " & oldloopcode & " "
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                            While rs_Ledger2.EOF = False
                                If IsDBNull(rs_Ledger2.Fields("narration1").Value) = False Then
                                    Lang_StrNarr1 = rs_Ledger2.Fields("narration1").Value
                                End If
                                If IsDBNull(rs_Ledger2.Fields("narration2").Value) = False Then
                                    Lang_StrNarr2 = rs_Ledger2.Fields("narration2").Value
                                End If
                                rs_Ledger2.MoveNext()
                            End While
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                            If Len(Trim(Lang_StrNarr1)) > 0 Then
                                tmpRvcollen(3 + cntcol) = Lang_StrNarr1
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                            End If
                            If Len(Trim(Lang_StrNarr2)) > 0 Then
                                tmpRvcollen(3 + cntcol) = Lang_StrNarr2
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                            End If

                        End If


                        ' Item detail covers the finished voucher's lines with trantype 1 or 2,
                        ' ordered so that every trantype 1 line comes before the trantype 2 lines.
                        ' ItemName is the master name of each line.
                        If ReportFilters(8) = "Y" Then
                            sSql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                            sSql = sSql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                            sSql = sSql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                            sSql = sSql & " from tran2 where vchcode= " & oldloopcode & "  and trantype in (1,2) order by trantype,srno"

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                            While rs_Ledger2.EOF = False

                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                                Lang_StrPrint = ""
                                amtQty = 0 : ratePerunitQty = 0

                                If IsDBNull(rs_Ledger2.Fields("ItemName").Value) = False Then
                                    Lang_StrPrint = rs_Ledger2.Fields("ItemName").Value
                                End If

                                ' The quantity sign follows the voucher type. Sales, PurcReturn
                                ' and MaterialIssue negate v145, while SalesReturn, Purchase,
                                ' MaterialReceipt and any other type keep it. Example: a v145 of
                                ' 10 on a Sales voucher gives -10.
                                If rs_Ledger2.Fields("trantype").Value = enDetailSrNoType.ItemOrRateDetail Then

                                    If IsDBNull(rs_Ledger2.Fields("v145").Value) = False Then
                                        amtQty = rs_Ledger2.Fields("v145").Value
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If

                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If

                                    End If

                                    ' The rate is derived, not stored: v151 divided by the signed
                                    ' quantity. It stays 0 when the quantity is 0 or v151 is NULL,
                                    ' which avoids a division by zero. Example: quantity 10 and
                                    ' v151 1500 give "Item : 10 @ 150 = 1500", each number passed
                                    ' through FR. On a Sales line the quantity is -10, so the same
                                    ' v151 shows a rate of -150.
                                    Lang_StrPrint = Lang_StrPrint & " : " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                        If amtQty <> 0 Then
                                            ratePerunitQty = rs_Ledger2.Fields("v151").Value / amtQty
                                        End If
                                    End If

                                    Lang_StrPrint = Lang_StrPrint & " @ " & FR(ratePerunitQty, DefaultInfoSettings.CurrencyDecimalPlace)

                                    If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & " = " & FR(rs_Ledger2.Fields("v151").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If


                                ElseIf rs_Ledger2.Fields("trantype").Value = enDetailSrNoType.AddLessAmt Then

                                    If rs_Ledger2.Fields("v7").Value = 0 Then
                                        Lang_StrPrint = Lang_StrPrint & " " & FR(rs_Ledger2.Fields("v1").Value + rs_Ledger2.Fields("v2").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                    ElseIf rs_Ledger2.Fields("v7").Value <> 0 Then

                                        If IsDBNull(rs_Ledger2.Fields("v7").Value) = False Then
                                            Lang_StrPrint = Lang_StrPrint & " @ " & FR(rs_Ledger2.Fields("v7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        If IsDBNull(rs_Ledger2.Fields("v3").Value) = False Then
                                            If rs_Ledger2.Fields("v3").Value < 0 Then
                                                Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                            Else
                                                Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If
                                        End If

                                    End If

                                End If

                                tmpRvcollen(3 + cntcol) = Lang_StrPrint
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)

                                rs_Ledger2.MoveNext()

                            End While
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                            ' The total line sums v145 and v151 over the finished voucher's
                            ' trantype 1 lines. Grouping by vchcode and vchtype yields one row,
                            ' and the summed quantity gets the same sign rule as the item lines.
                            ' Example: Sales lines of 4 and 6 give "**** Total Qty = -10 ...".
                            sSql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & oldloopcode & "  and trantype in (1)  group by vchcode,vchtype "
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                            While rs_Ledger2.EOF = False
                                amtQty = 0

                                If IsDBNull(rs_Ledger2.Fields("totalqty").Value) = False Then
                                    amtQty = rs_Ledger2.Fields("totalqty").Value
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If

                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If

                                End If

                                tmpRvcollen(3 + cntcol) = "**** Total Qty = " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace) & " Unit : Amt. = " & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate

                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)


                                rs_Ledger2.MoveNext()
                            End While

                        End If



                        ' Bill-wise lines read masteropening for the finished voucher and
                        ' vnVchAmt. Despite its name, vnVchAmt holds the previous row's
                        ' Mastercode1 account code. A debit entry shows its amount with "Dr." and
                        ' any other entry shows the negated amount with "Cr.". Example: method
                        ' "M", refno "R1", a non-debit dc and amount -300 give "M : R1 Amt. 300
                        ' Cr.", plus the due date when present.
                        If ReportFilters(9) = "Y" Then


                            sSql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & oldloopcode & " and mastercode=" & vnVchAmt & " "

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                                Lang_StrPrint = ""
                                If IsDBNull(rs_Ledger2.Fields("method").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("method").Value & " : "
                                End If
                                If IsDBNull(rs_Ledger2.Fields("refno").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("refno").Value & " Amt. "
                                End If
                                If rs_Ledger2.Fields("dc").Value = enDrCr.Dr Then
                                    If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                    End If
                                Else
                                    If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                    End If
                                End If
                                If IsDBNull(rs_Ledger2.Fields("duedate").Value) = False Then
                                    If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                        Lang_StrPrint = Lang_StrPrint & " Due Date : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("duedate").Value)) & " ; "
                                    Else
                                        Lang_StrPrint = Lang_StrPrint & " Due Date : " & Format(rs_Ledger2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                    End If

                                End If
                                tmpRvcollen(3 + cntcol) = Lang_StrPrint




                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                                rs_Ledger2.MoveNext()
                            End While
                        End If

                        ' Optional-field lines start from the masteroptional captions for the
                        ' finished voucher's series. Each srno n names a column opN of
                        ' vchotherinfo, which is written into the SQL text. A non-blank value is
                        ' turned into a display name with MasterOptFldCode2Name and shown as
                        ' "Caption : value". The starting text of opno is always replaced before
                        ' use.
                        If ReportFilters(7) = "Y" Then

                            sSql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & oldloopcode & " )"
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                            Dim opno As String
                            opno = "aaaaaaaaaa"
                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                opno = "op" & rs_Ledger2.Fields("srno").Value


                                Dim sSql1 As String
                                sSql1 = "select " & opno & " as opt from  vchotherinfo  where  vchcode=" & oldloopcode & "  "

                                Dim rsotherinfo As ADODB.Recordset
                                rsotherinfo = New ADODB.Recordset
                                rsotherinfo = BalanceRecalc.RunSqlQueryReturn(sSql1, 1)
                                If rsotherinfo.RecordCount > 0 Then
                                    While rsotherinfo.EOF = False

                                        If Len(Trim(rsotherinfo.Fields("opt").Value)) > 0 Then
                                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(rsotherinfo.Fields("opt").Value)
                                            InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                            lvItem = New ListViewItem(tmpRvcollen)
                                            lvItem.ForeColor = Color.Chocolate
                                            lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                            MastList.Items.Add(lvItem)
                                        End If

                                        rsotherinfo.MoveNext()
                                    End While
                                End If

                                rs_Ledger2.MoveNext()
                            End While

                        End If


                        ' Only the first cost-center entry (lowest srno) of the voucher is shown.
                        ' A NULL name still adds a line, with an empty Account slot.
                        If ReportFilters(12) = "Y" Then

                            sSql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & oldloopcode & " order by srno"
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                            If rs_Ledger2.RecordCount > 0 Then
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                If IsDBNull(rs_Ledger2.Fields("CCName").Value) = False Then
                                    tmpRvcollen(3 + cntcol) = "Cost Center : " & rs_Ledger2.Fields("CCName").Value
                                End If

                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)

                            End If

                        End If

                        ' The purchase bill number and date come from the voucher header only when
                        ' the finished voucher is a Purchase or MaterialReceipt. Other voucher
                        ' types return no row and add nothing.
                        If ReportFilters(14) = "Y" Then

                            sSql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & enVchType.Purchase & "," & enVchType.MaterialReceipt & ") and vchcode=" & oldloopcode & " "

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("PurcBillDate").Value))
                                Else
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & Format(rs_Ledger2.Fields("PurcBillDate").Value, "dd-MM-yyyy")
                                End If

                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                                rs_Ledger2.MoveNext()
                            End While

                        End If


                    End If

                    ' The current row now becomes the previous voucher for the next flush. This
                    ' happens even for zero-amount rows that print nothing, so their voucher still
                    ' gets its detail lines.
                    oldloopcode = rs_Ledger.Fields("vchcode").Value
                    vnVchAmt = rs_Ledger.Fields("Mastercode1").Value
                    Oldseriescode = rs_Ledger.Fields("seriescode").Value
                    oldVchType = rs_Ledger.Fields("vchtype").Value
                    oldsrno = pdcCntPrint

                    PdcDate = ""
                    pdcCnt = 0

                    ' pdcCnt is reset on every row, so at the flush it reflects only the last row
                    ' read for the voucher. A voucher counts as PDC when that row's t3 is exactly
                    ' "PDC".
                    If IsDBNull(rs_Ledger.Fields("t3").Value) = False Then
                        If rs_Ledger.Fields("t3").Value = "PDC" Then
                            pdcCnt = 1
                        End If
                    End If

                    If IsDBNull(rs_Ledger.Fields("pdcDate").Value) = False Then
                        PdcDate = FormatAltCalendarDate(CDate(rs_Ledger.Fields("PdcDate").Value))
                    End If


                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""


                    ' A row adds a main line only when its amount, after FR with the currency
                    ' decimals, is non-zero. A NULL amount is treated the same as zero. Such rows
                    ' still update the previous-voucher state above.
                    Dim vchamtnew As Double
                    vchamtnew = 0

                    If IsDBNull(rs_Ledger.Fields("Vchamt").Value) = False Then
                        vchamtnew = FR(rs_Ledger.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    If vchamtnew <> 0 Then

                        ' Only the first printed line of a voucher shows the date, type, number
                        ' and marker. Later lines of the same voucher blank those slots, so the
                        ' voucher reads as one block.
                        If PreVchAmtBill2 <> rs_Ledger.Fields("vchcode").Value Then

                            If ReportFilters(16) = "Y" Then
                                If rs_Ledger.Fields("Vchaproval").Value = 0 And rs_Ledger.Fields("Vchaproval1").Value <> 0 Then
                                    tmpRvcollen(0) = "*"
                                End If
                            End If

                            If IsDBNull(rs_Ledger.Fields("dated").Value) = False Then
                                ' A trailing "*" on the date flags a PDC voucher. The separate PDC
                                ' Date line follows at the flush.
                                If pdcCnt = 1 Then
                                    If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                        tmpRvcollen(0 + cntcol) = FormatAltCalendarDate(CDate(rs_Ledger.Fields("dated").Value)) & "*"
                                    Else
                                        tmpRvcollen(0 + cntcol) = Format(rs_Ledger.Fields("dated").Value, "dd-MM-yyyy") & "*"
                                    End If
                                Else
                                    If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                        tmpRvcollen(0 + cntcol) = FormatAltCalendarDate(CDate(rs_Ledger.Fields("dated").Value))
                                    Else
                                        tmpRvcollen(0 + cntcol) = Format(rs_Ledger.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                End If

                            End If

                            If IsDBNull(rs_Ledger.Fields("vchtypename").Value) = False Then
                                tmpRvcollen(1 + cntcol) = rs_Ledger.Fields("vchtypename").Value
                            End If
                            If IsDBNull(rs_Ledger.Fields("vchno").Value) = False Then
                                tmpRvcollen(2 + cntcol) = Trim(rs_Ledger.Fields("vchno").Value)
                            End If

                        Else
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = ""

                        End If

                        PreVchAmtBill2 = rs_Ledger.Fields("vchcode").Value 'reset value

                        Oldseriescode = rs_Ledger.Fields("seriescode").Value
                        oldVchType = rs_Ledger.Fields("vchtype").Value
                        oldsrno = pdcCntPrint

                        If IsDBNull(PrevmasterRComm) = False Then
                            tmpRvcollen(3 + cntcol) = PrevmasterRComm
                        End If


                        ' Debit and credit are split by sign. A negative amount fills Debit with
                        ' its absolute value, a positive one fills Credit, and the other column
                        ' gets a single space. Throw_Total_Footer keeps each total as text, and a
                        ' blank entry is first set to 0 so CDbl can parse it. Example: debits of
                        ' -200 and -300 leave the Debit total at 500.
                        If IsDBNull(rs_Ledger.Fields("Vchamt").Value) = False Then
                            If rs_Ledger.Fields("Vchamt").Value < 0 Then
                                tmpRvcollen(4 + cntcol) = FR(rs_Ledger.Fields("Vchamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(4 + cntcol))) = 0 Then Throw_Total_Footer(4 + cntcol) = 0
                                Throw_Total_Footer(4 + cntcol) = FR(CDbl(Throw_Total_Footer(4 + cntcol)) + CDbl(rs_Ledger.Fields("Vchamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                tmpRvcollen(5 + cntcol) = " "
                            Else
                                tmpRvcollen(4 + cntcol) = " "
                                tmpRvcollen(5 + cntcol) = FR(rs_Ledger.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5 + cntcol))) = 0 Then Throw_Total_Footer(5 + cntcol) = 0
                                Throw_Total_Footer(5 + cntcol) = FR(CDbl(Throw_Total_Footer(5 + cntcol)) + CDbl(rs_Ledger.Fields("Vchamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If

                            ' The signed amount is added to the running balance, so debits push it
                            ' negative. Example: an opening of -500 (500 Dr.) becomes -700 (700
                            ' Dr.) after a -200 line, then 300 (300 Cr.) after a +1000 line. The
                            ' footer label is rewritten on every printed line, so it ends at the
                            ' last balance.
                            lngAmt = lngAmt + CDbl(rs_Ledger.Fields("Vchamt").Value)
                        End If

                        If Lable11.Text = "Show DrCr" Then
                            tmpRvcollen(6 + cntcol) = FR(lngAmt, DefaultInfoSettings.CurrencyDecimalPlace) & ""
                            Lbl_Footer4.Text = "Closing Amt. : " & tmpRvcollen(6 + cntcol)
                        Else
                            If lngAmt < 0 Then
                                tmpRvcollen(6 + cntcol) = FR(lngAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                                Lbl_Footer4.Text = "Closing Amt. : " & tmpRvcollen(6 + cntcol)
                            Else
                                tmpRvcollen(6 + cntcol) = FR(lngAmt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                                Lbl_Footer4.Text = "Closing Amt. : " & tmpRvcollen(6 + cntcol)
                            End If
                        End If

                        ' cnt starts at 7, and slots 7 and 8 get a space without the cntcol shift,
                        ' after which cnt is 9. With cntcol 0 these are the two interest columns.
                        ' The reconcile, remark and narration slots then follow at cnt + cntcol.
                        Dim cnt As Integer = 7
                        tmpRvcollen(cnt) = " " : cnt = cnt + 1
                        tmpRvcollen(cnt) = " " : cnt = cnt + 1

                        ' Reconcile shows "Yes" only for a vv22 of -1. Any other value, and NULL,
                        ' shows "No". cnt moves past the remark slot even when tt22 is NULL, which
                        ' keeps the narration column aligned.
                        If ReportFilters(10) = "Y" Then

                            If IsDBNull(rs_Ledger.Fields("vv22").Value) = False Then
                                If rs_Ledger.Fields("vv22").Value = -1 Then
                                    tmpRvcollen(cnt + cntcol) = "Yes" : cnt = cnt + 1
                                Else
                                    tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                                End If
                            Else

                                tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                            End If
                            If IsDBNull(rs_Ledger.Fields("tt22").Value) = False Then
                                tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("tt22").Value
                            End If
                            cnt = cnt + 1
                        End If
                        ' The short narration prefers the line's own T1 and falls back to the
                        ' first line of the opposite side. A debit (negative) line tries draNarr,
                        ' then CraNarr2; a credit line tries CraNarr, then draNarr2. Each fallback
                        ' is tried only while the slot is still blank.
                        If ReportFilters(6) = "Y" Then

                            If rs_Ledger.Fields("Vchamt").Value < 0 Then
                                If Len(Trim(tmpRvcollen(cnt + cntcol))) = 0 Then
                                    If IsDBNull(rs_Ledger.Fields("draNarr").Value) = False Then
                                        tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("draNarr").Value
                                    End If
                                End If
                                If Len(Trim(tmpRvcollen(cnt + cntcol))) = 0 Then
                                    If IsDBNull(rs_Ledger.Fields("CraNarr2").Value) = False Then
                                        tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("CraNarr2").Value
                                    End If
                                End If
                            Else
                                If Len(Trim(tmpRvcollen(cnt + cntcol))) = 0 Then
                                    If IsDBNull(rs_Ledger.Fields("CraNarr").Value) = False Then
                                        tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("CraNarr").Value
                                    End If
                                End If
                                If Len(Trim(tmpRvcollen(cnt + cntcol))) = 0 Then
                                    If IsDBNull(rs_Ledger.Fields("draNarr2").Value) = False Then
                                        tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("draNarr2").Value
                                    End If
                                End If
                            End If
                        End If

                        InsertInList(MastList, tmpRvcollen, rs_Ledger.Fields("Vchcode").Value, 1, 1, 1, 0)

                        ' Unapproved lines are drawn in maroon to match the "*" in the marker
                        ' column and the footer legend set at the end. Every other main line keeps
                        ' the default colour. Each main line is tagged
                        ' "vchcode;seriescode;vchtype;srno;dated;".
                        If ReportFilters(16) = "Y" Then
                            If rs_Ledger.Fields("Vchaproval").Value = 0 And rs_Ledger.Fields("Vchaproval1").Value <> 0 Then
                                lvItem = New ListViewItem(tmpRvcollen)

                                lvItem.Tag = rs_Ledger.Fields("Vchcode").Value & ";" & rs_Ledger.Fields("seriescode").Value & ";" & rs_Ledger.Fields("vchtype").Value & ";" & pdcCntPrint & ";" & rs_Ledger.Fields("dated").Value & ";"
                                lvItem.ForeColor = Color.Maroon
                                MastList.Items.Add(lvItem)
                            Else
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.Tag = rs_Ledger.Fields("Vchcode").Value & ";" & rs_Ledger.Fields("seriescode").Value & ";" & rs_Ledger.Fields("vchtype").Value & ";" & pdcCntPrint & ";" & rs_Ledger.Fields("dated").Value & ";"
                                MastList.Items.Add(lvItem)
                            End If
                        Else
                            lvItem = New ListViewItem(tmpRvcollen)
                            lvItem.Tag = rs_Ledger.Fields("Vchcode").Value & ";" & rs_Ledger.Fields("seriescode").Value & ";" & rs_Ledger.Fields("vchtype").Value & ";" & pdcCntPrint & ";" & rs_Ledger.Fields("dated").Value & ";"
                            MastList.Items.Add(lvItem)
                        End If

                    End If
                    rs_Ledger.MoveNext()

                End While

                ' The last voucher never sees a vchcode change that would trigger its flush. The
                ' same detail steps therefore run once more here for oldloopcode. They run even if
                ' every row of the period had a zero amount.
                If pdcCnt = 1 Then

                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                    tmpRvcollen(3 + cntcol) = "PDC Date : " & PdcDate

                    InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                    lvItem = New ListViewItem(tmpRvcollen)
                    lvItem.ForeColor = Color.Chocolate
                    lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                    MastList.Items.Add(lvItem)
                End If


                If ReportFilters(5) = "Y" Then

                    Lang_StrNarr1 = ""
                    Lang_StrNarr2 = ""
                    sSql = "select narration1,narration2 from tran1 where  vchcode = " & oldloopcode & " "
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False
                        If IsDBNull(rs_Ledger2.Fields("narration1").Value) = False Then
                            Lang_StrNarr1 = rs_Ledger2.Fields("narration1").Value
                        End If
                        If IsDBNull(rs_Ledger2.Fields("narration2").Value) = False Then
                            Lang_StrNarr2 = rs_Ledger2.Fields("narration2").Value
                        End If
                        rs_Ledger2.MoveNext()
                    End While
                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                    If Len(Trim(Lang_StrNarr1)) > 0 Then
                        tmpRvcollen(3 + cntcol) = Lang_StrNarr1
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                    End If
                    If Len(Trim(Lang_StrNarr2)) > 0 Then
                        tmpRvcollen(3 + cntcol) = Lang_StrNarr2
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                    End If

                End If


                ' These are the same item lines as in the in-loop flush. Here, item lines are
                ' recognised by a trantype literal of 1.
                If ReportFilters(8) = "Y" Then
                    sSql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                    sSql = sSql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                    sSql = sSql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                    sSql = sSql & " from tran2 where vchcode= " & oldloopcode & "  and trantype in (1,2) order by trantype,srno"

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False

                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                        Lang_StrPrint = ""
                        amtQty = 0 : ratePerunitQty = 0

                        If IsDBNull(rs_Ledger2.Fields("ItemName").Value) = False Then
                            Lang_StrPrint = rs_Ledger2.Fields("ItemName").Value
                        End If

                        If rs_Ledger2.Fields("trantype").Value = 1 Then

                            If IsDBNull(rs_Ledger2.Fields("v145").Value) = False Then
                                amtQty = rs_Ledger2.Fields("v145").Value
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If

                                If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If

                            End If

                            Lang_StrPrint = Lang_StrPrint & " : " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace)
                            If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                If amtQty <> 0 Then
                                    ratePerunitQty = rs_Ledger2.Fields("v151").Value / amtQty
                                End If
                            End If

                            Lang_StrPrint = Lang_StrPrint & " @ " & FR(ratePerunitQty, DefaultInfoSettings.CurrencyDecimalPlace)


                            If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & " = " & FR(rs_Ledger2.Fields("v151").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If


                        ElseIf rs_Ledger2.Fields("trantype").Value = enDetailSrNoType.AddLessAmt Then

                            If rs_Ledger2.Fields("v7").Value = 0 Then
                                Lang_StrPrint = Lang_StrPrint & " " & FR(rs_Ledger2.Fields("v1").Value + rs_Ledger2.Fields("v2").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                            ElseIf rs_Ledger2.Fields("v7").Value <> 0 Then

                                If IsDBNull(rs_Ledger2.Fields("v7").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & " @ " & FR(rs_Ledger2.Fields("v7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If

                                If IsDBNull(rs_Ledger2.Fields("v3").Value) = False Then
                                    If rs_Ledger2.Fields("v3").Value < 0 Then
                                        Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    Else
                                        Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If

                            End If

                        End If
                        tmpRvcollen(3 + cntcol) = Lang_StrPrint
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate

                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)

                        rs_Ledger2.MoveNext()

                    End While
                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                    sSql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & oldloopcode & "  and trantype in (1)  group by vchcode,vchtype "

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False
                        amtQty = 0
                        If IsDBNull(rs_Ledger2.Fields("totalqty").Value) = False Then
                            amtQty = rs_Ledger2.Fields("totalqty").Value
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If

                            If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If

                        End If
                        tmpRvcollen(3 + cntcol) = "**** Total Qty = " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace) & " Unit : Amt. = " & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)


                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate

                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)


                        rs_Ledger2.MoveNext()
                    End While

                End If



                If ReportFilters(9) = "Y" Then


                    ' In this final flush the bill-wise query matches mastercode against the
                    ' vSubAcc tail, that is, the account or its sub-account list itself. The
                    ' in-loop flush uses the previous row's account code instead.
                    sSql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & oldloopcode & " and mastercode " & vSubAcc & " "

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                        Lang_StrPrint = ""
                        If IsDBNull(rs_Ledger2.Fields("method").Value) = False Then
                            Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("method").Value & " : "
                        End If
                        If IsDBNull(rs_Ledger2.Fields("refno").Value) = False Then
                            Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("refno").Value & " Amt. "
                        End If
                        If rs_Ledger2.Fields("dc").Value = enDrCr.Dr Then
                            If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                            End If
                        Else
                            If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                            End If
                        End If
                        If IsDBNull(rs_Ledger2.Fields("duedate").Value) = False Then
                            If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                Lang_StrPrint = Lang_StrPrint & " Due Date : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("duedate").Value)) & " ; "
                            Else
                                Lang_StrPrint = Lang_StrPrint & " Due Date : " & Format(rs_Ledger2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                            End If

                        End If
                        tmpRvcollen(3 + cntcol) = Lang_StrPrint




                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                        rs_Ledger2.MoveNext()
                    End While
                End If

                If ReportFilters(7) = "Y" Then

                    sSql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & oldloopcode & " )"
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                    Dim opno As String
                    opno = "aaaaaaaaaa"
                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                        opno = "op" & rs_Ledger2.Fields("srno").Value


                        Dim sSql1 As String
                        sSql1 = "select " & opno & " as opt from  vchotherinfo  where  vchcode=" & oldloopcode & "  "

                        Dim rsotherinfo As ADODB.Recordset
                        rsotherinfo = New ADODB.Recordset
                        rsotherinfo = BalanceRecalc.RunSqlQueryReturn(sSql1, 1)
                        If rsotherinfo.RecordCount > 0 Then
                            While rsotherinfo.EOF = False

                                If Len(Trim(rsotherinfo.Fields("opt").Value)) > 0 Then
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(rsotherinfo.Fields("opt").Value)
                                    InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                    lvItem = New ListViewItem(tmpRvcollen)
                                    lvItem.ForeColor = Color.Chocolate
                                    lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                    MastList.Items.Add(lvItem)
                                End If

                                rsotherinfo.MoveNext()
                            End While
                        End If

                        rs_Ledger2.MoveNext()
                    End While

                End If


                ' In this final flush the purchase bill lines are gated by ReportFilters(10) and
                ' come before the cost-center line. The last voucher's notes can therefore appear
                ' in a different order from earlier vouchers.
                If ReportFilters(10) = "Y" Then

                    sSql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & enVchType.Purchase & "," & enVchType.MaterialReceipt & ") and vchcode=" & oldloopcode & " "

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                        If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("PurcBillDate").Value))
                        Else
                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & Format(rs_Ledger2.Fields("PurcBillDate").Value, "dd-MM-yyyy")
                        End If

                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                        rs_Ledger2.MoveNext()
                    End While

                End If


                If ReportFilters(12) = "Y" Then

                    sSql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & oldloopcode & " order by srno"
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                    If rs_Ledger2.RecordCount > 0 Then
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                        If IsDBNull(rs_Ledger2.Fields("CCName").Value) = False Then
                            tmpRvcollen(3 + cntcol) = "Cost Center : " & rs_Ledger2.Fields("CCName").Value
                        End If

                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)

                    End If

                End If

            End If

        ElseIf ReportFilters(4) = "Full Voucher Details" Then


            ' Full Voucher Details self-joins tran2. t3 is a line posted to the account and t2 is
            ' every line of the same voucher, so each voucher touching the account is listed with
            ' all its lines. DISTINCT removes repeats when the account has several lines in one
            ' voucher. dramount, Cramount and Clamount sum v6, v7 and v8 over the account's own
            ' lines in that voucher with the same trantype and date.
            sSql = " select distinct t2.dated, t2.SeriesCode, t2.vchno, t2.t1, t2.v22, t2.t22, t2.vchcode, t2.vchtype,t3.mastercode1 as AccCode, t2.mastercode1, t2.t3, t2.srno, t2.v3, t2.v8,tran1.Dated2 as pdcDate"
            sSql = sSql & ", (select top 1 printname from master1 where mastertype=21 and code<5000 and v1=t2.vchtype   ) as vchtypename"
            ' partyname is the account of each t2 line and is shown with that line's own amount.
            sSql = sSql & ", (select top 1 Name from master1 where code=t2.mastercode1) as partyname"
            sSql = sSql & ", (select sum(t1.v6) from tran2 as t1  where t1.mastercode1 = t3.mastercode1  and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as dramount"
            sSql = sSql & ", (select sum(t1.v7) from tran2 as t1  where t1.mastercode1 = t3.mastercode1 and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as Cramount"
            sSql = sSql & ", (select sum(t1.v8) from tran2 as t1  where t1.mastercode1 = t3.mastercode1 and t1.vchcode=t2.vchcode and t1.trantype=t2.trantype and t1.dated = t2.dated  ) as Clamount "
            sSql = sSql & " from ((tran2 as t2"
            sSql = sSql & " left join tran2 as t3 on t3.vchcode = t2.vchcode)"
            sSql = sSql & " left join tran1  on tran1.vchcode = t2.vchcode)"
            sSql = sSql & "   where "
            ' The account, sub-account, reconcile and v24 conditions are tested on t3, the
            ' account's line. The branch, date and PDC conditions apply to t2, and the approval
            ' condition applies to the voucher header.
            sSql = sSql & "   t3.mastercode1  " & vSubAcc & " And t2.trantype in (0,1000,2000) " & sql_Branch

            If ReportFilters(11) = "Reconciled Entries" Then
                sSql = sSql & " and t3.v22 in(-1,1) "
            ElseIf ReportFilters(11) = "Un-Reconciled Entries" Then
                sSql = sSql & " and (t3.v22 not in(-1,1) or t3.v22 is null) "
            End If

            If vMaster.Trim <> "" Then
                sSql = sSql & "and t3.v24 " & vMaster
            End If
            ' BETWEEN is inclusive at both ends, matching the >= and <= bounds of the other
            ' layout.
            sSql = sSql & " and t2.dated Between   " & CDTS(CDate(ReportFilters(1)), 0, False) & "   and  " & CDTS(CDate(ReportFilters(2)), 0, False) & "   "
            If ReportFilters(15) = "N" Then
                sSql = sSql & " and  ( t2.t3 not like  'PDC'  or t2.t3 is null )    "
            End If

            If ReportFilters(16) <> "Y" Then
                sSql = sSql & "  and (tran1.Approvalstatus = 0 or tran1.v40 <> 0) "
            End If

            ' Rows are ordered by date, type and number, then vchcode and srno. A voucher's lines
            ' stay together as long as date, type and number identify one voucher, because the
            ' flush again triggers only on a vchcode change.
            sSql = sSql & " order by t2.dated,t2.vchtype,t2.vchno,t2.vchcode,t2.srno "

            rs_Ledger = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
            ' These names repeat the declarations of the other layout. Each branch of the If has
            ' its own block scope, so they are separate variables.
            Dim oldloopcode, Oldseriescode, oldVchType, oldsrno As Long
            oldloopcode = -9999
            Oldseriescode = -9999
            oldVchType = -9999
            oldsrno = -9999

            Dim Lang_StrPrint, Lang_StrNarr1, Lang_StrNarr2, PdcDate As String

            Lang_StrPrint = ""
            Lang_StrNarr1 = ""
            Lang_StrNarr2 = ""

            Dim amtQty, ratePerunitQty As Double
            Dim pdcCntPrint As Integer

            ratePerunitQty = 0
            amtQty = 0
            pdcCntPrint = 0
            PdcDate = ""

            Dim vnVchAmt As Double
            vnVchAmt = 0

            Dim rs_Ledger2 As New ADODB.Recordset

            MastList.BeginUpdate()

            If rs_Ledger.RecordCount > 0 Then
                While rs_Ledger.EOF = False

                    If AppGlobals.reportAbort = True Then
                        GoTo AbortLedger
                    End If

                    PrgressBar.Value = (ReportRowCount / rs_Ledger.RecordCount) * 100

                    ReportRowCount = ReportRowCount + 1


                    Dim PartyNarr As String

                    ' This is the same flush as in the other layout, with two differences. Here
                    ' pdcCntPrint is a 0/1 flag for the previous row. The bill-wise query uses
                    ' vnVchAmt, which holds the previous row's AccCode.
                    If oldloopcode <> rs_Ledger.Fields("vchcode").Value And oldloopcode <> -9999 Then

                        If pdcCntPrint = 1 Then
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                            tmpRvcollen(3 + cntcol) = "PDC Date : " & PdcDate

                            InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                            lvItem = New ListViewItem(tmpRvcollen)
                            lvItem.ForeColor = Color.Chocolate
                            lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                            MastList.Items.Add(lvItem)
                        End If


                        If ReportFilters(5) = "Y" Then

                            Lang_StrNarr1 = ""
                            Lang_StrNarr2 = ""
                            sSql = "select narration1,narration2 from tran1 where  vchcode = " & oldloopcode & " "
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                            While rs_Ledger2.EOF = False
                                If IsDBNull(rs_Ledger2.Fields("narration1").Value) = False Then
                                    Lang_StrNarr1 = rs_Ledger2.Fields("narration1").Value
                                End If
                                If IsDBNull(rs_Ledger2.Fields("narration2").Value) = False Then
                                    Lang_StrNarr2 = rs_Ledger2.Fields("narration2").Value
                                End If
                                rs_Ledger2.MoveNext()
                            End While

                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                            If Len(Trim(Lang_StrNarr1)) > 0 Then
                                tmpRvcollen(3 + cntcol) = Lang_StrNarr1
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                            End If
                            If Len(Trim(Lang_StrNarr2)) > 0 Then
                                tmpRvcollen(3 + cntcol) = Lang_StrNarr2
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                            End If

                        End If


                        If ReportFilters(8) = "Y" Then
                            sSql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                            sSql = sSql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                            sSql = sSql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                            sSql = sSql & " from tran2 where vchcode= " & oldloopcode & "  and trantype in (1,2) order by trantype,srno"

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                                Lang_StrPrint = ""


                                ratePerunitQty = 0 : amtQty = 0

                                If IsDBNull(rs_Ledger2.Fields("ItemName").Value) = False Then
                                    Lang_StrPrint = rs_Ledger2.Fields("ItemName").Value
                                End If

                                If rs_Ledger2.Fields("trantype").Value = 1 Then

                                    If IsDBNull(rs_Ledger2.Fields("v145").Value) = False Then
                                        amtQty = rs_Ledger2.Fields("v145").Value

                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If

                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                            amtQty = rs_Ledger2.Fields("v145").Value * -1
                                        End If
                                        If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                            amtQty = rs_Ledger2.Fields("v145").Value
                                        End If

                                    End If

                                    Lang_StrPrint = Lang_StrPrint & " : " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If amtQty <> 0 AndAlso IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                        ratePerunitQty = rs_Ledger2.Fields("v151").Value / amtQty
                                    End If

                                    Lang_StrPrint = Lang_StrPrint & " @ " & FR(ratePerunitQty, DefaultInfoSettings.CurrencyDecimalPlace)


                                    If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & " = " & FR(rs_Ledger2.Fields("v151").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If

                                ElseIf rs_Ledger2.Fields("trantype").Value = enDetailSrNoType.AddLessAmt Then

                                    If rs_Ledger2.Fields("v7").Value = 0 Then
                                        Lang_StrPrint = Lang_StrPrint & " " & FR(rs_Ledger2.Fields("v1").Value + rs_Ledger2.Fields("v2").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                    ElseIf rs_Ledger2.Fields("v7").Value <> 0 Then

                                        If IsDBNull(rs_Ledger2.Fields("v7").Value) = False Then
                                            Lang_StrPrint = Lang_StrPrint & " @ " & FR(rs_Ledger2.Fields("v7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If

                                        If IsDBNull(rs_Ledger2.Fields("v3").Value) = False Then
                                            If rs_Ledger2.Fields("v3").Value < 0 Then
                                                Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                            Else
                                                Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                            End If
                                        End If
                                    End If


                                End If
                                tmpRvcollen(3 + cntcol) = Lang_StrPrint
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)


                                rs_Ledger2.MoveNext()

                            End While
                            tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                            sSql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & oldloopcode & "  and trantype in (1)  group by vchcode,vchtype "

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                            While rs_Ledger2.EOF = False
                                amtQty = 0
                                If IsDBNull(rs_Ledger2.Fields("totalqty").Value) = False Then
                                    amtQty = rs_Ledger2.Fields("totalqty").Value

                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If

                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                                    End If
                                    If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                        amtQty = rs_Ledger2.Fields("totalqty").Value
                                    End If

                                End If

                                tmpRvcollen(3 + cntcol) = "**** Total Qty = " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace) & " Unit : Amt. = " & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate

                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)

                                rs_Ledger2.MoveNext()
                            End While
                        End If


                        ' Bill-wise lines for the finished voucher are filtered by vnVchAmt, which
                        ' in this layout is the account's own code from t3 rather than the line's
                        ' account.
                        If ReportFilters(9) = "Y" Then
                            sSql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & oldloopcode & " and mastercode=" & vnVchAmt & " "

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                                Lang_StrPrint = ""
                                If IsDBNull(rs_Ledger2.Fields("method").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("method").Value & " : "
                                End If
                                If IsDBNull(rs_Ledger2.Fields("refno").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("refno").Value & " Amt. "
                                End If
                                If rs_Ledger2.Fields("dc").Value = enDrCr.Dr Then
                                    If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                                    End If
                                Else
                                    If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                        Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                                    End If
                                End If
                                If IsDBNull(rs_Ledger2.Fields("duedate").Value) = False Then
                                    If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                        Lang_StrPrint = Lang_StrPrint & " Due Date : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("duedate").Value)) & " ; "
                                    Else
                                        Lang_StrPrint = Lang_StrPrint & " Due Date : " & Format(rs_Ledger2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                                    End If

                                End If
                                tmpRvcollen(3 + cntcol) = Lang_StrPrint


                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Blue
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                                rs_Ledger2.MoveNext()
                            End While
                        End If

                        If ReportFilters(7) = "Y" Then

                            sSql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & oldloopcode & " )"
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                            Dim opno As String
                            opno = "aaaaaaaaaa"
                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                opno = "op" & rs_Ledger2.Fields("srno").Value


                                Dim sSql1 As String
                                sSql1 = "select " & opno & " as opt from  vchotherinfo  where  vchcode=" & oldloopcode & "  "

                                Dim rsotherinfo As ADODB.Recordset
                                rsotherinfo = New ADODB.Recordset
                                rsotherinfo = BalanceRecalc.RunSqlQueryReturn(sSql1, 1)
                                If rsotherinfo.RecordCount > 0 Then
                                    While rsotherinfo.EOF = False

                                        If Len(Trim(rsotherinfo.Fields("opt").Value)) > 0 Then
                                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(rsotherinfo.Fields("opt").Value)
                                            InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                            lvItem = New ListViewItem(tmpRvcollen)
                                            lvItem.ForeColor = Color.Chocolate
                                            lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                            MastList.Items.Add(lvItem)

                                        End If

                                        rsotherinfo.MoveNext()
                                    End While
                                End If




                                rs_Ledger2.MoveNext()
                            End While

                        End If


                        If ReportFilters(12) = "Y" Then

                            sSql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & oldloopcode & " order by srno"
                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                            If rs_Ledger2.RecordCount > 0 Then
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                If IsDBNull(rs_Ledger2.Fields("CCName").Value) = False Then
                                    tmpRvcollen(3 + cntcol) = "Cost Center : " & rs_Ledger2.Fields("CCName").Value
                                End If

                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)

                            End If

                        End If


                        If ReportFilters(14) = "Y" Then

                            sSql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & enVchType.Purchase & "," & enVchType.MaterialReceipt & ") and  vchcode=" & oldloopcode & " "

                            rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                            While rs_Ledger2.EOF = False
                                tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                                If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("PurcBillDate").Value))
                                Else
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & Format(rs_Ledger2.Fields("PurcBillDate").Value, "dd-MM-yyyy")
                                End If


                                InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                lvItem = New ListViewItem(tmpRvcollen)
                                lvItem.ForeColor = Color.Chocolate
                                lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                MastList.Items.Add(lvItem)
                                rs_Ledger2.MoveNext()
                            End While

                        End If


                    End If


                    ' Every row of this layout adds a list line, including continuation lines, so
                    ' the scratch row is blanked first.
                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                    PartyNarr = ""

                    pdcCntPrint = 0

                    ' PdcDate is kept as the raw pdcDate value converted to text, and only for PDC
                    ' rows. It feeds the PDC Date line at the next flush.
                    If IsDBNull(rs_Ledger.Fields("t3").Value) = False Then
                        If rs_Ledger.Fields("t3").Value = "PDC" Then
                            pdcCntPrint = 1
                        End If
                    End If

                    PdcDate = ""
                    If pdcCntPrint = 1 Then
                        If IsDBNull(rs_Ledger.Fields("pdcDate").Value) = False Then
                            PdcDate = rs_Ledger.Fields("pdcDate").Value
                        End If
                    End If

                    ' The first line of a new voucher carries the date (with "*" for PDC), the
                    ' short type name from Vchtype2ShortName and the number. It also carries the
                    ' account's debit, credit and running balance for the whole voucher. Later
                    ' lines of the same voucher fall to the Else branch and show only the party
                    ' and its amount.
                    If oldloopcode <> rs_Ledger.Fields("vchcode").Value Then

                        If IsDBNull(rs_Ledger.Fields("dated").Value) = False Then
                            If pdcCntPrint = 1 Then
                                If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                    tmpRvcollen(0 + cntcol) = FormatAltCalendarDate(CDate(rs_Ledger.Fields("dated").Value)) & "*"
                                Else
                                    tmpRvcollen(0 + cntcol) = Format(rs_Ledger.Fields("dated").Value, "dd-MM-yyyy") & "*"
                                End If
                            Else
                                If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                    tmpRvcollen(0 + cntcol) = FormatAltCalendarDate(CDate(rs_Ledger.Fields("dated").Value))
                                Else
                                    tmpRvcollen(0 + cntcol) = Format(rs_Ledger.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                            End If
                        End If

                        If IsDBNull(rs_Ledger.Fields("vchtype").Value) = False Then
                            tmpRvcollen(1 + cntcol) = MasterData.Vchtype2ShortName(CLng(rs_Ledger.Fields("vchtype").Value))
                        End If

                        If IsDBNull(rs_Ledger.Fields("vchno").Value) = False Then
                            tmpRvcollen(2 + cntcol) = Trim(rs_Ledger.Fields("vchno").Value)
                        End If

                        If IsDBNull(rs_Ledger.Fields("partyname").Value) = False Then
                            PartyNarr = rs_Ledger.Fields("partyname").Value
                        End If

                        ' The party text shows the line's own v8 with a side marker: -250 becomes
                        ' "Name : 250 Dr." and 250 becomes "Name : 250 Cr.".
                        If rs_Ledger.Fields("v8").Value < 0 Then
                            PartyNarr = PartyNarr & " : " & FR(rs_Ledger.Fields("v8").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            PartyNarr = PartyNarr & " : " & FR(rs_Ledger.Fields("v8").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If
                        tmpRvcollen(3 + cntcol) = PartyNarr

                        ' Debit and Credit come from the account's summed v6 and v7 for the
                        ' voucher, not from the sign of v8. They are totalled in
                        ' Throw_Total_Footer the same way as in the other layout.
                        If IsDBNull(rs_Ledger.Fields("dramount").Value) = False Then
                            tmpRvcollen(4 + cntcol) = FR(rs_Ledger.Fields("dramount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4 + cntcol))) = 0 Then Throw_Total_Footer(4 + cntcol) = 0
                            Throw_Total_Footer(4 + cntcol) = FR(CDbl(Throw_Total_Footer(4 + cntcol)) + CDbl(rs_Ledger.Fields("dramount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If IsDBNull(rs_Ledger.Fields("Cramount").Value) = False Then
                            tmpRvcollen(5 + cntcol) = FR(rs_Ledger.Fields("Cramount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5 + cntcol))) = 0 Then Throw_Total_Footer(5 + cntcol) = 0
                            Throw_Total_Footer(5 + cntcol) = FR(CDbl(Throw_Total_Footer(5 + cntcol)) + CDbl(rs_Ledger.Fields("Cramount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ' The balance moves once per voucher, by the summed v8. Example: the
                        ' account has lines of -100 and -50 in one voucher, so Clamount is -150
                        ' and an opening of 0 becomes "150 Dr.".
                        If IsDBNull(rs_Ledger.Fields("Clamount").Value) = False Then
                            lngAmt = lngAmt + CDbl(rs_Ledger.Fields("Clamount").Value)
                        End If

                        If lngAmt < 0 Then
                            tmpRvcollen(6 + cntcol) = FR(lngAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            Lbl_Footer4.Text = "Closing Amt. : " & FR(lngAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            tmpRvcollen(6 + cntcol) = FR(lngAmt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            Lbl_Footer4.Text = "Closing Amt. : " & FR(lngAmt, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If

                        ' cnt starts at 7 with no interest blanks. With ReportFilters(10) = "Y",
                        ' the reconcile value goes to slot 7 + cntcol, the remark to 8 + cntcol
                        ' and the narration after them.
                        Dim cnt As Integer = 7


                        If ReportFilters(10) = "Y" Then

                            If IsDBNull(rs_Ledger.Fields("v22").Value) = False Then
                                If rs_Ledger.Fields("v22").Value = -1 Then
                                    tmpRvcollen(cnt + cntcol) = "Yes" : cnt = cnt + 1
                                Else
                                    tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                                End If
                            Else

                                tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                            End If
                            If IsDBNull(rs_Ledger.Fields("t22").Value) = False Then
                                tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("t22").Value
                            End If
                            cnt = cnt + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            ' The short narration here is the line's own t1, with no fallback to
                            ' other lines of the voucher.
                            If IsDBNull(rs_Ledger.Fields("t1").Value) = False Then
                                tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("t1").Value
                            End If

                        End If

                        ' oldsrno takes the srno of the voucher's first listed line and keeps it
                        ' for the later lines, so every line of one voucher carries the same Tag.
                        oldsrno = rs_Ledger.Fields("srno").Value
                    Else
                        ' For a continuation line, date, type and number stay blank. The amount
                        ' and balance slots are emptied so the voucher's figures appear only once.
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = ""
                        If IsDBNull(rs_Ledger.Fields("partyname").Value) = False Then
                            PartyNarr = rs_Ledger.Fields("partyname").Value
                        End If

                        If rs_Ledger.Fields("v8").Value < 0 Then
                            PartyNarr = PartyNarr & " : " & FR(rs_Ledger.Fields("v8").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        Else
                            PartyNarr = PartyNarr & " : " & FR(rs_Ledger.Fields("v8").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If
                        tmpRvcollen(3 + cntcol) = PartyNarr
                        tmpRvcollen(4 + cntcol) = ""
                        tmpRvcollen(5 + cntcol) = ""
                        tmpRvcollen(6 + cntcol) = ""
                        Dim cnt As Integer = 7

                        If ReportFilters(10) = "Y" Then

                            If IsDBNull(rs_Ledger.Fields("v22").Value) = False Then
                                If rs_Ledger.Fields("v22").Value = -1 Then
                                    tmpRvcollen(cnt + cntcol) = "Yes" : cnt = cnt + 1
                                Else
                                    tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                                End If
                            Else
                                tmpRvcollen(cnt + cntcol) = "No" : cnt = cnt + 1
                            End If
                            If IsDBNull(rs_Ledger.Fields("t22").Value) = False Then
                                tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("t22").Value
                            End If
                            cnt = cnt + 1
                        End If
                        If ReportFilters(6) = "Y" Then
                            If IsDBNull(rs_Ledger.Fields("t1").Value) = False Then
                                tmpRvcollen(cnt + cntcol) = rs_Ledger.Fields("t1").Value
                            End If
                        End If

                    End If
                    ' vnVchAmt takes AccCode, the account's own code from t3, which the bill-wise
                    ' flush then uses as mastercode.
                    oldloopcode = rs_Ledger.Fields("vchcode").Value
                    vnVchAmt = rs_Ledger.Fields("AccCode").Value
                    Oldseriescode = rs_Ledger.Fields("seriescode").Value
                    oldVchType = rs_Ledger.Fields("vchtype").Value
                    ' Lines in this layout get no colour and no unapproved marker. Their Tag has
                    ' four fields, without the date.
                    InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                    lvItem = New ListViewItem(tmpRvcollen)
                    lvItem.Tag = rs_Ledger.Fields("Vchcode").Value & ";" & rs_Ledger.Fields("seriescode").Value & ";" & rs_Ledger.Fields("vchtype").Value & ";" & oldsrno & ";"
                    MastList.Items.Add(lvItem)
                    rs_Ledger.MoveNext()


                End While

                ' This is the final flush for the last voucher, as in the other layout. Here the
                ' bill-wise query uses vnVchAmt, and the purchase bill block is gated by
                ' ReportFilters(14).
                If pdcCntPrint = 1 Then
                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                    tmpRvcollen(3 + cntcol) = "PDC Date : " & PdcDate

                    InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                    lvItem = New ListViewItem(tmpRvcollen)
                    lvItem.ForeColor = Color.Chocolate
                    lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                    MastList.Items.Add(lvItem)

                End If

                If ReportFilters(5) = "Y" Then

                    Lang_StrNarr1 = ""
                    Lang_StrNarr2 = ""
                    sSql = "select narration1,narration2 from tran1 where  vchcode = " & oldloopcode & " "
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False
                        If IsDBNull(rs_Ledger2.Fields("narration1").Value) = False Then
                            Lang_StrNarr1 = rs_Ledger2.Fields("narration1").Value
                        End If
                        If IsDBNull(rs_Ledger2.Fields("narration2").Value) = False Then
                            Lang_StrNarr2 = rs_Ledger2.Fields("narration2").Value
                        End If
                        rs_Ledger2.MoveNext()
                    End While

                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                    If Len(Trim(Lang_StrNarr1)) > 0 Then
                        tmpRvcollen(3 + cntcol) = Lang_StrNarr1
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                    End If
                    If Len(Trim(Lang_StrNarr2)) > 0 Then
                        tmpRvcollen(3 + cntcol) = Lang_StrNarr2
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                    End If

                End If


                If ReportFilters(8) = "Y" Then
                    sSql = " select v145,v151, v1, v2,v11, v3,trantype,v7,vchtype,"
                    sSql = sSql & " (select name from master1 where code=tran2.mastercode1) as ItemName ,"
                    sSql = sSql & " (select name from master1 where code in (select v1 from master1 where code=tran2.mastercode1)) as unit"
                    sSql = sSql & " from tran2 where vchcode= " & oldloopcode & "  and trantype in (1,2) order by trantype,srno"

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                        Lang_StrPrint = ""


                        ratePerunitQty = 0 : amtQty = 0

                        If IsDBNull(rs_Ledger2.Fields("ItemName").Value) = False Then
                            Lang_StrPrint = rs_Ledger2.Fields("ItemName").Value
                        End If

                        If rs_Ledger2.Fields("trantype").Value = 1 Then

                            If IsDBNull(rs_Ledger2.Fields("v145").Value) = False Then
                                amtQty = rs_Ledger2.Fields("v145").Value

                                If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If

                                If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                    amtQty = rs_Ledger2.Fields("v145").Value * -1
                                End If
                                If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                    amtQty = rs_Ledger2.Fields("v145").Value
                                End If

                            End If

                            Lang_StrPrint = Lang_StrPrint & " : " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace)
                            If amtQty <> 0 AndAlso IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                ratePerunitQty = rs_Ledger2.Fields("v151").Value / amtQty
                            End If

                            Lang_StrPrint = Lang_StrPrint & " @ " & FR(ratePerunitQty, DefaultInfoSettings.CurrencyDecimalPlace)


                            If IsDBNull(rs_Ledger2.Fields("v151").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & " = " & FR(rs_Ledger2.Fields("v151").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            End If


                        ElseIf rs_Ledger2.Fields("trantype").Value = enDetailSrNoType.AddLessAmt Then

                            If rs_Ledger2.Fields("v7").Value = 0 Then
                                Lang_StrPrint = Lang_StrPrint & " " & FR(rs_Ledger2.Fields("v1").Value + rs_Ledger2.Fields("v2").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                            ElseIf rs_Ledger2.Fields("v7").Value <> 0 Then

                                If IsDBNull(rs_Ledger2.Fields("v7").Value) = False Then
                                    Lang_StrPrint = Lang_StrPrint & " @ " & FR(rs_Ledger2.Fields("v7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If

                                If IsDBNull(rs_Ledger2.Fields("v3").Value) = False Then
                                    If rs_Ledger2.Fields("v3").Value < 0 Then
                                        Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    Else
                                        Lang_StrPrint = Lang_StrPrint & " % = " & FR(rs_Ledger2.Fields("v3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                            End If


                        End If
                        tmpRvcollen(3 + cntcol) = Lang_StrPrint
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)


                        rs_Ledger2.MoveNext()

                    End While
                    tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                    sSql = "select sum(v145) as totalqty,vchtype ,sum(v151) as amount from tran2   where vchcode= " & oldloopcode & "  and trantype in (1)  group by vchcode,vchtype "
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                    While rs_Ledger2.EOF = False

                        amtQty = 0
                        If IsDBNull(rs_Ledger2.Fields("totalqty").Value) = False Then
                            amtQty = rs_Ledger2.Fields("totalqty").Value

                            If rs_Ledger2.Fields("vchtype").Value = enVchType.Sales Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.SalesReturn Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.Purchase Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If

                            If rs_Ledger2.Fields("vchtype").Value = enVchType.PurcReturn Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialIssue Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value * -1
                            End If
                            If rs_Ledger2.Fields("vchtype").Value = enVchType.MaterialReceipt Then
                                amtQty = rs_Ledger2.Fields("totalqty").Value
                            End If

                        End If

                        tmpRvcollen(3 + cntcol) = "**** Total Qty = " & FR(amtQty, DefaultInfoSettings.CurrencyDecimalPlace) & " Unit : Amt. = " & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)

                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate

                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)

                        rs_Ledger2.MoveNext()
                    End While

                End If


                If ReportFilters(9) = "Y" Then

                    sSql = "select method,refno,amount,duedate,dc from masteropening where  vchcode=" & oldloopcode & " and mastercode=" & vnVchAmt & " "

                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)


                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                        Lang_StrPrint = ""
                        If IsDBNull(rs_Ledger2.Fields("method").Value) = False Then
                            Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("method").Value & " : "
                        End If
                        If IsDBNull(rs_Ledger2.Fields("refno").Value) = False Then
                            Lang_StrPrint = Lang_StrPrint & rs_Ledger2.Fields("refno").Value & " Amt. "
                        End If
                        If rs_Ledger2.Fields("dc").Value = enDrCr.Dr Then
                            If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr. "
                            End If
                        Else
                            If IsDBNull(rs_Ledger2.Fields("amount").Value) = False Then
                                Lang_StrPrint = Lang_StrPrint & FR(rs_Ledger2.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr. "
                            End If
                        End If
                        If IsDBNull(rs_Ledger2.Fields("duedate").Value) = False Then
                            If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                                Lang_StrPrint = Lang_StrPrint & " Due Date : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("duedate").Value)) & " ; "
                            Else
                                Lang_StrPrint = Lang_StrPrint & " Due Date : " & Format(rs_Ledger2.Fields("duedate").Value, "dd-MM-yyyy") & " ; "
                            End If

                        End If
                        tmpRvcollen(3 + cntcol) = Lang_StrPrint


                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Blue
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                        rs_Ledger2.MoveNext()
                    End While

                End If
                If ReportFilters(7) = "Y" Then

                    sSql = "select srno,caption  from  masteroptional where  mastercode in (select seriescode from tran1 where vchcode=" & oldloopcode & " )"
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                    Dim opno As String
                    opno = "aaaaaaaaaa"
                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                        opno = "op" & rs_Ledger2.Fields("srno").Value


                        Dim sSql1 As String
                        sSql1 = "select " & opno & " as opt from  vchotherinfo  where  vchcode=" & oldloopcode & "  "

                        Dim rsotherinfo As ADODB.Recordset
                        rsotherinfo = New ADODB.Recordset
                        rsotherinfo = BalanceRecalc.RunSqlQueryReturn(sSql1, 1)
                        If rsotherinfo.RecordCount > 0 Then
                            While rsotherinfo.EOF = False

                                If Len(Trim(rsotherinfo.Fields("opt").Value)) > 0 Then
                                    tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(rsotherinfo.Fields("opt").Value)
                                    InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                                    lvItem = New ListViewItem(tmpRvcollen)
                                    lvItem.ForeColor = Color.Chocolate
                                    lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                                    MastList.Items.Add(lvItem)
                                End If

                                rsotherinfo.MoveNext()
                            End While
                        End If

                        rs_Ledger2.MoveNext()
                    End While

                End If
                If ReportFilters(12) = "Y" Then

                    sSql = "select top 1 mastercode2,(select name from master1 where code =  t.mastercode2) as CCName from TranCostCenter as t where vchcode = " & oldloopcode & " order by srno"
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)

                    If rs_Ledger2.RecordCount > 0 Then
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""

                        If IsDBNull(rs_Ledger2.Fields("CCName").Value) = False Then
                            tmpRvcollen(3 + cntcol) = "Cost Center : " & rs_Ledger2.Fields("CCName").Value
                        End If

                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)

                    End If

                End If
                If ReportFilters(14) = "Y" Then

                    sSql = "select purcBillNo,PurcBillDate  from  tran1 where vchtype in (" & enVchType.Purchase & "," & enVchType.MaterialReceipt & ") and  vchcode=" & oldloopcode & " "
                    rs_Ledger2 = BalanceRecalc.RunSqlQueryReturn(sSql, 1)
                    While rs_Ledger2.EOF = False
                        tmpRvcollen(0) = "" : tmpRvcollen(0 + cntcol) = "" : tmpRvcollen(1 + cntcol) = "" : tmpRvcollen(2 + cntcol) = "" : tmpRvcollen(3 + cntcol) = "" : tmpRvcollen(4 + cntcol) = "" : tmpRvcollen(5 + cntcol) = "" : tmpRvcollen(6 + cntcol) = "" : tmpRvcollen(7 + cntcol) = "" : tmpRvcollen(8 + cntcol) = "" : tmpRvcollen(9 + cntcol) = ""
                        If AppGlobals.Comp_CompanyDateType = AltCalendarDateType Then
                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & FormatAltCalendarDate(CDate(rs_Ledger2.Fields("PurcBillDate").Value))
                        Else
                            tmpRvcollen(3 + cntcol) = rs_Ledger2.Fields("purcBillNo").Value & " ; Dated : " & Format(rs_Ledger2.Fields("PurcBillDate").Value, "dd-MM-yyyy")
                        End If


                        InsertInList(MastList, tmpRvcollen, 0, 1, 1, 1, 0)
                        lvItem = New ListViewItem(tmpRvcollen)
                        lvItem.ForeColor = Color.Chocolate
                        lvItem.Tag = oldloopcode & ";" & Oldseriescode & ";" & oldVchType & ";" & oldsrno & ";"
                        MastList.Items.Add(lvItem)
                        rs_Ledger2.MoveNext()
                    End While

                End If
            End If
        End If

' Reached both on normal completion and on abort. ShowListTotal_NoDbl receives the list and the
' running totals, and its result replaces the caller's Throw_Total_Footer because the array is
' passed ByRef.
AbortLedger:

        Throw_Total_Footer = ShowListTotal_NoDbl(MastList, Throw_Total_Footer)

        ' EndUpdate resumes painting, so the whole list appears at once.
        MastList.EndUpdate()
        ' The legend explains the "*" marker and the maroon colour used for unapproved vouchers.
        If ReportFilters(16) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Voucher "
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

' This is the shared exit for normal runs, aborts and the refresh guard. reportAbort is left True
' after every run, so it must be set back to False before the next call, or the row loop stops at
' its first row.
Aborting:

        AppGlobals.tmpentercnt = True

        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        ' Debug.Print writes the finish time to the debug output. Calls to Debug methods are
        ' compiled only into builds with DEBUG defined.
        Debug.Print(Now)

    End Sub

End Class
