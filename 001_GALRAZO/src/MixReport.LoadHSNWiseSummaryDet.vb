' Builds an HSN-wise GST summary report in a ListView, one row per voucher, item and tax rate,
' with running column totals kept in Throw_Total_Footer. It first sets the columns and header
' labels from the positional ReportFilters list. It then builds one SQL query against gstsummary
' from those same filters and runs it through the shared query executor. Finally it walks the
' recordset, filling each row's cells in the same order the optional columns were added. If it is
' called while RefreshReport is checked and ReportReload is already True, it skips loading and
' only sets the shared abort flags and hides the progress bar.
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 chooses the voucher types, 1 is the account scope
    ''' with 2 or 3 as the group or account name, and 4 and 5 are the date range. Entry 6 is the
    ''' unit kind with 7 as its code, 8 is the HSN, 9, 10 and 11 are "Y" or "Master" switches, 12 is
    ''' the tax rate, and 13 is "B2B" or "B2C". ReportReload is ByRef, so setting it here is seen by
    ''' the caller on the next call.
    ''' </summary>
    Public Sub LoadHSNWiseSummaryDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim adminSetup As GALRAZO.ConfigurationInfo.udtGSTInfoConfiguration = AppGlobals.GstInfoSettings
        Const SeparateDate As String = CompanyDateTypeAD
        Dim DbExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim RSi As Long
        ' Holds the row's cells by column position. At most positions 0 to 12 are filled, which
        ' happens when the tax rate, cess and additional cess columns are all shown.
        Dim MasterName(16) As String
        Dim ListLoad As ListViewItem

        ' A repeat call while a report is already loaded and refresh is checked acts as a stop
        ' request: it raises reportAbort, which the row loop below checks, instead of rebuilding
        ' the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before loading, so that the next call with RefreshReport checked takes the stop
            ' branch above.
            ReportReload = True
            LableHading.Text = "HSN Wise Summary Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            WriteReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim filtr As String = ""
            ' With "ALL" the branch filter stays empty. Otherwise ListAllBranches supplies the
            ' seriescode list, with its second argument False for a single branch and True for a
            ' group.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    filtr = filtr & " and seriescode in (" & ListAllBranches(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    filtr = filtr & " and seriescode in (" & ListAllBranches(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Amt", 150, HorizontalAlignment.Right)
            ' The optional columns added here (tax rate, cess, additional cess) must keep this
            ' order, because the row loop advances its cell index under the same conditions.
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Tax Rate", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("IGST Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt", 150, HorizontalAlignment.Right)
            ' Only the header text differs for the union territory case; the same sgstamt sum
            ' fills this column either way.
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableCess Or adminSetup.EnableCess Then
                MastList.Columns.Add("Cess Amt", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableACess Or adminSetup.EnableAddCess Then
                MastList.Columns.Add("Acess Amt", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Total Tax", 150, HorizontalAlignment.Right)
            LoadReportColumns("HSNWiseSummaryDet", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header2.Text = "HSN No. : " & ReportFilters(8)
            ' The unit line shows the unit kind from entry 6 and the name that
            ' MasterData.MasterCode2Name returns for the code in entry 7.
            Lbl_Header3.Text = "Unit : " & ReportFilters(6) & " (" & MasterData.MasterCode2Name(ReportFilters(7)) & ")"
            If ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Selected Accounts"
            End If

            ' The date range is shown with getDateSepName when the company date type matches
            ' CompanyDateTypeAD; otherwise it is shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = SeparateDate Then
                Lbl_Header5.Text = "Date From : " & getDateSepName(CDate(ReportFilters(4))) & " To : " & getDateSepName(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            ' Sums taxable amount, each tax and all three quantity kinds per group. Particulars
            ' comes from the master1 name of the item code, not the party.
            Dim qur As String = "select vchcode,partycode,(select name from master1 where code=gstsummary.itemcode) as pname,dated,seriescode,vchtype,itemcode,vchno,sum(taxamt) as TxableAmt,sum(igstamt) as IgstAmt1"
            qur = qur & ",sum(cgstamt) as CgstAmt1,sum(sgstamt) as SgstAmt1,sum(surchargeamt) as CessAmt1,sum(acessamt) as ACessAmt1"
            qur = qur & ",sum(itmmainqty) as MainQty,sum(itmaltqty) as AltQty,sum(itmsubqty) as SubQty"
            qur = qur & " ,taxrate "
            ' The date bounds are inclusive on both ends. filtr already starts with " and", so it
            ' can be appended directly.
            qur = qur & " from gstsummary where dated>=" & ConvertDate2SqlFormat(CDate(ReportFilters(4)), 0, False) & " and  dated<=" & ConvertDate2SqlFormat(CDate(ReportFilters(5)), 0, False) & "  " & filtr
            ' For "Inward", voucher type 2 is always included and 10 is added when entry 9 is "Y".
            ' For any other value, type 9 is included and 3 is added under the same switch.
            If ReportFilters(0) = "Inward" Then
                If ReportFilters(9) = "Y" Then
                    qur = qur & " and vchtype in (" & 2 & "," & 10 & ") "
                Else
                    qur = qur & " and vchtype in (" & 2 & " ) "

                End If
            Else
                If ReportFilters(9) = "Y" Then
                    qur = qur & " and vchtype in (" & 9 & "," & 3 & ") "
                Else
                    qur = qur & " and vchtype in (" & 9 & " ) "
                End If
            End If
            ' In "Master" mode, items are matched through master1: T5 must equal the HSN, and the
            ' unit code must sit in v1, v4 or v8 for Main, Alternate or Sub units. Otherwise the
            ' HSNCode stored on the summary row is compared directly. Single quotes in the HSN are
            ' doubled to keep the literal intact.
            If ReportFilters(10) = "Master" Then
                If ReportFilters(6) = "Main" Then
                    qur = qur & " and itemcode in (select code from master1 where T5='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' and v1=" & CLng(ReportFilters(7)) & ") "
                ElseIf ReportFilters(6) = "Alternate" Then
                    qur = qur & " and itemcode in (select code from master1 where T5='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' and v4=" & CLng(ReportFilters(7)) & ") "
                ElseIf ReportFilters(6) = "Sub" Then
                    qur = qur & " and itemcode in (select code from master1 where T5='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' and v8=" & CLng(ReportFilters(7)) & ") "
                End If
            Else
                qur = qur & " and HSNCode = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "' "
            End If
            If ReportFilters(11) = "Y" Then
                ' Val turns a non-numeric rate into 0, and Str then writes it as a plain numeric
                ' literal, so this filter always yields valid SQL.
                qur = qur & " and taxrate = " & Str(Val(ReportFilters(12))) & " "
            End If
            ' B2B keeps parties whose t10 in master1 is non-empty, and B2C keeps those whose t10
            ' is empty. Any other value of entry 13 applies no party-type filter.
            If ReportFilters(13) = "B2B" Then
                qur = qur & " and (select t10 from master1 where code = gstsummary.partycode) <> '' "
            ElseIf ReportFilters(13) = "B2C" Then
                qur = qur & " and (select t10 from master1 where code = gstsummary.partycode) = '' "
            End If
            If ReportFilters(1) = "ALL" Then
                qur = qur & "  "
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The group list is whatever QuotedStr returns, followed by -1, inside the
                ' parentheses of the IN clause.
                qur = qur & "  and partycode in (select code from master1 where parentgrp in (" & QuotedStr(ReportFilters(2), False) & "-1))"
            ElseIf ReportFilters(1) = "ONE" Then
                qur = qur & "  and partycode in (" & MasterData.MasterName2Code(ReportFilters(3), 2, 0) & ")"
            ElseIf ReportFilters(1) = "SELECTED" Then
                qur = qur & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            ' taxrate is already a grouping column, so one voucher item with two rates yields two
            ' rows even when the rate filter is off.
            qur = qur & " group by vchcode,partycode,dated,seriescode,vchtype,itemcode ,vchno,taxrate"
            If ReportFilters(11) = "Y" Then
                qur = qur & " ,taxrate "
            End If
            ' Rows come out in date order, then voucher number, then voucher code, so each
            ' voucher's items stay together.
            qur = qur & " order by dated,vchno,vchcode"
            Dim rsRegister As Recordset
            rsRegister = New Recordset
            rsRegister = DbExecuteQuery.RunSqlQueryReturn(qur, 1)
            RSi = 1
            ' ADO reports -1 when a recordset cannot give its count. In that case nothing is
            ' loaded, and the division used for the progress value is never reached.
            If rsRegister.RecordCount > 0 Then
                Do While Not rsRegister.EOF
                    ' The loop stops at the first record after reportAbort becomes True. Rows
                    ' already added stay in the list, and the footer keeps the totals up to that
                    ' point.
                    If AppGlobals.reportAbort = True Then Exit Do
                    ' RSi counts records from 1. For example, the 50th of 200 records sets the bar
                    ' to 25, and the last record sets it to 100.
                    PrgressBar.Value = (RSi / rsRegister.RecordCount) * 100
                    RSi = RSi + 1
                    ' Only positions 0 to 10 are reset per row. Positions 11 and 12 are filled
                    ' only when all optional columns are shown, and in that case they are written
                    ' on every row.
                    MasterName(0) = ""
                    MasterName(1) = ""
                    MasterName(2) = ""
                    MasterName(3) = ""
                    MasterName(4) = ""
                    MasterName(5) = ""
                    MasterName(6) = ""
                    MasterName(7) = ""
                    MasterName(8) = ""
                    MasterName(9) = ""
                    MasterName(10) = ""
                    ' A group whose main quantity is null is skipped entirely, even when the
                    ' report uses alternate or sub units. MoveNext still runs for it.
                    If Not IsDBNull(rsRegister.Fields("mainqty").Value) Then
                        If AppGlobals.Comp_CompanyDateType = SeparateDate Then
                            MasterName(0) = getDateSepName(CDate(rsRegister.Fields("dated").Value))
                        Else
                            MasterName(0) = Format(rsRegister.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        MasterName(1) = Trim(rsRegister.Fields("vchno").Value)
                        MasterName(2) = rsRegister.Fields("pname").Value
                        ' Any unit kind other than "Main" or "Alternate" falls through to SubQty.
                        ' Negative quantities are shown and totalled as positive values, so rows
                        ' of -5 and 3 give a footer quantity of 8.
                        If ReportFilters(6) = "Main" Then
                            If rsRegister.Fields("MainQty").Value < 0 Then
                                MasterName(3) = (toDecimal(rsRegister.Fields("MainQty").Value * (-1), 2))
                                ' A blank footer slot is seeded with 0 so that CDbl does not fail
                                ' on the first addition.
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("MainQty").Value * (-1)), 2)
                            Else
                                MasterName(3) = (toDecimal(rsRegister.Fields("MainQty").Value, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("MainQty").Value), 2)
                            End If
                        ElseIf ReportFilters(6) = "Alternate" Then
                            If rsRegister.Fields("AltQty").Value < 0 Then
                                MasterName(3) = (toDecimal(rsRegister.Fields("AltQty").Value * (-1), 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("AltQty").Value * (-1)), 2)
                            Else
                                MasterName(3) = (toDecimal(rsRegister.Fields("AltQty").Value, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("AltQty").Value), 2)
                            End If
                        Else
                            If rsRegister.Fields("SubQty").Value < 0 Then
                                MasterName(3) = (toDecimal(rsRegister.Fields("SubQty").Value * (-1), 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("SubQty").Value * (-1)), 2)
                            Else
                                MasterName(3) = (toDecimal(rsRegister.Fields("SubQty").Value, 2))
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = toDecimal(CDbl(Throw_Total_Footer(3)) + CDbl(rsRegister.Fields("SubQty").Value), 2)
                            End If
                        End If

                        Dim TxableAmt1 As Double = 0
                        Dim IgstAmt As Double = 0
                        Dim CgstAmt As Double = 0
                        Dim SgstAmt As Double = 0
                        Dim CessAmt As Double = 0
                        Dim ACessAmt As Double = 0
                        Dim TotalTaxAmt As Double = 0
                        Dim TotalValueAmt As Double = 0

                        ' Null sums count as 0. Negative sums are made positive, so inward and
                        ' outward voucher types both show positive amounts.
                        If Not IsDBNull(rsRegister.Fields("TxableAmt").Value) Then
                            TxableAmt1 = rsRegister.Fields("TxableAmt").Value
                            If TxableAmt1 < 0 Then
                                TxableAmt1 = TxableAmt1 * (-1)
                            End If
                        End If

                        If Not IsDBNull(rsRegister.Fields("IgstAmt1").Value) Then
                            IgstAmt = rsRegister.Fields("IgstAmt1").Value
                            If IgstAmt < 0 Then
                                IgstAmt = IgstAmt * (-1)
                            End If
                        End If

                        If Not IsDBNull(rsRegister.Fields("CgstAmt1").Value) Then
                            CgstAmt = rsRegister.Fields("CgstAmt1").Value
                            If CgstAmt < 0 Then
                                CgstAmt = CgstAmt * (-1)
                            End If
                        End If

                        If Not IsDBNull(rsRegister.Fields("SgstAmt1").Value) Then
                            SgstAmt = rsRegister.Fields("SgstAmt1").Value
                            If SgstAmt < 0 Then
                                SgstAmt = SgstAmt * (-1)
                            End If
                        End If

                        ' When neither the company nor the GST setup enables cess, CessAmt stays 0
                        ' and adds nothing to either total. The same holds for additional cess
                        ' below.
                        If AppGlobals.Comp_EnableCess Or adminSetup.EnableCess Then
                            If Not IsDBNull(rsRegister.Fields("CessAmt1").Value) Then
                                CessAmt = rsRegister.Fields("CessAmt1").Value
                                If CessAmt < 0 Then
                                    CessAmt = CessAmt * (-1)
                                End If
                            End If
                        End If

                        If AppGlobals.Comp_EnableACess Or adminSetup.EnableAddCess Then
                            If Not IsDBNull(rsRegister.Fields("ACessAmt1").Value) Then
                                ACessAmt = rsRegister.Fields("ACessAmt1").Value
                                If ACessAmt < 0 Then
                                    ACessAmt = ACessAmt * (-1)
                                End If
                            End If
                        End If

                        ' For example, a taxable amount of 1000 with CGST 90 and SGST 90 gives a
                        ' total amount of 1180 and a total tax of 180.
                        TotalValueAmt = (TxableAmt1 + IgstAmt + CgstAmt + SgstAmt + CessAmt + ACessAmt)
                        TotalTaxAmt = (IgstAmt + CgstAmt + SgstAmt + CessAmt + ACessAmt)

                        ' count walks the cells in header order. With the tax rate shown and both
                        ' cess columns hidden, IGST goes to position 7, CGST to 8, SGST to 9 and
                        ' total tax to 10.
                        Dim count As Integer = 4
                        MasterName(count) = (toDecimal(TotalValueAmt, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(TotalValueAmt), 2)
                        count = count + 1

                        MasterName(count) = (toDecimal(TxableAmt1, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(TxableAmt1), 2)
                        count = count + 1

                        ' The rate cell is not added to the footer. When taxrate is null the cell
                        ' stays blank, but count still advances, so the later cells keep their
                        ' columns.
                        If ReportFilters(11) = "Y" Then
                            If Not IsDBNull(rsRegister.Fields("taxrate").Value) Then
                                MasterName(count) = (toDecimal(rsRegister.Fields("taxrate").Value, 2))
                            End If
                            count = count + 1
                        End If

                        MasterName(count) = (toDecimal(IgstAmt, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(IgstAmt), 2)
                        count = count + 1

                        MasterName(count) = (toDecimal(CgstAmt, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(CgstAmt), 2)
                        count = count + 1

                        MasterName(count) = (toDecimal(SgstAmt, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(SgstAmt), 2)
                        count = count + 1

                        If AppGlobals.Comp_EnableCess Or adminSetup.EnableCess Then
                            MasterName(count) = (toDecimal(CessAmt, 2))
                            If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                            Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(CessAmt), 2)
                            count = count + 1
                        End If

                        If AppGlobals.Comp_EnableACess Or adminSetup.EnableAddCess Then
                            MasterName(count) = (toDecimal(ACessAmt, 2))
                            If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                            Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(ACessAmt), 2)
                            count = count + 1
                        End If

                        ' Total tax is always the last cell, at whatever position the optional
                        ' columns leave count.
                        MasterName(count) = (toDecimal(TotalTaxAmt, 2))
                        If Len(Trim(Throw_Total_Footer(count))) = 0 Then Throw_Total_Footer(count) = 0
                        Throw_Total_Footer(count) = toDecimal(CDbl(Throw_Total_Footer(count)) + CDbl(TotalTaxAmt), 2)

                        ListLoad = New ListViewItem(MasterName)
                        ' The Tag joins vchcode, vchtype, seriescode and itemcode with semicolons,
                        ' including a trailing one, so the row can be traced back to its voucher
                        ' and item.
                        ListLoad.Tag = rsRegister.Fields("vchcode").Value & ";" & rsRegister.Fields("vchtype").Value & ";" & rsRegister.Fields("seriescode").Value & ";" & rsRegister.Fields("itemcode").Value & ";"
                        MastList.Items.Add(ListLoad)
                    End If
                    rsRegister.MoveNext()
                Loop
            End If
        End If
        ' Runs after both a finished load and a stop request, leaving both shared flags True and
        ' the progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
