' Builds the Bills Receivable FIFO report in a ListView. For each party account that passes the
' account filter and the v12 class filter, and whose closing balance at the end date is negative,
' it walks that party's negative-amount vouchers from newest to oldest, subtracting them until the
' balance is covered. It then lists only those vouchers, oldest first. Any part of the balance
' that the vouchers in the date range cannot cover becomes an "Opn" row, and the oldest listed
' voucher shows only its uncovered part as pending. Bill and pending totals accumulate as
' formatted strings in Throw_Total_Footer(4) and (5) until changelistviewFooter applies them, and
' every loop level stops as soon as AppGlobals.reportAbort is True.
Partial Public Class OutStandRepModule

    Public Sub loadBillsReceivableFIFO(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmprepTBalrow As Long
        ' When the refresh box is ticked and a load has already been flagged through ReportReload,
        ' the method only raises the abort flags and hides the progress bar, so the report is not
        ' rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is passed ByRef, so the caller sees this flag and the next call with the
        ' refresh box ticked takes the early exit above.
        ReportReload = True

        Dim tmpStr As String
        Dim ledgDayDiff As Double
        Dim TmpMainStr As String
        Dim VchTypeStr As String
        Dim TotPendingAmt As Double
        Dim TranVchNo As String
        Dim TmpBillStr As String
        Dim TmpStr1 As String
        Dim RsTmpBill As ADODB.Recordset

        LableHading.Text = "Bills Receivable FIFO"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call calculateCommonReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim tmpSeriesStr As String

        ' The branch filter is added only to the voucher listing query further down. The FIFO
        ' walk, the closing balance and the opening balance all ignore it.
        tmpSeriesStr = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            tmpSeriesStr = tmpSeriesStr & " and seriescode in (" & IDandCodefun(AppGlobals.ReportBranchName, False) & " ) "
        End If

        With MastList
            .View = View.Details
            .GridLines = True
            .FullRowSelect = True

            Call changeListviewColumn("BillsReceivableFIFO", MastList)
            .Columns.Add("Account", 450, HorizontalAlignment.Left)
            .Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            .Columns.Add("Type", 100, HorizontalAlignment.Center)
            .Columns.Add("Date", 110, HorizontalAlignment.Left)
            .Columns.Add("Bill Amt.", 130, HorizontalAlignment.Right)
            .Columns.Add("Pending Amt.", 130, HorizontalAlignment.Right)
            .Columns.Add("Days", 80, HorizontalAlignment.Center)
            Call adjustcolumn(MastList)
        End With

        ' ReportFilters items 3 and 4 are the from and to dates. The same date-type test picks
        ' dateconversion or dd-MM-yyyy wherever a date is displayed below.
        If AppGlobals.Comp_CompanyDateType = ProjectType Then
            Lbl_Header5.Text = "From : " & dateconversion(CDate(ReportFilters.Item(3))) & " To : " & dateconversion(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Account : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(1)
        End If
        ' The exclusion list opened here is closed at the end of the If block below. It is used
        ' only in the opening-balance query, not in the closing or bill queries.
        VchTypeStr = " Vchtype not in (" & 12 & "," & 13 & "," & 27 & "," & 26 & "," & 31 & ",36 "

        ' With pure inventory vouchers enabled, types 11, 4 and 5 are excluded only for the
        ' features that are switched off. Otherwise all three are excluded.
        If gloCompanyProp.AccountingPureInventoryVch = True Then
            If gloCompanyProp.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                VchTypeStr = VchTypeStr & "," & 11
            End If
            If gloCompanyProp.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                VchTypeStr = VchTypeStr & "," & 4
            End If
            If gloCompanyProp.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                VchTypeStr = VchTypeStr & "," & 5
            End If
        Else
            VchTypeStr = VchTypeStr & "," & 11 & "," & 4 & "," & 5
        End If
        VchTypeStr = VchTypeStr & " ) "

        Dim SelectArr(10) As String
        Dim itmYy As ListViewItem
        Dim TmpMainPartySql As String
        Dim RsTmpMainParty As ADODB.Recordset

        ' The trailing "-1" after the group codes keeps the IN list valid whatever groupcodefun
        ' returns.
        TmpMainPartySql = "select code,name,v12 from master1 where mastertype=2 and parentgrp in (" & groupcodefun("116, 117", True) & "-1) "

        ' Item 0 selects the account scope. "ALL", or any value not tested here, leaves the party
        ' query unrestricted.
        If ReportFilters.Item(0) = "ALL" Then
            TmpMainPartySql = TmpMainPartySql & vbNullString
        ElseIf ReportFilters.Item(0) = "ONE" Then
            TmpMainPartySql = TmpMainPartySql & " and code in(" & gloMasterService.MasterName2Code(CStr(ReportFilters.Item(2)), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            TmpMainPartySql = TmpMainPartySql & " and  parentgrp in (" & groupcodefun(CStr(ReportFilters.Item(1)), False) & "-1) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            TmpMainPartySql = TmpMainPartySql & " and code in (" & AppGlobals.TempSelectedAccount & ") "
        End If
        TmpMainPartySql = TmpMainPartySql & " order by name"


        RsTmpMainParty = New ADODB.Recordset
        RsTmpMainParty = gloExecuteQuery.RunSqlQueryReturn(TmpMainPartySql, 1)
        MastList.BeginUpdate()
        ledgDayDiff = 0
        ' Parties are handled one at a time in name order. All per-party state is reset inside
        ' this loop.
        While RsTmpMainParty.EOF = False

            ' The abort flag is polled at every loop level. If it is already True on entry, the
            ' report ends at the first party with the list only partly filled.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            tmpStr = " select code,v12 from master2 where mastertype=2 and code=" & RsTmpMainParty.Fields("code").Value & ""


            ' Item 5 limits parties by master2.v12. Because the work below runs once per returned
            ' row, a party with no matching master2 row is skipped completely.
            If ReportFilters.Item(5) = "Other" Then
                tmpStr = tmpStr & " and v12=0 "

            ElseIf ReportFilters.Item(5) = "MSME" Then
                tmpStr = tmpStr & " and v12=1 "

            ElseIf ReportFilters.Item(5) = "SME" Then
                tmpStr = tmpStr & " and v12=2 "

            ElseIf ReportFilters.Item(5) = "Large" Then
                tmpStr = tmpStr & " and v12=3 "

            Else
                tmpStr = tmpStr & " "
            End If


            Dim rstmpsundry As ADODB.Recordset
            rstmpsundry = New ADODB.Recordset
            rstmpsundry = gloExecuteQuery.RunSqlQueryReturn(tmpStr, 1)

            While rstmpsundry.EOF = False

                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If

                ' Closing balance is the master1.v12 value plus all trantype 0 amounts up to the
                ' end date, with no from-date limit.
                TmpMainStr = "select sum(Cls1) as Cls from (select v12 AS Cls1 from master1 where code=" & RsTmpMainParty.Fields("code").Value & " union all select SUM(v8) AS Cls1 from tran2 where mastercode1=" & RsTmpMainParty.Fields("code").Value & " and trantype = 0 "
                TmpMainStr = TmpMainStr & " and dated <=" & CDateFun(CDate(ReportFilters.Item(4)), 0, False) & ""
                TmpMainStr = TmpMainStr & ") as v"
                Dim RsOPNBillPend As ADODB.Recordset
                RsOPNBillPend = New ADODB.Recordset
                RsOPNBillPend = gloExecuteQuery.RunSqlQueryReturn(TmpMainStr, 1)
                Dim AmntCalc As Double
                AmntCalc = 0

                ' Only the last non-null Cls value is kept. If there is no row or the value is
                ' null, the balance stays 0 and the party is skipped.
                While RsOPNBillPend.EOF = False
                    If IsDBNull(RsOPNBillPend.Fields("Cls").Value) = False Then
                        AmntCalc = RsOPNBillPend.Fields("Cls").Value
                    End If
                    RsOPNBillPend.MoveNext()
                End While
                ' Only negative closing balances are reported. Amounts are negated for display, so
                ' they appear as positive figures.
                If AmntCalc < 0 Then
                    ' Negative amounts in the date range are summed per date and voucher, newest
                    ' first, so the walk below consumes the latest bills first.
                    TmpStr1 = " select dated,vchcode, SUM(v8) as amt from tran2 where v8<0 and mastercode1 =" & RsTmpMainParty.Fields("code").Value & " and trantype = 0 "
                    TmpStr1 = TmpStr1 & " and dated >= " & CDateFun(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & CDateFun(CDate(ReportFilters.Item(4)), 0, False) & ""
                    TmpStr1 = TmpStr1 & " GROUP  by dated  ,vchcode"
                    TmpStr1 = TmpStr1 & " order by dated desc,vchcode desc "
                    RsTmpBill = New ADODB.Recordset
                    RsTmpBill = gloExecuteQuery.RunSqlQueryReturn(TmpStr1, 1)
                    Dim VchCodeStr As String
                    Dim VchAmtDtl As Double
                    Dim TmpPendAmt As Double
                    Dim BSAmtAbst As Double
                    ' The seed code keeps the IN list used by the listing query non-empty even
                    ' when no bill is found.
                    VchCodeStr = "-9999"
                    VchAmtDtl = 0
                    TmpPendAmt = 0
                    TmpPendAmt = AmntCalc
                    BSAmtAbst = 0

                    ' FIFO walk. Example: closing -1000 with bills -400, -500, -300 (newest
                    ' first). The running balance goes -600, then -100, then +200 and stops, so
                    ' all three vouchers are listed and BSAmtAbst ends at -100.
                    While RsTmpBill.EOF = False

                        If AppGlobals.reportAbort = True Then
                            MastList.EndUpdate()
                            PrgressBar.Visible = False
                            Exit Sub
                        End If

                        VchAmtDtl = 0
                        If IsDBNull(RsTmpBill.Fields("amt").Value) = False Then
                            VchAmtDtl = RsTmpBill.Fields("amt").Value
                        End If
                        TmpPendAmt = TmpPendAmt - VchAmtDtl
                        VchCodeStr = VchCodeStr & ", " & RsTmpBill.Fields("vchcode").Value
                        ' A non-negative result means the current bill covers the rest of the
                        ' balance. That bill is the oldest one still pending.
                        If TmpPendAmt >= 0 Then
                            Exit While
                        End If
                        ' This keeps the balance left before the next bill, which is the part of
                        ' the oldest bill still unpaid. It stays 0 if the very first bill already
                        ' covers everything.
                        BSAmtAbst = TmpPendAmt
                        RsTmpBill.MoveNext()
                    End While

                    'OPENING
                    TmpBillStr = "select sum(opn1) as Opn from (select v12 AS opn1 from master1 where code=" & RsTmpMainParty.Fields("code").Value & " union all select sum(v8)  AS opn1  from tran2 where mastercode1=" & RsTmpMainParty.Fields("code").Value & " and " & VchTypeStr & ""
                    ' Opening balance is master1.v12 plus tran2 amounts before the from date,
                    ' leaving out the excluded voucher types. Unlike the closing query, it has no
                    ' trantype filter.
                    TmpBillStr = TmpBillStr & " and dated < " & CDateFun(CDate(ReportFilters.Item(3)), 0, False) & ""
                    TmpBillStr = TmpBillStr & ") as v"
                    Dim BillEffAmt As Double
                    Dim BillTotOpnAmt As Double
                    Dim TmpAccountCode As Long
                    TotPendingAmt = 0
                    BillTotOpnAmt = 0
                    TmpAccountCode = -9999
                    Dim RsTmpCls As ADODB.Recordset
                    RsTmpCls = New ADODB.Recordset
                    RsTmpCls = gloExecuteQuery.RunSqlQueryReturn(TmpBillStr, 1)
                    BillEffAmt = 0
                    If RsTmpCls.RecordCount > 0 Then
                        While RsTmpCls.EOF = False
                            If IsDBNull(RsTmpCls.Fields("Opn").Value) = False Then
                                BillEffAmt = RsTmpCls.Fields("Opn").Value
                            End If
                            ' An "Opn" row appears only when all bills in the range fail to cover
                            ' the closing balance. Example: closing -1000 with one bill -400
                            ' leaves -600, shown as 600 pending against the opening balance.
                            If TmpPendAmt < 0 Then
                                ' The account name is printed only on the first row of each party.
                                ' Later rows leave column 0 blank.
                                If TmpAccountCode <> RsTmpMainParty.Fields("code").Value Then
                                    SelectArr(0) = gloMasterService.MasterCode2Name(CLng(RsTmpMainParty.Fields("code").Value))
                                Else
                                    SelectArr(0) = ""
                                End If
                                TmpAccountCode = RsTmpMainParty.Fields("code").Value
                                SelectArr(1) = ""
                                SelectArr(2) = "Opn"
                                If AppGlobals.Comp_CompanyDateType = ProjectType Then
                                    SelectArr(3) = dateconversion(AppGlobals.Comp_BooksFrom)
                                    ' An opening row's age runs from the books start date to the
                                    ' report end date, in whole days.
                                    ledgDayDiff = DateDiff("d", AppGlobals.Comp_BooksFrom, CDate(ReportFilters.Item(4)))
                                Else
                                    SelectArr(3) = Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy")
                                    ledgDayDiff = DateDiff("d", AppGlobals.Comp_BooksFrom, CDate(ReportFilters.Item(4)))
                                End If
                                SelectArr(4) = FormatAmount(BillEffAmt * -1, gloBankBookProp.CurrencyDecimalPlace)
                                ' A footer cell that is still blank is treated as 0 before the
                                ' running total is added and formatted again.
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + BillEffAmt * -1, gloBankBookProp.CurrencyDecimalPlace)
                                BillTotOpnAmt = BillEffAmt * -1

                                SelectArr(5) = FormatAmount(TmpPendAmt * -1, gloBankBookProp.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + TmpPendAmt * -1, gloBankBookProp.CurrencyDecimalPlace)
                                TotPendingAmt = TmpPendAmt * -1
                                SelectArr(6) = ledgDayDiff


                                itmYy = New ListViewItem(SelectArr)
                                ' The tag for an opening row carries the party code, looked up
                                ' again by name, with zero type and series fields.
                                itmYy.Tag = gloMasterService.MasterName2Code(gloMasterService.MasterCode2Name(CLng(RsTmpMainParty.Fields("code").Value)), 2, 0) & ";0;0;"
                                MastList.Items.Add(itmYy)

                            End If

                            RsTmpCls.MoveNext()
                        End While
                    End If
                    ' This lists the FIFO-selected vouchers oldest first, with the party name from
                    ' a subquery. Here the branch filter applies, and each tran2 row becomes its
                    ' own list row.
                    TranVchNo = " select seriescode,vchcode,vchno,dated,vchtype,mastercode1,"
                    TranVchNo = TranVchNo & " (select name from master1 where code=tran2.mastercode1) as pname,"
                    TranVchNo = TranVchNo & " v8 as Vchamt  from tran2  where v8<0 And trantype = 0 " & tmpSeriesStr & ""
                    TranVchNo = TranVchNo & " and mastercode1 =" & RsTmpMainParty.Fields("code").Value & " and vchcode in (" & VchCodeStr & ") "
                    TranVchNo = TranVchNo & " and dated >= " & CDateFun(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & CDateFun(CDate(ReportFilters.Item(4)), 0, False) & ""
                    TranVchNo = TranVchNo & " order by dated,vchcode"
                    RsTmpBill = New ADODB.Recordset
                    RsTmpBill = gloExecuteQuery.RunSqlQueryReturn(TranVchNo, 1)

                    ' The progress counter restarts for every party, so the bar shows progress
                    ' through the current party's bills only.
                    tmprepTBalrow = 1

                    Dim oldTranCode As String
                    Dim AddEffectAmt As Double
                    Dim TmpMainAmount As Double
                    Dim FirstTimeEnter As Integer

                    FirstTimeEnter = 0
                    oldTranCode = ""
                    AddEffectAmt = 0
                    TmpMainAmount = 0

                    While RsTmpBill.EOF = False

                        If AppGlobals.reportAbort = True Then
                            MastList.EndUpdate()
                            PrgressBar.Visible = False
                            Exit Sub
                        End If

                        PrgressBar.Value = (tmprepTBalrow / RsTmpBill.RecordCount) * 100
                        tmprepTBalrow = tmprepTBalrow + 1

                        ' The shared row array is cleared so that fields left over from the
                        ' previous party or row do not carry into this one.
                        SelectArr(0) = ""
                        SelectArr(1) = ""
                        SelectArr(2) = ""
                        SelectArr(3) = ""
                        SelectArr(4) = ""
                        SelectArr(5) = ""
                        SelectArr(6) = ""

                        ledgDayDiff = 0

                        If AppGlobals.Comp_CompanyDateType = ProjectType Then
                            oldTranCode = dateconversion(CDate(RsTmpBill.Fields("dated").Value))
                        Else
                            oldTranCode = Format(RsTmpBill.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ledgDayDiff = DateDiff("d", RsTmpBill.Fields("dated").Value, CDate(ReportFilters.Item(4)))
                        ' Item 6 is a minimum age in days against the end date. Because rows come
                        ' oldest first, the first row that passes is the oldest bill.
                        If ledgDayDiff >= ReportFilters.Item(6) Then


                            If TmpAccountCode <> RsTmpBill.Fields("mastercode1").Value Then
                                SelectArr(0) = RsTmpBill.Fields("pname").Value
                            Else
                                SelectArr(0) = ""
                            End If
                            TmpAccountCode = RsTmpBill.Fields("mastercode1").Value

                            SelectArr(1) = Trim(RsTmpBill.Fields("vchno").Value)
                            SelectArr(2) = gloMasterService.Vchtype2ShortName(RsTmpBill.Fields("vchtype").Value)
                            SelectArr(3) = oldTranCode

                            SelectArr(4) = FormatAmount(RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)

                            ' The formatted bill amount is converted back to a number through VB's
                            ' implicit conversion to build the per-party bill total.
                            AddEffectAmt = AddEffectAmt + SelectArr(4)

                            ' Only the oldest listed bill can be partly settled, so only the first
                            ' shown row may get a reduced pending amount.
                            If FirstTimeEnter = 0 Then 'First Time Only substract Opening Balance and Closing Bill Pend Reverse
                                If TmpPendAmt > 0 Then
                                    FirstTimeEnter = 1
                                    ' A BSAmtAbst of 0 means one bill covered the whole balance.
                                    ' Example: closing -300 and a bill of -500 shows 500 billed
                                    ' and 300 pending.
                                    If BSAmtAbst = 0 Then
                                        SelectArr(5) = FormatAmount(AmntCalc * -1, gloBankBookProp.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + AmntCalc * -1, gloBankBookProp.CurrencyDecimalPlace)
                                    Else
                                        SelectArr(5) = FormatAmount(BSAmtAbst * -1, gloBankBookProp.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + BSAmtAbst * -1, gloBankBookProp.CurrencyDecimalPlace)
                                    End If
                                Else
                                    ' When the walk ended at exactly 0, or with a balance left for
                                    ' the opening row, every listed bill is fully pending.
                                    SelectArr(5) = FormatAmount(RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)
                                End If
                            Else
                                SelectArr(5) = FormatAmount(RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + RsTmpBill.Fields("Vchamt").Value * -1, gloBankBookProp.CurrencyDecimalPlace)
                            End If

                            ' The pending amount shown in the row is added back up the same way to
                            ' give the per-party pending total.
                            TmpMainAmount = TmpMainAmount + SelectArr(5)

                            SelectArr(6) = ledgDayDiff

                            Call addRecordinReportHeader(MastList, SelectArr, RsTmpBill.Fields("vchcode").Value, 1, 1, 1, RsTmpBill.Fields("mastercode1").Value)

                            itmYy = New ListViewItem(SelectArr)
                            ' The tag holds voucher code, type and series separated by semicolons,
                            ' while the opening row uses the party code instead.
                            itmYy.Tag = RsTmpBill.Fields("vchcode").Value & ";" & RsTmpBill.Fields("vchtype").Value & ";" & RsTmpBill.Fields("seriescode").Value & ";"
                            MastList.Items.Add(itmYy)

                        End If

                        RsTmpBill.MoveNext()
                    End While


                    ' A per-party total row is added only when several accounts can appear. It is
                    ' skipped when the combined bill amount is exactly zero.
                    If ReportFilters.Item(0) <> "ONE" Then
                        If AmntCalc < 0 Then
                            If AddEffectAmt + BillTotOpnAmt = 0 Then
                                'Nothing
                            Else
                                SelectArr(0) = ""
                                SelectArr(1) = ""
                                SelectArr(2) = ""

                                SelectArr(3) = "      Total"

                                SelectArr(4) = FormatAmount(AddEffectAmt + BillTotOpnAmt, gloBankBookProp.CurrencyDecimalPlace)

                                ' The total pending combines the listed bills with any
                                ' opening-balance pending figure from the "Opn" row.
                                SelectArr(5) = FormatAmount(TmpMainAmount + TotPendingAmt, gloBankBookProp.CurrencyDecimalPlace)

                                SelectArr(6) = ""
                                itmYy = New ListViewItem(SelectArr)
                                itmYy.ForeColor = Color.Blue
                                MastList.Items.Add(itmYy)

                                ' The empty row separates this party's block from the next one.
                                SelectArr(0) = ""
                                SelectArr(1) = ""
                                SelectArr(2) = ""
                                SelectArr(3) = ""
                                SelectArr(4) = ""
                                SelectArr(5) = ""
                                SelectArr(6) = ""

                                itmYy = New ListViewItem(SelectArr)
                                MastList.Items.Add(itmYy)
                            End If
                        End If
                    End If
                End If
                rstmpsundry.MoveNext()
            End While

            RsTmpMainParty.MoveNext()
        End While

        ' The accumulated totals go to changelistviewFooter, and its returned array replaces the
        ' caller's footer array.
        Throw_Total_Footer = changelistviewFooter(MastList, Throw_Total_Footer)

        MastList.EndUpdate()

        ' Both flags are set on normal completion as well, so reportAbort is True after any run
        ' and the abort checks exit at once until it is cleared again.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub


End Class
