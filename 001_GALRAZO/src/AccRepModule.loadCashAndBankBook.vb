' Builds a columnar cash and bank book in a ListView, with one row per voucher and a receipt and a
' payment column for each cash, bank or overdraft account picked by the group filter. A first
' query over master1 picks the accounts and adds their columns. It also writes each account's
' balance, taken from GetAccountBalance at the to-date with its sign flipped, into the first
' footer label. A second query over tran2 fetches the account lines in the date range, each with
' the name of a counterpart account. Those lines are walked in voucher order and buffered in one
' row array, which goes to the grid each time vchcode changes, while per-column totals build up in
' Throw_Total_Footer. ReportFilters is read by position: 0 group, 1 from date, 2 to date, 3
' narration flag, 4 skip-zero flag.
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters must hold at least five items, and Throw_Total_Footer needs an entry for every
    ''' grid column index, since totals are stored by column position. ReportReload is set True on
    ''' entry and never cleared here, so a later call with RefreshReport ticked takes the early exit
    ''' instead of rebuilding.
    ''' </summary>
    Public Sub loadCashAndBankBook(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                             ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                             ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                             ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                             ByRef ReportReload As Boolean)
        ' A call made while ReportReload is already True with the refresh box ticked only raises
        ' the abort flag and hides the progress bar. The row loop below polls
        ' ReportState.reportAbort and stops when it is set.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Cash And Bank Book Columnar"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim stitch As String = ""
        ' stitch is a series-code filter added to the line query's WHERE clause. With branch ALL,
        ' or any group value other than ONE or GROUP, it stays empty and every series is read. ONE
        ' and GROUP differ only in the flag passed to GetSeriesCodeList.
        If Not ReportState.ReportBranchName = "ALL" Then
            If ReportState.ReportBranchGroup = "ONE" Then
                stitch = stitch & " and  tt2.seriescode in (" & GetSeriesCodeList(ReportState.ReportBranchName, False) & " ) "
            ElseIf ReportState.ReportBranchGroup = "GROUP" Then
                stitch = stitch & " and  tt2.seriescode in (" & GetSeriesCodeList(ReportState.ReportBranchName, True) & " ) "
            End If
        End If
        Dim statement As String
        Dim firstMast As Boolean = True
        Dim rsMast As ADODB.Recordset
        rsMast = New ADODB.Recordset
        Dim obDate As Double = 0.0#
        Dim seriesCode As Double = 0.0#
        Dim partyCode As Double = 0.0#
        Dim amtflds As String
        Dim GrpList As String = ""
        ' Voucher types in this list are left out of the amt sum used by the skip-zero filter.
        ' Type 39 is excluded only when the job work transfer-quantity setting is off. The line
        ' query below doesn't use this list.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            amtflds = "and vchtype not in( 26,27,30,31,32,36)" 'JobWork_Out 
        Else
            amtflds = "and vchtype not in( 26,27,30,31,32,39,36)" 'JobWork_Out 
        End If

        'from all bank or cash accounts take openig 
        statement = "   select name, (select sum(v8) from tran2 where mastercode1 = master1.code  and trantype = 0 " & amtflds & ") as amt " & _
                     " , code from master1 "

        ' Under ALL the account query matches parentgrp 111, 112 and 128 exactly, so subgroup
        ' accounts get no columns. Each single group uses GetGroupCodeList instead, and the
        ' trailing -1 keeps the IN list non-empty. GrpList is filled only here, so it stays empty
        ' under ALL, and a filter value matching no branch leaves the statement with no WHERE
        ' clause.
        If ReportFilters.Item(0) = "ALL" Then
            statement = statement & " where parentgrp in (111,112,128)  and mastertype = 2  order by name"
        ElseIf ReportFilters.Item(0) = "Cash-In-Hand" Then
            GrpList = GetGroupCodeList(111)
            statement = statement & "where parentgrp in (" & GrpList & " -1)   and mastertype = 2    order by name"
        ElseIf ReportFilters.Item(0) = "Bank Accounts" Then
            GrpList = GetGroupCodeList(112)
            statement = statement & " where parentgrp in (" & GrpList & " -1)   and mastertype = 2   order by name"
        ElseIf ReportFilters.Item(0) = "Bank O/D Account" Then
            GrpList = GetGroupCodeList(128)
            statement = statement & " where parentgrp in (" & GrpList & " -1)   and mastertype = 2   order by name"
        End If

        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(statement, 1)

        ' Columns 0 to 3 are fixed. Every index from 4 on is an account or narration column, which
        ' the row loop finds by header text rather than by position.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Particulars", 250, HorizontalAlignment.Left)

        ' Repainting is held while columns and rows are added. EndUpdate is called before the
        ' final row and again at the very end.
        MastList.BeginUpdate()
        Dim otherCol As Integer = 0
        Dim ColCount As Integer = 0

        If Not rsMast.RecordCount <= 0 Then
            Do While Not rsMast.EOF
                ' With filter 4 set to Y, an account whose amt is null or zero gets no columns.
                ' Its lines then fill only the fixed and narration cells, but it still gets a
                ' footer balance below.
                If ReportFilters.Item(4) = "Y" Then
                    If IsDBNull(rsMast.Fields("amt").Value) = True Then
                        firstMast = False
                    ElseIf CDbl(rsMast.Fields("amt").Value) = 0 Then
                        firstMast = False
                    Else
                        firstMast = True
                    End If
                Else
                    firstMast = True
                End If
                If firstMast = True Then
                    ' Column text is the account name plus " Rcpt." or " Pymt.". The row loop
                    ' places amounts by matching this exact text, in the name order of the account
                    ' query.
                    MastList.Columns.Add(rsMast.Fields("Name").Value & " Rcpt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add(rsMast.Fields("Name").Value & " Pymt.", 100, HorizontalAlignment.Right)
                    ColCount = ColCount + 2

                End If

                ' otherCol counts every account, kept or skipped, so the first one sets
                ' Lbl_Footer1 and each later one is appended after " , ". The balance is negated
                ' before formatting, so a returned -2500 shows as 2500.
                If otherCol <> 0 Then
                    Lbl_Footer1.Text = Lbl_Footer1.Text & " , " & rsMast.Fields("Name").Value & " : " & NumberToWords.FormatAmount2(AppGlobals.MasterData.GetAccountBalance(rsMast.Fields("code").Value, ReportFilters.Item(2), 0, True, False) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    Lbl_Footer1.Text = rsMast.Fields("Name").Value & " : " & NumberToWords.FormatAmount2(AppGlobals.MasterData.GetAccountBalance(rsMast.Fields("code").Value, ReportFilters.Item(2), 0, True, False) * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                otherCol = otherCol + 1
                rsMast.MoveNext()
            Loop
        End If
        ' Added after all account columns, so when present the narration is the last column.
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Short Narration", 120, HorizontalAlignment.Left)
        End If

        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "Cash-In-Hand" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
        ElseIf ReportFilters.Item(0) = "Bank Accounts" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
        ElseIf ReportFilters.Item(0) = "Bank O/D Account" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
        End If
        ' The company date setting chooses FormatReportDate; otherwise dates appear as dd-MM-yyyy.
        ' The same choice is made again for each row's date cell.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & FormatReportDate(ReportFilters.Item(1)) & " To : " & FormatReportDate(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & _
                               " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        List_DoFrmting(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Runs after every column exists. The account headers must still read name plus " Rcpt."
        ' or " Pymt." when the loop runs, or amounts find no column.
        SetColumHeaderText("CashAndBankBook", MastList)

        Dim tmpinv() As String
        ' Starts far below any voucher code, so it can't match a real vchcode before the first
        ' line. After that it holds the vchcode of the last line placed in the buffer.
        Dim ItemColCnt As Double = -10000000000000000
        ' The buffer holds at least indexes 0 to 30, and one cell per grid column: 4 fixed
        ' columns, 2 per account and the narration column.
        tmpinv = New String(Math.Max(30, MastList.Columns.Count - 1)) {}
        Dim LedgerFldName As String
        LedgerFldName = ""
        ' Only under Acc_Model does the inner select get a TOP clause; other models run it without
        ' one.
        If DatabaseHandles.ActiveModel = "Acc_Model" Then
            LedgerFldName = " Top 999999999 "
        End If

        ' A line with negative VchAmt is named after dracr, the first other line of its voucher
        ' with positive v8. Any other line, zero or positive, is named after cracr, the first
        ' other line with negative v8. Both are taken by lowest srno, and when no such line exists
        ' the left joins give a null pname.
        statement = "  select v.*,iif(Vchamt<0 ,m2.name,m3.name) as pname  from (" & _
                    "((" & _
                      " select " & LedgerFldName & _
                      "  tt2.seriescode,tt2.dated,tt2.vchcode,tt2.vchno,tt2.vchtype,tt2.srno,tt2.mastercode1,tt2.v8 as VchAmt,tt2.t22 as tt22,tt2.v22 as vv22,tt2.t1 as narration, " & _
                      " m1.parentgrp, m1.name as accname"
        ' A voucher is matched here by vchcode, dated and vchtype together, and srno<>tt2.srno
        ' stops a line from picking itself.
        statement = statement _
          & " , (select top 1 t2.mastercode1 from tran2 as t2 where trantype in (0) and t2.vchcode=tt2.vchcode and t2.dated=tt2.dated and t2.vchtype=tt2.vchtype " _
          & " and t2.srno<>tt2.srno and t2.v8>0 order by t2.srno) as dracr" & _
           " , " & _
                " (select top 1 t2.mastercode1 from tran2 as t2 where trantype in (0) and t2.vchcode=tt2.vchcode " _
          & " and t2.dated=tt2.dated and t2.vchtype=tt2.vchtype and t2.srno<>tt2.srno and t2.v8<0 order by t2.srno) as cracr"

        statement = statement & " from tran2 as tt2 inner join master1 as m1 on m1.code = tt2.mastercode1"

        statement = statement & " where  tt2.trantype=0    " & stitch

        ' Between makes both ends of the date range inclusive.
        statement = statement & " and  tt2.dated Between " & SqlFormatter.FormatDate(CType(ReportFilters.Item(1), Date), 0, False) & " and " & SqlFormatter.FormatDate(CType(ReportFilters.Item(2), Date), 0, False)

        statement = statement & " and m1.mastertype = 2  "

        ' Unlike the account query, ALL here takes all three groups with their subgroups. Lines of
        ' subgroup accounts are therefore fetched, then dropped by the group test in the loop.
        If ReportFilters.Item(0) = "ALL" Then
            statement = statement & " and m1.parentgrp in (" & GetGroupCodeList(111) & GetGroupCodeList(112) & GetGroupCodeList(128) & "-1)"
        ElseIf ReportFilters.Item(0) = "Cash-In-Hand" Then
            statement = statement & " and m1.parentgrp in (" & GetGroupCodeList(111) & "-1)  "
        ElseIf ReportFilters.Item(0) = "Bank Accounts" Then
            statement = statement & " and m1.parentgrp in (" & GetGroupCodeList(112) & "-1)"
        ElseIf ReportFilters.Item(0) = "Bank O/D Account" Then
            statement = statement & " and m1.parentgrp in (" & GetGroupCodeList(128) & "-1)"
        End If
        ' Drops lines whose t3 is PDC. The null check keeps lines with no t3, which a bare not
        ' like would drop because that comparison yields null.
        statement = statement & " and  (tt2.t3 not like  'PDC'  or  tt2.t3 is null )    "
        ' Sorting by date and then vchcode brings the lines of a voucher together, so the loop can
        ' start a new row whenever vchcode changes.
        statement = statement & " ) as v  " & _
        " left join master1 as m2 on m2.code =  v.dracr) left join master1 as m3 on m3.code =  v.cracr) order by  v.dated, v.vchcode, v.vchno, v.vchtype"

        ' The account recordset is closed and the same variable is reused for the lines.
        rsMast.Close()
        rsMast = AppGlobals.QueryExecutor.RunSqlQueryReturn(statement, 1)

        ' ProgressCounter isn't local to this method; it is reset to 1 on each run.
        ProgressCounter = 1
        Dim EntryCount As Integer = 0
        Dim Throw_to_Footer As Double = 0.0#
        ' With no lines, this whole block is skipped: no row is added and AddSubTotalRow isn't
        ' called, but the footers are still set below.
        If Not rsMast.EOF Then
            Do While Not rsMast.EOF
                ' An abort leaves without adding the buffered row or calling setFooterValue, so
                ' the grid keeps only the rows added so far.
                If ReportState.reportAbort = True Then
                    rsMast.Close()
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If

                ' Percent done uses the 1-based counter and RecordCount. For example, the 10th of
                ' 40 lines gives 25.
                PrgressBar.Value = (ProgressCounter / rsMast.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ' Under ALL only lines whose parentgrp is exactly 111, 112 or 128 fill the grid. A
                ' single group takes the lines of its subgroups too, as its columns do.
                If (rsMast.Fields("parentgrp").Value = 111) Or (rsMast.Fields("parentgrp").Value = 112) Or (rsMast.Fields("parentgrp").Value = 128) Or InGroupList(GrpList, rsMast.Fields("parentgrp").Value) Then
                    ' The first accepted line has nothing to flush. After that, a change of
                    ' vchcode passes the buffer to AddSubTotalRow, adds it to the grid as one row
                    ' and clears it. Consecutive lines sharing a vchcode merge into one row, with
                    ' later lines overwriting cells 0 to 3 and filling their own account column.
                    If EntryCount <> 0 Then
                        If ItemColCnt <> rsMast.Fields("vchcode").Value Then
                            AddSubTotalRow(MastList, tmpinv, obDate, 1, 1, 1, 0)
                            Dim tmpSubItemforList As New ListViewItem(tmpinv)
                            ' The tag carries the buffered voucher's vchcode, vchtype and
                            ' seriescode, held here in obDate, partyCode and seriesCode, each
                            ' followed by a semicolon.
                            tmpSubItemforList.Tag = CStr(obDate) & ";" & partyCode & ";" & seriesCode & ";"
                            MastList.Items.Add(tmpSubItemforList)
                            ' Every cell is cleared, including those past the last grid column, so
                            ' no amount carries into the next voucher.
                            For cnt As Integer = 0 To UBound(tmpinv)
                                tmpinv(cnt) = ""
                            Next cnt
                        End If
                    End If
                    EntryCount = EntryCount + 1

                    If ReportFilters.Item(0) = "ALL" Then
                        If (rsMast.Fields("parentgrp").Value = 111) Or (rsMast.Fields("parentgrp").Value = 112) Or (rsMast.Fields("parentgrp").Value = 128) Then
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                tmpinv(0) = FormatReportDate(rsMast.Fields("dated").Value)
                            Else
                                tmpinv(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            tmpinv(1) = AppGlobals.MasterData.Vchtype2ShortName(rsMast.Fields("vchtype").Value)
                            tmpinv(2) = Trim(rsMast.Fields("vchno").Value)
                            ' Under ALL a missing counterpart shows as NA; the single-group
                            ' branches show empty text instead.
                            If IsDBNull(rsMast.Fields("pname").Value) = True Then
                                tmpinv(3) = "NA"
                            Else
                                tmpinv(3) = rsMast.Fields("pname").Value
                            End If
                            Throw_to_Footer = 4
                            ' Every column from 4 on is checked against this line's account name.
                            ' The loop doesn't stop at the first match, so a name shared by two
                            ' accounts fills both column pairs.
                            For cnt As Integer = 4 To MastList.Columns.Count - 1
                                If MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Rcpt." Then
                                    ' A negative VchAmt counts as a receipt and is shown as a
                                    ' positive amount; a zero amount fills neither column.
                                    If rsMast.Fields("VchAmt").Value < 0 Then
                                        tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        ' A blank total is seeded with 0 so that CDbl can read it.
                                        ' The total is kept as formatted text and parsed again
                                        ' each time: a stored 1200 plus a line of -500 becomes
                                        ' 1700.
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (rsMast.Fields("VchAmt").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        Throw_to_Footer = cnt + 1
                                    End If
                                ElseIf MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Pymt." Then
                                    ' A positive VchAmt goes to the payment column unchanged.
                                    If rsMast.Fields("VchAmt").Value > 0 Then
                                        tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        Throw_to_Footer = cnt + 1
                                    End If
                                ElseIf MastList.Columns(cnt).Text = "Short Narration" Then
                                    If ReportFilters.Item(3) = "Y" Then
                                        ' Appending an empty string turns a null narration into
                                        ' empty text.
                                        tmpinv(cnt) = rsMast.Fields("narration").Value & ""
                                        Throw_to_Footer = cnt + 1
                                    End If
                                End If
                            Next cnt
                        End If

                    Else
                        ' Each single-group filter fills the row only for lines whose parentgrp
                        ' is that group's code or one of its subgroups.
                        If ReportFilters.Item(0) = "Cash-In-Hand" Then
                            ' Each single-group branch fills cells the same way as the ALL branch,
                            ' but it shows the counterpart name through Convert.ToString, which
                            ' gives empty text for a null.
                            If InGroupList(GrpList, rsMast.Fields("parentgrp").Value) Then
                                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                    tmpinv(0) = FormatReportDate(rsMast.Fields("dated").Value)
                                Else
                                    tmpinv(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                tmpinv(1) = AppGlobals.MasterData.Vchtype2ShortName(rsMast.Fields("vchtype").Value)
                                tmpinv(2) = Trim(rsMast.Fields("vchno").Value)
                                tmpinv(3) = Convert.ToString(rsMast.Fields("pname").Value)
                                Throw_to_Footer = 4
                                For cnt As Integer = 4 To MastList.Columns.Count - 1
                                    If MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Rcpt." Then
                                        If rsMast.Fields("VchAmt").Value < 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (rsMast.Fields("VchAmt").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Pymt." Then
                                        If rsMast.Fields("VchAmt").Value > 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = "Short Narration" Then
                                        If ReportFilters.Item(3) = "Y" Then
                                            tmpinv(cnt) = rsMast.Fields("narration").Value & ""
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    End If
                                    Throw_to_Footer = Throw_to_Footer + 1
                                Next cnt
                            End If
                        ElseIf ReportFilters.Item(0) = "Bank Accounts" Then
                            If InGroupList(GrpList, rsMast.Fields("parentgrp").Value) Then
                                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                    tmpinv(0) = FormatReportDate(rsMast.Fields("dated").Value)
                                Else
                                    tmpinv(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                tmpinv(1) = AppGlobals.MasterData.Vchtype2ShortName(rsMast.Fields("vchtype").Value)
                                tmpinv(2) = Trim(rsMast.Fields("vchno").Value)
                                tmpinv(3) = Convert.ToString(rsMast.Fields("pname").Value)
                                Throw_to_Footer = 4
                                For cnt As Integer = 4 To MastList.Columns.Count - 1
                                    If MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Rcpt." Then
                                        If rsMast.Fields("VchAmt").Value < 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (rsMast.Fields("VchAmt").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Pymt." Then
                                        If rsMast.Fields("VchAmt").Value > 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = "Short Narration" Then
                                        If ReportFilters.Item(3) = "Y" Then
                                            tmpinv(cnt) = rsMast.Fields("narration").Value & ""
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    End If
                                Next cnt
                            End If
                        ElseIf ReportFilters.Item(0) = "Bank O/D Account" Then
                            If InGroupList(GrpList, rsMast.Fields("parentgrp").Value) Then
                                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                    tmpinv(0) = FormatReportDate(rsMast.Fields("dated").Value)
                                Else
                                    tmpinv(0) = Format(rsMast.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                tmpinv(1) = AppGlobals.MasterData.Vchtype2ShortName(rsMast.Fields("vchtype").Value)
                                tmpinv(2) = Trim(rsMast.Fields("vchno").Value)
                                tmpinv(3) = Convert.ToString(rsMast.Fields("pname").Value)
                                Throw_to_Footer = 4
                                For cnt As Integer = 4 To MastList.Columns.Count - 1
                                    If MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Rcpt." Then
                                        If rsMast.Fields("VchAmt").Value < 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + (rsMast.Fields("VchAmt").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = rsMast.Fields("accname").Value & " Pymt." Then
                                        If rsMast.Fields("VchAmt").Value > 0 Then
                                            tmpinv(cnt) = NumberToWords.FormatAmount2(rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                                Throw_Total_Footer(cnt) = 0
                                            End If
                                            Throw_Total_Footer(cnt) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(cnt)) + rsMast.Fields("VchAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    ElseIf MastList.Columns(cnt).Text = "Short Narration" Then
                                        If ReportFilters.Item(3) = "Y" Then
                                            tmpinv(cnt) = rsMast.Fields("narration").Value & ""
                                            Throw_to_Footer = Throw_to_Footer + 1
                                        End If
                                    End If
                                Next cnt
                            End If
                        End If
                    End If

                    ' These run for every accepted line, even one whose branch filled no cell. The
                    ' last accepted line therefore sets both the row's tag and the value used in
                    ' the next vchcode comparison.
                    ItemColCnt = CDbl(rsMast.Fields("vchcode").Value)
                    obDate = CDbl(rsMast.Fields("vchcode").Value)
                    partyCode = CDbl(rsMast.Fields("vchtype").Value)
                    seriesCode = CDbl(rsMast.Fields("seriescode").Value)
                    rsMast.MoveNext()

                Else
                    ' Lines that fail the group test neither touch the buffer nor change
                    ' ItemColCnt, so they can't split a voucher's row.
                    rsMast.MoveNext()
                End If
            Loop
            MastList.EndUpdate()
            ' The last voucher is flushed after the loop just like the others. If lines came back
            ' but none passed the group test, a row is still added from the empty buffer, with
            ' obDate still 0.
            AddSubTotalRow(MastList, tmpinv, obDate, 1, 1, 1, 0)
            Dim tmpItemforList As New ListViewItem(tmpinv)
            tmpItemforList.Tag = CStr(obDate) & ";" & partyCode & ";" & seriesCode & ";"
            MastList.Items.Add(tmpItemforList)
        End If
        rsMast.Close()
        ' setFooterValue receives the per-column totals built in the loop, and its result replaces
        ' the array the caller passed in.
        Throw_Total_Footer = setFooterValue(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' A completed run leaves both flags True, the same state the opening guard sets.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
