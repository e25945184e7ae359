' Builds a bill-wise outstanding statement in a ListView from the positional settings in
' ReportFilters. One SQL query lists each masteropening row whose method is 'New Ref.' and adds a
' pending figure, which is the net sum of all rows that share that bill's reference, and each bill
' becomes a row showing amount, receivable or payable, due date and age in days. In ONE mode the
' rows are flat and the on-account and ledger balances go into footer labels. Every other mode
' groups rows by account under a header row and closes each group with optional on-account and
' ledger-balance rows and a blank separator. Totals build up as strings in Throw_Total_Footer,
' progress and cancellation run through the progress bar and AppGlobals.reportAbort, and
' ReportReload with the refresh checkbox lets a repeat call end at once.
Partial Public Class OutStandRepModule


    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the mode (ONE, ALL, GROUP, SELECTED,
    ''' CATEGORY), 1 the group name, 2 the account or category name, 3 and 4 the from and to dates,
    ''' and 5 the as-on date used for ageing. Set to "Y", index 6 keeps only bills with a non-zero
    ''' pending sum, 7 adds on-account figures, 8 the ledger balance and 9 narration rows. Set to
    ''' "N", index 10 filters vouchers on tran1.v21 = 0. ByRef lets the caller see the new
    ''' ReportReload value and the final footer array.
    ''' </summary>
    Public Sub loadBillWiseStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef Lable11 As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts processed records starting at 1, so the progress value for record k of n is
        ' k/n*100; with 4 records the bar reads 25, 50, 75 and 100.
        Dim tmpxcnt As Long

        ' When the refresh box is ticked and an earlier call already set ReportReload, nothing is
        ' rebuilt: the call only raises the shared enter and abort flags, hides the progress bar
        ' and lets pending UI messages run before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work, so the check above sees it on the next call made with the refresh
        ' box ticked.
        ReportReload = True

        LableHading.Text = "Bill Wise Statement"
        ' Rows and columns are both removed so the columns can be redefined below in the fixed
        ' order that the eight-slot row array depends on.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resets the header and footer labels and the totals array before the new report fills
        ' them.
        ClearFooterArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The branch clause stays empty, and adds nothing to the query, unless multi-branch is
        ' enabled and a specific branch or branch group is chosen. It starts with " and" because
        ' it is appended after the date range.
        Dim BranchCon As String = ""
        If InventorySettings.EnableMultiBranch Then
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    ' ONE and GROUP resolve the branch name through MasterName2Code with different
                    ' master types; any other ReportBranchGroup value leaves the clause empty.
                    BranchCon = " and MultiBranch = " & AcMaster.MasterName2Code(AppGlobals.ReportBranchName, 24, 0)
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    BranchCon = " and MultiBranch = " & AcMaster.MasterName2Code(AppGlobals.ReportBranchName, 23, 0)
                End If
            End If
        End If



        ' This column order fixes what each Itmx slot means: 0 reference, 1 type or label text, 2
        ' date, 3 absolute amount, 4 receivable, 5 payable, 6 due date, 7 age in days.
        MastList.Columns.Add("Ref. No.", 110, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 340, HorizontalAlignment.Left)
        MastList.Columns.Add("Dated", 90, HorizontalAlignment.Center)
        MastList.Columns.Add("Ref. Amount", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Receivable", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Payable", 140, HorizontalAlignment.Right)
        MastList.Columns.Add("Due Date", 90, HorizontalAlignment.Center)
        MastList.Columns.Add("Days", 50, HorizontalAlignment.Right)
        SetListViewHeader(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Applied after all eight columns exist, so display settings stored under the key
        ' BillWiseStatement can act on them.
        SetColumnDisplayFromDatabase("BillWiseStatement", MastList)

        ' Repainting is suspended from here until EndUpdate at the end, so adding each row does
        ' not redraw the list.
        MastList.BeginUpdate()
        ' A single eight-slot buffer is reused for every row. Each ListViewItem is built from its
        ' current contents, so every slot is blanked before a new row is filled to keep the
        ' previous row's values out.
        Dim Itmx(7) As String
        ' The second reset comes after the columns are set, immediately before the header labels
        ' are written.
        ClearFooterArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Sentinel that differs from the first real master code read, so the first record in the
        ' grouped loop always emits an account header row.
        Dim LastMasterCode As String = "999999999999"

        ' The header text follows the chosen mode; an unrecognised mode leaves Lbl_Header2 as
        ' ClearFooterArray left it.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "AccountName : " & "All Accounts "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "AccountGroup : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "AccountName : " & "Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "AccountCategory : " & ReportFilters(2)
        End If


        ' Dates use VchGlb when the company date type equals VchGlbDateType and the dd-MM-yyyy
        ' pattern otherwise; every date shown below makes the same choice.
        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
            Lbl_Header4.Text = "From : " & VchGlb(CDate(ReportFilters(3))) & " To : " & VchGlb(CDate(ReportFilters(4)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If


        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
            Lbl_Header5.Text = "Bill Status as on : " & VchGlb(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "Bill Status as on : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' For each bill, correlated subqueries on vchcode and vchtype pull in the account name,
        ' the narration from tran1 and the first seriescode found in tran2.
        Dim QryStr As String = " select refno ,dated,duedate,amount ,vchtype  , mastercode,vchcode, "
        QryStr = QryStr & " (select name from master1 where code=masteropening.mastercode) as account, "
        QryStr = QryStr & " (select narration1 from tran1 where vchcode=masteropening.vchcode and vchtype=masteropening.vchtype) as narration ,"
        QryStr = QryStr & " (select  top 1 seriescode from tran2 where vchcode=masteropening.vchcode and vchtype=masteropening.vchtype) as seriescode,"
        ' Pending is the sum of every masteropening row that shares the bill's refno, refcode and
        ' mastercode, whatever its method, so later adjustments net against the original: a new
        ' reference of 1000 with a row of -400 against it gives pending 600.
        QryStr = QryStr & " (select sum(amount) from masteropening as m where m.refno=masteropening.refno and  m.refcode=masteropening.refcode  and m.mastercode=masteropening.mastercode"

        ' With filter 10 set to "N", rows whose vchcode is not in tran1 with v21 = 0 drop out of
        ' the pending sum. Rows with vchcode 0 are still counted.
        If ReportFilters(10) = "N" Then
            QryStr = QryStr & " and (M.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or M.vchcode=0)  "
        End If

        QryStr = QryStr & " ) as pending"
        QryStr = QryStr & " from masteropening  "
        ' Only rows with method 'New Ref.' become report lines; all other rows affect the
        ' statement only through the pending sum.
        QryStr = QryStr & " where method = 'New Ref.' "


        ' The same vchcode condition is applied to the listed bills themselves, as well as to the
        ' pending sum above.
        If ReportFilters(10) = "N" Then
            QryStr = QryStr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
        End If
        ' Both date limits are inclusive and use FromDateSaveFormat on filters 3 and 4; the branch
        ' clause follows them.
        QryStr = QryStr & " and dated >= " & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateSaveFormat(CDate(ReportFilters(4)), 0, False) & "  " & BranchCon

        ' ONE mode matches the name against both name and alias, doubling single quotes so a name
        ' containing an apostrophe stays a valid literal, and orders by date. The other modes
        ' order by mastercode first, which the grouped loop needs because it starts a new group
        ' whenever the code changes between consecutive records.
        If ReportFilters(0) = "ONE" Then
            QryStr = QryStr & " and mastercode in (select code from master1 where mastertype=2 and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "')) "
            QryStr = QryStr & "  order by dated,refcode,refno"
        ElseIf ReportFilters(0) = "ALL" Then
            QryStr = QryStr & " order by mastercode, refcode,refno"
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The code list GetMasterCodesList returns for the group name is followed directly by
            ' -1 inside the IN list.
            QryStr = QryStr & " and mastercode in (select code from master1 where mastertype=2 and parentgrp in (" & GetMasterCodesList(CStr(ReportFilters(1)), False) & "-1)) "
            QryStr = QryStr & " order by mastercode, refcode,refno"
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is placed into the IN list as it stands, so it must already hold
            ' a comma-separated list of codes.
            QryStr = QryStr & " and mastercode in (" & AppGlobals.TempSelectedAccount & ") order by mastercode, refcode,refno"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' CATEGORY mode maps the category name through MasterName2Code and keeps the accounts
            ' linked to it in mastercategory.
            QryStr = QryStr & " and mastercode in (select mastercode from mastercategory where catecode=" & AcMaster.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") order by mastercode, refcode,refno"
        End If

        Dim msRs As New ADODB.Recordset
        ' RunSqlQueryReturn supplies the recordset, which one of the two loops below reads forward
        ' once through MoveNext.
        msRs = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
        Dim StrBilldetails As String = ""

        ' ONE mode produces a flat list with no account header rows; its on-account and ledger
        ' balances go into footer labels instead of rows.
        If ReportFilters(0) = "ONE" Then
            tmpxcnt = 1
            Do While Not msRs.EOF

                ' Abort is checked once per record. Leaving here keeps the rows added so far and
                ' still runs the footer step and EndUpdate below.
                If AppGlobals.reportAbort Then Exit Do

                ' Progress is computed before the counter increments, so RecordCount must be known
                ' for this recordset; the value runs from 100/n on the first record to 100 on the
                ' last.
                PrgressBar.Value = CInt((tmpxcnt / msRs.RecordCount) * 100)
                tmpxcnt = tmpxcnt + 1

                Itmx(0) = ""
                Itmx(1) = ""
                Itmx(2) = ""
                Itmx(3) = ""
                Itmx(4) = ""
                Itmx(5) = ""
                Itmx(6) = ""
                Itmx(7) = ""

                ' With filter 6 set to "Y", a bill whose pending sum is exactly 0 is skipped
                ' entirely; otherwise every bill is listed, settled or not.
                If ReportFilters(6) = "Y" Then
                    If msRs.Fields("pending").Value <> 0 Then
                        Itmx(0) = msRs.Fields("refno").Value
                        ' The Type column shows the short name Vchtype2ShortName gives for the
                        ' voucher type.
                        Itmx(1) = AcMaster.Vchtype2ShortName(msRs.Fields("vchtype").Value)
                        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                            Itmx(2) = VchGlb(msRs.Fields("dated").Value)
                        Else
                            Itmx(2) = Format(msRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ' The amount column always shows the absolute value, and footer slot 3
                        ' adds absolute values too, so a bill of -750 shows and adds 750. A blank
                        ' slot is set to 0 first so CDbl can read it.
                        If msRs.Fields("amount").Value > 0 Then
                            Itmx(3) = FRound(msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                        Else
                            Itmx(3) = FRound(msRs.Fields("amount").Value * -1, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + (msRs.Fields("amount").Value * -1), Ccur.CurrencyDecimalPlace)
                        End If
                        ' A positive pending sum goes to Receivable and slot 4; anything else goes
                        ' to Payable and slot 5 as its negated value. So pending -250 shows 250
                        ' under Payable.
                        If msRs.Fields("pending").Value > 0 Then
                            Itmx(4) = FRound(msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FRound(CDbl(Throw_Total_Footer(4)) + msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                        Else
                            Itmx(5) = FRound(msRs.Fields("pending").Value * -1, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FRound(CDbl(Throw_Total_Footer(5)) + (msRs.Fields("pending").Value * -1), Ccur.CurrencyDecimalPlace)
                        End If
                        ' The due date is only formatted for display; it plays no part in the Days
                        ' figure.
                        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                            Itmx(6) = VchGlb(msRs.Fields("duedate").Value)
                        Else
                            Itmx(6) = Format(msRs.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        ' Age counts whole days from the bill date, not the due date, to the as-on
                        ' date in filter 5. A bill dated the 1st with an as-on date of the 31st of
                        ' the same month gives 30, and zero or negative ages show a single space.
                        Dim DD As Object = DateDiff(DateInterval.Day, CDate(msRs.Fields("dated").Value), CDate(ReportFilters(5)))
                        If DD > 0 Then
                            Itmx(7) = DD
                        Else
                            Itmx(7) = " "
                        End If
                        ' Called with the row array and the bill's vchcode and mastercode before
                        ' the ListViewItem is built from that array.
                        addMasterDataWithOldRef(MastList, Itmx, msRs.Fields("Vchcode").Value, 1, 1, 1, msRs.Fields("masterCode").Value)
                        Dim MssubItem As System.Windows.Forms.ListViewItem
                        MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                        ' The Tag is a semicolon-separated string whose layout depends on vchtype.
                        ' For vchtype 0 it is tempvalue1;BillReferenceDetails;Y;account
                        ' name;refno;Y; and for any other type it is
                        ' tempvalue;vchcode;vchtype;seriescode;. Readers split it on the
                        ' semicolons, so the field order has to stay as it is.
                        If msRs.Fields("vchtype").Value = 0 Then
                            MssubItem.Tag = "tempvalue1" & ";" & "BillReferenceDetails" & ";" & "Y" & ";" & AcMaster.MasterCode2Name(msRs.Fields("mastercode").Value) & ";" & msRs.Fields("refno").Value & ";" & "Y" & ";"
                        Else
                            MssubItem.Tag = "tempvalue" & ";" & msRs.Fields("vchcode").Value & ";" & msRs.Fields("vchtype").Value & ";" & msRs.Fields("seriescode").Value & ";"
                        End If
                        MastList.Items.Add(MssubItem)
                        ' With filter 9 set to "Y", a non-null narration adds a second row below
                        ' the bill, with the text in the Type column and no Tag.
                        If ReportFilters(9) = "Y" Then
                            If Not IsDBNull(msRs.Fields("narration").Value) Then
                                Itmx(0) = ""
                                Itmx(1) = msRs.Fields("narration").Value
                                Itmx(2) = ""
                                Itmx(3) = ""
                                Itmx(4) = ""
                                Itmx(5) = ""
                                Itmx(6) = ""
                                Itmx(7) = ""

                                MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                                MastList.Items.Add(MssubItem)
                            End If
                        End If
                    End If
                Else
                    ' The unfiltered path builds rows the same way for every bill, including
                    ' settled ones. A pending sum of exactly 0 falls to the Else branch and shows
                    ' 0 under Payable.
                    Itmx(0) = msRs.Fields("refno").Value
                    Itmx(1) = AcMaster.Vchtype2ShortName(msRs.Fields("vchtype").Value)
                    If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                        Itmx(2) = VchGlb(msRs.Fields("dated").Value)
                    Else
                        Itmx(2) = Format(msRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    If msRs.Fields("amount").Value > 0 Then
                        Itmx(3) = FRound(msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                    Else
                        Itmx(3) = FRound(msRs.Fields("amount").Value * -1, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + (msRs.Fields("amount").Value * -1), Ccur.CurrencyDecimalPlace)
                    End If
                    If msRs.Fields("pending").Value > 0 Then
                        Itmx(4) = FRound(msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = FRound(CDbl(Throw_Total_Footer(4)) + msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                    Else
                        Itmx(5) = FRound(msRs.Fields("pending").Value * -1, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = FRound(CDbl(Throw_Total_Footer(5)) + (msRs.Fields("pending").Value * -1), Ccur.CurrencyDecimalPlace)
                    End If
                    If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                        Itmx(6) = VchGlb(msRs.Fields("duedate").Value)
                    Else
                        Itmx(6) = Format(msRs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Dim DD As Object = DateDiff(DateInterval.Day, CDate(msRs.Fields("dated").Value), CDate(ReportFilters(5)))
                    If DD > 0 Then
                        Itmx(7) = DD
                    Else
                        Itmx(7) = " "
                    End If
                    ' Called in the same order as in the pending-only path, before the row item is
                    ' created from Itmx.
                    addMasterDataWithOldRef(MastList, Itmx, msRs.Fields("Vchcode").Value, 1, 1, 1, msRs.Fields("masterCode").Value)
                    Dim MssubItem As System.Windows.Forms.ListViewItem
                    MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                    If msRs.Fields("vchtype").Value = 0 Then
                        MssubItem.Tag = "tempvalue1" & ";" & "BillReferenceDetails" & ";" & "Y" & ";" & AcMaster.MasterCode2Name(msRs.Fields("mastercode").Value) & ";" & msRs.Fields("refno").Value & ";" & "Y" & ";"
                    Else
                        MssubItem.Tag = "tempvalue" & ";" & msRs.Fields("vchcode").Value & ";" & msRs.Fields("vchtype").Value & ";" & msRs.Fields("seriescode").Value & ";"
                    End If
                    ' The bill row is added before its optional narration row, so the narration
                    ' always sits directly beneath it.
                    MastList.Items.Add(MssubItem)
                    If ReportFilters(9) = "Y" Then
                        If Not IsDBNull(msRs.Fields("narration").Value) Then
                            Itmx(0) = ""
                            Itmx(1) = msRs.Fields("narration").Value
                            Itmx(2) = ""
                            Itmx(3) = ""
                            Itmx(4) = ""
                            Itmx(5) = ""
                            Itmx(6) = ""
                            Itmx(7) = ""

                            MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                            MastList.Items.Add(MssubItem)
                        End If
                    End If

                End If
                msRs.MoveNext()
            Loop
            'If it is on Then It will show on account 
            If ReportFilters(7) = "Y" Then
                ' The on-account figure adds four parts: the account's v12 value, the sum of
                ' tran2.v3 where mastercode1 is the account within the date range, masteropening
                ' amounts in the date range with vchtype above 0, and all masteropening amounts
                ' with vchtype 0 regardless of date.
                Dim mrstmp As New ADODB.Recordset
                Dim tmpstr As String = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                tmpstr = tmpstr & " and dated >= " & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FromDateSaveFormat(CDate(ReportFilters(4)), 0, False) & " "
                tmpstr = tmpstr & ") as vchamt  "
                tmpstr = tmpstr & "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                tmpstr = tmpstr & " and dated >= " & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FromDateSaveFormat(CDate(ReportFilters(4)), 0, False) & " "
                tmpstr = tmpstr & " and vchtype>0 ) as refamt "
                tmpstr = tmpstr & " ,(select sum(amount) from masteropening where mastercode=master1.code  and vchtype=0) as refamt1"
                tmpstr = tmpstr & " from master1 where code in (select code from master1 where mastertype=2 and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "'))"
                mrstmp = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)
                ' Each null sum becomes 0 before adding, so an account with no tran2 rows still
                ' gets a figure; opening 500, vchamt -2000, refamt 1500 and refamt1 0 total 0. If
                ' several masters match the name or alias, each later one overwrites Lbl_Footer4.
                Do While Not mrstmp.EOF
                    Dim tmpamt1, tmpamt2, tmpopening, refamt3 As Object
                    If Not IsDBNull(mrstmp.Fields("vchamt").Value) Then
                        tmpamt1 = mrstmp.Fields("vchamt").Value
                    Else
                        tmpamt1 = 0
                    End If
                    If Not IsDBNull(mrstmp.Fields("refamt").Value) Then
                        tmpamt2 = mrstmp.Fields("refamt").Value
                    Else
                        tmpamt2 = 0
                    End If
                    If Not IsDBNull(mrstmp.Fields("opening").Value) Then
                        tmpopening = mrstmp.Fields("opening").Value
                    Else
                        tmpopening = 0
                    End If
                    If Not IsDBNull(mrstmp.Fields("refamt1").Value) Then
                        refamt3 = mrstmp.Fields("refamt1").Value
                    Else
                        refamt3 = 0
                    End If
                    ' The four parts are summed and formatted by FormatBalanceAmount, which is
                    ' also given Lable11.
                    Lbl_Footer4.Text = " ( On Account: " & FormatBalanceAmount(tmpamt1 + tmpamt2 + tmpopening + refamt3, Lable11) & " )"
                    mrstmp.MoveNext()
                Loop
            End If

            ' The ledger balance at the to-date comes from GetAccountBalance. A negative result is
            ' shown negated with Dr and anything else as is with Cr, so -1200 reads 1200 Dr. Here
            ' the account code comes from MasterName2Code on the name alone.
            If ReportFilters(8) = "Y" Then
                Dim LedgerBalance As Double = AcMaster.GetAccountBalance(AcMaster.MasterName2Code(CStr(ReportFilters(2)), 2, 0), CDate(ReportFilters(4)), 0, True, False)
                If LedgerBalance < 0 Then
                    Lbl_Footer3.Text = "(Ledger Balance : " & FRound(LedgerBalance * -1, Ccur.CurrencyDecimalPlace) & " Dr)"
                Else
                    Lbl_Footer3.Text = "(Ledger Balance : " & FRound(LedgerBalance, Ccur.CurrencyDecimalPlace) & " Cr)"
                End If
            End If
        Else
            ' Grouped mode covers every mode other than ONE. Rows arrive ordered by mastercode,
            ' and each account gets a header row, its bills, then trailer rows once the next
            ' record belongs to another account or the data ends.
            Dim CheckCode As Object = 999999999999999
            tmpxcnt = 1
            Do While Not msRs.EOF

                If AppGlobals.reportAbort Then Exit Do

                PrgressBar.Value = CInt((tmpxcnt / msRs.RecordCount) * 100)
                tmpxcnt = tmpxcnt + 1

                Itmx(0) = ""
                Itmx(1) = ""
                Itmx(2) = ""
                Itmx(3) = ""
                Itmx(4) = ""
                Itmx(5) = ""
                Itmx(6) = ""
                Itmx(7) = ""

                ' CheckCode keeps this record's mastercode after MoveNext, so the trailer step
                ' below can compare it with the next record and query this account's figures.
                CheckCode = msRs.Fields("mastercode").Value

                ' A header row is added whenever the mastercode differs from the previous
                ' record's. A null account name, from a code with no master1 row, shows as **
                ' ----- **.
                If LastMasterCode <> msRs.Fields("mastercode").Value Then
                    If IsDBNull(msRs.Fields("account").Value) Then
                        Itmx(1) = "** ----- **"
                    Else
                        Itmx(1) = "** " & msRs.Fields("account").Value & " **"
                    End If
                    Dim MssubItem As System.Windows.Forms.ListViewItem
                    MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                    MastList.Items.Add(MssubItem)
                End If

                ' Updated after the header test, so the next record is compared with this one.
                LastMasterCode = msRs.Fields("mastercode").Value
                Itmx(0) = ""
                Itmx(1) = ""
                Itmx(2) = ""
                Itmx(3) = ""
                Itmx(4) = ""
                Itmx(5) = ""
                Itmx(6) = ""
                Itmx(7) = ""

                ' Group-end flag, recomputed after each MoveNext.
                Dim GrandFinalTotal As Boolean
                ' Bill rows are built exactly as in the ONE loop, for both the pending-only and
                ' unfiltered cases, and add to the same three footer totals.
                If ReportFilters(6) = "Y" Then
                    If msRs.Fields("pending").Value <> 0 Then
                        Itmx(0) = msRs.Fields("refno").Value
                        Itmx(1) = AcMaster.Vchtype2ShortName(msRs.Fields("vchtype").Value)
                        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                            Itmx(2) = VchGlb(msRs.Fields("dated").Value)
                        Else
                            Itmx(2) = Format(msRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        If msRs.Fields("amount").Value > 0 Then
                            Itmx(3) = FRound(msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                        Else
                            Itmx(3) = FRound(msRs.Fields("amount").Value * -1, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + (msRs.Fields("amount").Value * -1), Ccur.CurrencyDecimalPlace)
                        End If
                        If msRs.Fields("pending").Value > 0 Then
                            Itmx(4) = FRound(msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FRound(CDbl(Throw_Total_Footer(4)) + msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                        Else
                            Itmx(5) = FRound(msRs.Fields("pending").Value * -1, Ccur.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FRound(CDbl(Throw_Total_Footer(5)) + (msRs.Fields("pending").Value * -1), Ccur.CurrencyDecimalPlace)
                        End If
                        If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                            Itmx(6) = VchGlb(msRs.Fields("duedate").Value)
                        Else
                            Itmx(6) = Format(msRs.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        Dim DD As Object = DateDiff(DateInterval.Day, CDate(msRs.Fields("dated").Value), CDate(ReportFilters(5)))
                        If DD > 0 Then
                            Itmx(7) = DD
                        Else
                            Itmx(7) = " "
                        End If
                        ' Called with the bill's own mastercode, which within a group always
                        ' equals CheckCode.
                        addMasterDataWithOldRef(MastList, Itmx, msRs.Fields("Vchcode").Value, 1, 1, 1, msRs.Fields("masterCode").Value)
                        Dim MssubItem As System.Windows.Forms.ListViewItem
                        MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                        If msRs.Fields("vchtype").Value = 0 Then
                            MssubItem.Tag = "tempvalue1" & ";" & "BillReferenceDetails" & ";" & "Y" & ";" & AcMaster.MasterCode2Name(msRs.Fields("mastercode").Value) & ";" & msRs.Fields("refno").Value & ";" & "Y" & ";"
                        Else
                            MssubItem.Tag = "tempvalue" & ";" & msRs.Fields("vchcode").Value & ";" & msRs.Fields("vchtype").Value & ";" & msRs.Fields("seriescode").Value & ";"
                        End If
                        MastList.Items.Add(MssubItem)
                        If ReportFilters(9) = "Y" Then
                            If Not IsDBNull(msRs.Fields("narration").Value) Then
                                Itmx(0) = ""
                                Itmx(1) = msRs.Fields("narration").Value
                                Itmx(2) = ""
                                Itmx(3) = ""
                                Itmx(4) = ""
                                Itmx(5) = ""
                                Itmx(6) = ""
                                Itmx(7) = ""

                                MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                                MastList.Items.Add(MssubItem)
                            End If
                        End If
                    End If
                Else
                    ' The unfiltered grouped path lists every bill of the account, settled or not.
                    Itmx(0) = msRs.Fields("refno").Value
                    Itmx(1) = AcMaster.Vchtype2ShortName(msRs.Fields("vchtype").Value)
                    If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                        Itmx(2) = VchGlb(msRs.Fields("dated").Value)
                    Else
                        Itmx(2) = Format(msRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    If msRs.Fields("amount").Value > 0 Then
                        Itmx(3) = FRound(msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + msRs.Fields("amount").Value, Ccur.CurrencyDecimalPlace)
                    Else
                        Itmx(3) = FRound(msRs.Fields("amount").Value * -1, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FRound(CDbl(Throw_Total_Footer(3)) + (msRs.Fields("amount").Value * -1), Ccur.CurrencyDecimalPlace)
                    End If
                    If msRs.Fields("pending").Value > 0 Then
                        Itmx(4) = FRound(msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = FRound(CDbl(Throw_Total_Footer(4)) + msRs.Fields("pending").Value, Ccur.CurrencyDecimalPlace)
                    Else
                        Itmx(5) = FRound(msRs.Fields("pending").Value * -1, Ccur.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = FRound(CDbl(Throw_Total_Footer(5)) + (msRs.Fields("pending").Value * -1), Ccur.CurrencyDecimalPlace)
                    End If
                    If AppGlobals.Comp_CompanyDateType = VchGlbDateType Then
                        Itmx(6) = VchGlb(msRs.Fields("duedate").Value)
                    Else
                        Itmx(6) = Format(msRs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Dim DD As Object = DateDiff(DateInterval.Day, CDate(msRs.Fields("dated").Value), CDate(ReportFilters(5)))
                    If DD > 0 Then
                        Itmx(7) = DD
                    Else
                        Itmx(7) = " "
                    End If
                    addMasterDataWithOldRef(MastList, Itmx, msRs.Fields("Vchcode").Value, 1, 1, 1, msRs.Fields("masterCode").Value)
                    Dim MssubItem As System.Windows.Forms.ListViewItem
                    MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                    If msRs.Fields("vchtype").Value = 0 Then
                        MssubItem.Tag = "tempvalue1" & ";" & "BillReferenceDetails" & ";" & "Y" & ";" & AcMaster.MasterCode2Name(msRs.Fields("mastercode").Value) & ";" & msRs.Fields("refno").Value & ";" & "Y" & ";"
                    Else
                        MssubItem.Tag = "tempvalue" & ";" & msRs.Fields("vchcode").Value & ";" & msRs.Fields("vchtype").Value & ";" & msRs.Fields("seriescode").Value & ";"
                    End If
                    MastList.Items.Add(MssubItem)
                    If ReportFilters(9) = "Y" Then
                        If Not IsDBNull(msRs.Fields("narration").Value) Then
                            Itmx(0) = ""
                            Itmx(1) = msRs.Fields("narration").Value
                            Itmx(2) = ""
                            Itmx(3) = ""
                            Itmx(4) = ""
                            Itmx(5) = ""
                            Itmx(6) = ""
                            Itmx(7) = ""

                            MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                            MastList.Items.Add(MssubItem)
                        End If
                    End If
                End If
                ' The move comes before the group-end test so the test can see whether a next
                ' record exists and which account it belongs to.
                msRs.MoveNext()

                ' EOF or a different mastercode closes the current account. With codes 5, 5, 8 the
                ' trailer follows the second and the third records.
                If msRs.EOF = True Then
                    GrandFinalTotal = True
                ElseIf CheckCode <> msRs.Fields("mastercode").Value Then
                    GrandFinalTotal = True
                Else
                    GrandFinalTotal = False
                End If


                If GrandFinalTotal = True Then

                    ' The on-account trailer starts with a blank row, then adds one row per master
                    ' matching CheckCode, using the same four-part sum as the ONE-mode footer.
                    If ReportFilters(7) = "Y" Then
                        Itmx(0) = ""
                        Itmx(1) = ""
                        Itmx(2) = ""
                        Itmx(3) = ""
                        Itmx(4) = ""
                        Itmx(5) = ""
                        Itmx(6) = ""
                        Itmx(7) = ""

                        Dim MssubItem As System.Windows.Forms.ListViewItem
                        MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                        MastList.Items.Add(MssubItem)

                        Dim mrstmp As New ADODB.Recordset
                        Dim tmpstr As String = "select code,v12 as opening,(select sum(v3) from tran2 where mastercode1=master1.code "
                        tmpstr = tmpstr & "and dated >= " & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FromDateSaveFormat(CDate(ReportFilters(4)), 0, False) & ""
                        tmpstr = tmpstr & ") as vchamt  "
                        tmpstr = tmpstr & "  ,(select sum(amount) from masteropening where mastercode=master1.code "
                        tmpstr = tmpstr & "and dated >= " & FromDateSaveFormat(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FromDateSaveFormat(CDate(ReportFilters(4)), 0, False) & ""
                        tmpstr = tmpstr & "and vchtype>0) as refamt "
                        tmpstr = tmpstr & "  ,(select sum(amount) from masteropening where mastercode=master1.code  and vchtype=0) as refamt1"
                        ' CheckCode is inserted into the IN list as a bare value, so the query
                        ' covers only the account whose group just ended.
                        tmpstr = tmpstr & "  from master1 where code in (" & CheckCode & "  )"
                        mrstmp = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)

                        Do While Not mrstmp.EOF

                            Dim tmpamt1, tmpamt2, tmpopening, refamt3 As Object
                            If Not IsDBNull(mrstmp.Fields("vchamt").Value) Then
                                tmpamt1 = mrstmp.Fields("vchamt").Value
                            Else
                                tmpamt1 = 0
                            End If
                            If Not IsDBNull(mrstmp.Fields("refamt").Value) Then
                                tmpamt2 = mrstmp.Fields("refamt").Value
                            Else
                                tmpamt2 = 0
                            End If
                            If Not IsDBNull(mrstmp.Fields("opening").Value) Then
                                tmpopening = mrstmp.Fields("opening").Value
                            Else
                                tmpopening = 0
                            End If
                            If Not IsDBNull(mrstmp.Fields("refamt1").Value) Then
                                refamt3 = mrstmp.Fields("refamt1").Value
                            Else
                                refamt3 = 0
                            End If
                            ' Unlike the ONE-mode footer, the on-account figure becomes a list row
                            ' with its text in the Type column.
                            Itmx(1) = "On Account: " & FormatBalanceAmount(tmpopening + tmpamt2 + tmpamt1 + refamt3, Lable11)
                            Itmx(0) = ""
                            Itmx(2) = ""
                            Itmx(3) = ""
                            Itmx(4) = ""
                            Itmx(5) = ""
                            Itmx(6) = ""
                            Itmx(7) = ""

                            MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                            MastList.Items.Add(MssubItem)
                            mrstmp.MoveNext()
                        Loop
                    End If

                    ' Ledger-balance row for the account just closed, computed as in the ONE-mode
                    ' footer but from CheckCode converted to Long.
                    If ReportFilters(8) = "Y" Then
                        Itmx(0) = ""
                        Itmx(1) = ""
                        Itmx(2) = ""
                        Itmx(3) = ""
                        Itmx(4) = ""
                        Itmx(5) = ""
                        Itmx(6) = ""
                        Itmx(7) = ""

                        ' The balance is taken at the to-date in filter 4, not at the as-on date
                        ' in filter 5.
                        Dim aYearClosingBalance As Double = AcMaster.GetAccountBalance(CLng(CheckCode), CDate(ReportFilters(4)), 0, True, False)
                        If aYearClosingBalance < 0 Then
                            Itmx(1) = "Ledger Balance : " & FRound(aYearClosingBalance * -1, Ccur.CurrencyDecimalPlace) & " Dr"
                            Dim MssubItem As System.Windows.Forms.ListViewItem
                            MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                            ' Ledger-balance rows are coloured blue in both the Dr and the Cr
                            ' case, setting them apart from bill rows.
                            MssubItem.ForeColor = Color.Blue
                            MastList.Items.Add(MssubItem)
                        Else
                            Itmx(1) = "Ledger Balance : " & FRound(aYearClosingBalance, Ccur.CurrencyDecimalPlace) & " Cr"
                            Dim MssubItem As System.Windows.Forms.ListViewItem
                            MssubItem = New System.Windows.Forms.ListViewItem(Itmx)
                            MssubItem.ForeColor = Color.Blue
                            MastList.Items.Add(MssubItem)
                        End If
                    End If

                    ' A blank row always closes each account's block, whether or not filters 7 and
                    ' 8 added trailer rows.
                    Itmx(0) = ""
                    Itmx(1) = ""
                    Itmx(2) = ""
                    Itmx(3) = ""
                    Itmx(4) = ""
                    Itmx(5) = ""
                    Itmx(6) = ""
                    Itmx(7) = ""

                    Dim MssubItem1 As System.Windows.Forms.ListViewItem
                    MssubItem1 = New System.Windows.Forms.ListViewItem(Itmx)
                    MastList.Items.Add(MssubItem1)
                End If

            Loop
        End If
        ' The totals array is replaced by whatever SetFooterArrayFromList returns for the finished
        ' list; because the parameter is ByRef, the caller receives that array.
        Throw_Total_Footer = SetFooterArrayFromList(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' Both shared flags end True, the same state the early exit at the top leaves. Since both
        ' loops stop while reportAbort is True, a run that starts with it still True adds no bill
        ' rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the hidden progress bar and the finished list repaint before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
