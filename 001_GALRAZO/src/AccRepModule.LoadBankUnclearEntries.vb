' Builds a bank reconciliation listing of entries not yet cleared into a caller-supplied ListView,
' and also works as a stop switch for a load already under way. Each call either only raises the
' shared ReportOptions stop flags, or rebuilds the columns and header labels and reads two
' recordsets. Both recordsets are filtered by the chosen account's code and the inclusive date
' range, and each qualifying record becomes one row. Running totals are kept as formatted text in
' the caller's footer array and are parsed, added to and reformatted row by row. Option Strict Off
' is relied on throughout: recordset values, ArrayList items and footer strings are compared and
' converted through late binding and implicit conversions.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' Fills MastList with the uncleared entries for one bank account. Opening entries from
    ''' bankrcopn come first, then tran2 vouchers. Deposit, withdrawal and bank totals go into
    ''' Throw_Total_Footer slots 4, 5 and 7. ReportFilters holds the account name at 0, the date
    ''' range at 1 and 2, the "Y" switches for the optional columns at 4 and 5, and the entries
    ''' label at 6.
    ''' </summary>
    Public Sub LoadBankUnclearEntries(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is checked and ReportReload is already True, the call builds
        ' nothing. It raises both ReportOptions flags and hides the progress bar, and the voucher
        ' loop below reads this as a stop request. The build branch sets ReportReload to True
        ' through ByRef, so the caller must set it back to False before a checked refresh can
        ' rebuild the report.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the caller's flag here sends the next call made with the refresh box checked
            ' into the stop branch above.
            ReportReload = True
            LableHading.Text = "Bank Reconciliation - Bank UnClear Entries"
            ' Items and columns are both cleared because the column set changes with the
            ' ReportFilters switches, and rows are filled by position against it.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Deposit (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Withdrawls (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bank Amt (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            ' Optional columns are added in a fixed order, narration first and then instrument
            ' type and number. Every row builder below fills its array in that same order through
            ' InstTypeColum.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
            End If
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)
            End If
            ' Eleven slots, indexes 0 to 10, cover the eight fixed columns plus all three optional
            ' ones. When some options are off, the unused trailing slots stay empty strings and
            ' have no column to show in. One array is reused for every row, which is why each loop
            ' blanks all eleven slots before it fills a row.
            Dim MlistRowT(10) As String
            Dim MlistRow As ListViewItem
            Dim mrs As ADODB.Recordset
            Dim trs As ADODB.Recordset
            Dim strSql As String
            Dim InstTypeColum As Integer
            FillListViewHeaders("BankUnclearEntries", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Lbl_Header4 is set before the second FillHeaderFooter call, while Lbl_Header3 and
            ' Lbl_Header2 are set after it, so the texts assigned below are what those two labels
            ' finally show.
            Lbl_Header4.Text = "Entries : " & ReportFilters(6)
            FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' When the company date setting equals DateFormatTag, dates go through FormatDateFN;
            ' otherwise they use the fixed dd-MM-yyyy pattern. The same choice recurs for every
            ' date cell below, except the clear date of cleared opening entries.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header3.Text = "From : " & FormatDateFN(ReportFilters(1)) & " To : " & FormatDateFN(ReportFilters(2))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            Lbl_Header2.Text = "AccountName : " & ReportFilters(0)

            ' BeginUpdate suspends repainting while rows are added. Both the stop exit in the
            ' voucher loop and the normal end call EndUpdate, so any new exit between them must do
            ' the same.
            MastList.BeginUpdate()
            Dim strOpenSql As String
            ' Opening entries are read with the other account's name pulled in as pname by a
            ' subquery on mastercode2.
            strOpenSql = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
            strOpenSql = strOpenSql & ",(select Name from master1 where code=bankrcopn.mastercode2) as pname "
            ' Both queries turn the account name in ReportFilters(0) into its code through
            ' MasterName2Code, and they write that code and the FormatDateLiteral bounds straight
            ' into the SQL text.
            strOpenSql = strOpenSql & " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
            strOpenSql = strOpenSql & " and entrydate >= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""
            ' Sorting on type first puts every type 0 entry, shown as a deposit, ahead of every
            ' type 1 entry, shown as a withdrawal, with each group in srno order.
            strOpenSql = strOpenSql & " order by type,srno"
            mrs = New ADODB.Recordset
            mrs = QueryExecutor.RunSqlQueryReturn(strOpenSql, 1)
            ' This loop runs only when RecordCount is positive. It reports no progress and makes
            ' no stop check.
            If mrs.RecordCount > 0 Then
                Do While Not mrs.EOF
                    MlistRowT(0) = ""
                    MlistRowT(1) = ""
                    MlistRowT(2) = ""
                    MlistRowT(3) = ""
                    MlistRowT(4) = ""
                    MlistRowT(5) = ""
                    MlistRowT(6) = ""
                    MlistRowT(7) = ""
                    MlistRowT(8) = ""
                    MlistRowT(9) = ""
                    MlistRowT(10) = ""
                    ' An opening entry with status -1 is cleared. It is listed only when its
                    ' clear date is after the report end date in ReportFilters(2).
                    ' Status 0 entries are handled in the ElseIf below and always listed.
                    If mrs.Fields("status").Value = -1 AndAlso CDate(mrs.Fields("cleardate").Value) > CDate(ReportFilters(2)) Then
                        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                            MlistRowT(0) = FormatDateFN(mrs.Fields("entrydate").Value)
                        Else
                            MlistRowT(0) = Format(mrs.Fields("entrydate").Value, "dd-MM-yyyy")
                        End If
                        MlistRowT(1) = "Opn"
                        MlistRowT(2) = mrs.Fields("vchno").Value
                        MlistRowT(3) = If(IsDBNull(mrs.Fields("pname").Value), "", mrs.Fields("pname").Value)
                        ' The type field chooses the column. Type 0 fills Deposit and adds to slot
                        ' 4, and type 1 fills Withdrawals and adds to slot 5. Any other value
                        ' leaves both cells blank and adds nothing, though the row is still
                        ' listed.
                        If mrs.Fields("type").Value = 0 Then
                            MlistRowT(4) = FormatAmount(mrs.Fields("v1").Value, 2)
                            ' The footer slot holds formatted text between rows, so a blank slot
                            ' is first set to 0, then parsed with CDbl, increased by the row
                            ' amount and formatted again to two places. For example, a blank slot
                            ' followed by deposits of 250 and 100 gives 250 and then 350, each
                            ' with two decimals. The method adds to whatever the slot holds on
                            ' entry and does not reset it itself.
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrs.Fields("v1").Value), 2)
                            MlistRowT(5) = ""
                        ElseIf mrs.Fields("type").Value = 1 Then
                            MlistRowT(4) = ""
                            MlistRowT(5) = FormatAmount(mrs.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrs.Fields("v1").Value), 2)
                        End If
                        ' In this branch the status is -1, so the clear date is always filled. It
                        ' uses the fixed dd-MM-yyyy pattern whatever Comp_CompanyDateType says.
                        If IsDBNull(mrs.Fields("status").Value) = False Then
                            If mrs.Fields("status").Value = -1 Then
                                MlistRowT(6) = Format(mrs.Fields("cleardate").Value, "dd-MM-yyyy")
                            ElseIf mrs.Fields("status").Value = 0 Then
                                MlistRowT(6) = ""
                            End If
                        Else
                            MlistRowT(6) = ""
                        End If
                        ' Opening entries leave the Bank Amt column blank and never add to slot 7;
                        ' only voucher rows feed that total.
                        MlistRowT(7) = ""
                        ' Optional columns start at index 8, and InstTypeColum moves one step for
                        ' each one filled. With narration off and instruments on, the type goes to
                        ' 8 and the number to 9. With both on, narration takes 8, the type 9 and
                        ' the number 10.
                        InstTypeColum = 8
                        If ReportFilters(4) = "Y" Then
                            MlistRowT(InstTypeColum) = If(IsDBNull(mrs.Fields("narration").Value), "", mrs.Fields("narration").Value)
                            InstTypeColum = InstTypeColum + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            If IsDBNull(mrs.Fields("insttype").Value) = False Then
                                ' Instrument codes 0 to 8 map to short labels. Any other code
                                ' leaves the slot blank, as it was set at the top of the loop, but
                                ' the index still advances so the instrument number stays in its
                                ' own column.
                                If mrs.Fields("insttype").Value = 1 Then
                                    MlistRowT(InstTypeColum) = "RTGS"
                                ElseIf mrs.Fields("insttype").Value = 2 Then
                                    MlistRowT(InstTypeColum) = "NEFT"
                                ElseIf mrs.Fields("insttype").Value = 3 Then
                                    MlistRowT(InstTypeColum) = "CHQ"
                                ElseIf mrs.Fields("insttype").Value = 4 Then
                                    MlistRowT(InstTypeColum) = "P.O."
                                ElseIf mrs.Fields("insttype").Value = 5 Then
                                    MlistRowT(InstTypeColum) = "D.D"
                                ElseIf mrs.Fields("insttype").Value = 6 Then
                                    MlistRowT(InstTypeColum) = "ECS"
                                ElseIf mrs.Fields("insttype").Value = 7 Then
                                    MlistRowT(InstTypeColum) = "A2A"
                                ElseIf mrs.Fields("insttype").Value = 8 Then
                                    MlistRowT(InstTypeColum) = "Other"
                                ElseIf mrs.Fields("insttype").Value = 0 Then
                                    MlistRowT(InstTypeColum) = "N.A"
                                End If
                                InstTypeColum = InstTypeColum + 1
                            Else
                                MlistRowT(InstTypeColum) = ""
                                InstTypeColum = InstTypeColum + 1
                            End If
                            If IsDBNull(mrs.Fields("instno").Value) = False Then
                                MlistRowT(InstTypeColum) = mrs.Fields("instno").Value
                            Else
                                MlistRowT(InstTypeColum) = ""
                            End If
                        End If
                        MlistRow = New ListViewItem(MlistRowT)
                        ' The tag packs the row kind and its keys, separated by semicolons with a
                        ' trailing one. For example, a type 0 opening entry with srno 12 on
                        ' account code 305 gives Account;0;12;305;. Voucher rows use the Voucher
                        ' prefix instead, so the first field tells the two kinds apart.
                        MlistRow.Tag = "Account" & ";" & mrs.Fields("type").Value & ";" & mrs.Fields("srno").Value & ";" & mrs.Fields("mastercode1").Value & ";"
                        MastList.Items.Add(MlistRow)
                    ElseIf mrs.Fields("status").Value = 0 Then
                        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                            MlistRowT(0) = FormatDateFN(mrs.Fields("entrydate").Value)
                        Else
                            MlistRowT(0) = Format(mrs.Fields("entrydate").Value, "dd-MM-yyyy")
                        End If
                        MlistRowT(1) = "Opn"
                        MlistRowT(2) = mrs.Fields("vchno").Value
                        MlistRowT(3) = If(IsDBNull(mrs.Fields("pname").Value), "", mrs.Fields("pname").Value)
                        If mrs.Fields("type").Value = 0 Then
                            MlistRowT(4) = FormatAmount(mrs.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrs.Fields("v1").Value), 2)
                            MlistRowT(5) = ""
                        ElseIf mrs.Fields("type").Value = 1 Then
                            MlistRowT(4) = ""
                            MlistRowT(5) = FormatAmount(mrs.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrs.Fields("v1").Value), 2)
                        End If
                        If IsDBNull(mrs.Fields("status").Value) = False Then
                            If mrs.Fields("status").Value = -1 Then
                                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                    MlistRowT(6) = FormatDateFN(mrs.Fields("cleardate").Value)
                                Else
                                    MlistRowT(6) = Format(mrs.Fields("cleardate").Value, "dd-MM-yyyy")
                                End If
                            ElseIf mrs.Fields("status").Value = 0 Then
                                MlistRowT(6) = ""
                            End If
                        Else
                            MlistRowT(6) = ""
                        End If
                        MlistRowT(7) = ""
                        InstTypeColum = 8
                        If ReportFilters(4) = "Y" Then
                            MlistRowT(InstTypeColum) = If(IsDBNull(mrs.Fields("narration").Value), "", mrs.Fields("narration").Value)
                            InstTypeColum = InstTypeColum + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            If IsDBNull(mrs.Fields("insttype").Value) = False Then
                                If mrs.Fields("insttype").Value = 1 Then
                                    MlistRowT(InstTypeColum) = "RTGS"
                                ElseIf mrs.Fields("insttype").Value = 2 Then
                                    MlistRowT(InstTypeColum) = "NEFT"
                                ElseIf mrs.Fields("insttype").Value = 3 Then
                                    MlistRowT(InstTypeColum) = "CHQ"
                                ElseIf mrs.Fields("insttype").Value = 4 Then
                                    MlistRowT(InstTypeColum) = "P.O."
                                ElseIf mrs.Fields("insttype").Value = 5 Then
                                    MlistRowT(InstTypeColum) = "D.D"
                                ElseIf mrs.Fields("insttype").Value = 6 Then
                                    MlistRowT(InstTypeColum) = "ECS"
                                ElseIf mrs.Fields("insttype").Value = 7 Then
                                    MlistRowT(InstTypeColum) = "A2A"
                                ElseIf mrs.Fields("insttype").Value = 8 Then
                                    MlistRowT(InstTypeColum) = "Other"
                                ElseIf mrs.Fields("insttype").Value = 0 Then
                                    MlistRowT(InstTypeColum) = "N.A"
                                End If
                                InstTypeColum = InstTypeColum + 1
                            Else
                                MlistRowT(InstTypeColum) = ""
                                InstTypeColum = InstTypeColum + 1
                            End If
                            If IsDBNull(mrs.Fields("instno").Value) = False Then
                                MlistRowT(InstTypeColum) = mrs.Fields("instno").Value
                            Else
                                MlistRowT(InstTypeColum) = ""
                            End If
                        End If
                        MlistRow = New ListViewItem(MlistRowT)
                        MlistRow.Tag = "Account" & ";" & mrs.Fields("type").Value & ";" & mrs.Fields("srno").Value & ";" & mrs.Fields("mastercode1").Value & ";"
                        MastList.Items.Add(MlistRow)
                    End If
                    mrs.MoveNext()
                Loop
            End If
            mrs.Close()
            ' The inner select reads tran2 lines of trantype 0 for the account and date range. It
            ' renames v1 to deposit, v2 to withdraw and v3 to bank, and it carries t1 for the
            ' Narration column, v6 as the instrument code and t2 as the instrument number.
            strSql = "   select vv.*,mm.name as pname1 from (select seriescode,dated,vchtype,vchno,v6,t2,vchcode,mastercode1,v2 as withdraw ,v1 as deposit,t1,srno,clrdated,clrvch,t.v8, "
            ' The counter-account is looked up within the same voucher code and date. If this
            ' line's v8 is negative, the first line by srno with a positive v8 is taken; otherwise
            ' the first line with a negative v8 is taken. The name shown therefore comes from the
            ' opposite side of the entry.
            strSql = strSql & "iif(t.v8<0 ,(select top 1 mastercode1 from tran2 where v8>0 and trantype = 0 and vchcode=t.vchcode and dated = t.dated order by srno),(select top 1 mastercode1 from tran2 where v8<0 and trantype = 0 and vchcode=t.vchcode and dated = t.dated order by srno)) as pname "
            strSql = strSql & ",v3  as bank"
            strSql = strSql & " from tran2 as t where Trantype = 0 "
            strSql = strSql & " and dated >= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""
            strSql = strSql & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  "
            ' Grouping on every selected column folds identical lines into one. The left join
            ' keeps lines whose counter-account has no master1 match, leaving pname1 null.
            ' Ordering by date, voucher code, number and srno keeps each voucher's lines adjacent,
            ' which the VoucherCode check below depends on.
            strSql = strSql & " group by seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1,v2,v3,v8,t1,srno,clrdated,clrvch  ) as vv left join master1 as mm on mm.code = vv.pname order by dated,vchcode,vchno,srno"
            trs = New ADODB.Recordset
            trs = QueryExecutor.RunSqlQueryReturn(strSql, 1)
            ' ProgressCounter starts at 1, so the first record already moves the bar. With 3
            ' records the bar gets 33.33, 66.67 and 100, which are stored in the Integer property
            ' as 33, 67 and 100.
            ProgressCounter = 1
            ' VoucherCode holds the vchcode of the last listed row. Starting it at 0 means the
            ' first listed row prints its voucher heading unless its vchcode is 0.
            Dim VoucherCode As Double = 0
            Dim mangeclr As Boolean = False
            If trs.RecordCount > 0 Then
                Do While Not trs.EOF
                    ' A stop request ends the list update, closes the voucher rows and leaves the
                    ' method, before the flag steps below.
                    ' The stop branch at the top hides the progress bar itself.
                    If ReportOptions.reportAbort = True Then
                        MastList.EndUpdate()
                        trs.Close()
                        Exit Sub
                    End If
                    ' Progress counts every record read, listed or not, so the bar reaches 100 on
                    ' the last record even when few rows are listed.
                    PrgressBar.Value = (ProgressCounter / trs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    MlistRowT(0) = ""
                    MlistRowT(1) = ""
                    MlistRowT(2) = ""
                    MlistRowT(3) = ""
                    MlistRowT(4) = ""
                    MlistRowT(5) = ""
                    MlistRowT(6) = ""
                    MlistRowT(7) = ""
                    MlistRowT(8) = ""
                    MlistRowT(9) = ""
                    MlistRowT(10) = ""
                    ' mangeclr is cleared for each record so that one record's decision never
                    ' carries over to the next.
                    mangeclr = False
                    ' A voucher row counts as uncleared when clrvch is 0, or when its clear date
                    ' is after the report end date in ReportFilters(2), as opening entries are.
                    If trs.Fields("clrvch").Value = 0 Then
                        mangeclr = True
                    ElseIf trs.Fields("clrdated").Value > ReportFilters(2) Then
                        mangeclr = True
                    End If
                    If mangeclr = True Then
                        ' Only the first listed row of a voucher shows its date, short type name
                        ' and number. Later listed rows of the same voucher, which the query order
                        ' makes consecutive, leave those three cells blank and show only the
                        ' account, amounts and instrument details.
                        If VoucherCode <> trs.Fields("vchcode").Value Then
                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                MlistRowT(0) = FormatDateFN(trs.Fields("dated").Value)
                            Else
                                MlistRowT(0) = Format(trs.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            MlistRowT(1) = MasterData.Vchtype2ShortName(CLng(trs.Fields("vchtype").Value))
                            MlistRowT(2) = Trim(trs.Fields("vchno").Value)
                            MlistRowT(3) = If(IsDBNull(trs.Fields("pname1").Value), "", CStr(trs.Fields("pname1").Value))
                            ' A deposit or withdrawal that formats to zero shows as a blank cell
                            ' and is not added to its total. One line fills both columns when both
                            ' amounts are non-zero.
                            If FormatAmount(trs.Fields("deposit").Value, 2) = 0 Then
                                MlistRowT(4) = ""
                            Else
                                MlistRowT(4) = FormatAmount(trs.Fields("deposit").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(trs.Fields("deposit").Value), 2)
                            End If
                            If FormatAmount(trs.Fields("withdraw").Value, 2) = 0 Then
                                MlistRowT(5) = ""
                            Else
                                MlistRowT(5) = FormatAmount(trs.Fields("withdraw").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(trs.Fields("withdraw").Value), 2)
                            End If
                            ' The clear date is shown only when clrvch is -1 and clrdated is not
                            ' null. Rows listed because clrvch is 0 leave column 6 blank, while
                            ' rows listed for a later clear date show that date.
                            If trs.Fields("clrvch").Value = -1 Then
                                If IsDBNull(trs.Fields("clrdated").Value) = False Then
                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        MlistRowT(6) = FormatDateFN(trs.Fields("clrdated").Value)
                                    Else
                                        MlistRowT(6) = Format(trs.Fields("clrdated").Value, "dd-MM-yyyy")
                                    End If
                                Else
                                    MlistRowT(6) = ""
                                End If
                            Else
                                MlistRowT(6) = ""
                            End If
                            ' The bank amount is shown and totalled as an absolute value, so signs
                            ' do not cancel. Amounts of -400 and 250 show as 400.00 and 250.00 and
                            ' together add 650.00 to slot 7.
                            If FormatAmount(trs.Fields("bank").Value, 2) < 0 Then
                                MlistRowT(7) = FormatAmount(trs.Fields("bank").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(trs.Fields("bank").Value * -1), 2)
                            Else
                                MlistRowT(7) = FormatAmount(trs.Fields("bank").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(trs.Fields("bank").Value), 2)
                            End If
                            ' The optional cells follow the same layout as for opening entries,
                            ' with narration from t1, the instrument code from v6 and the
                            ' instrument number from t2.
                            InstTypeColum = 8
                            If ReportFilters(4) = "Y" Then
                                MlistRowT(InstTypeColum) = trs.Fields("t1").Value
                                InstTypeColum = InstTypeColum + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ' Codes use the same mapping as for opening entries. A code
                                ' outside 0 to 8 leaves the type cell blank, and the number still
                                ' goes into the next column.
                                If trs.Fields("v6").Value = 1 Then
                                    MlistRowT(InstTypeColum) = "RTGS"
                                ElseIf trs.Fields("v6").Value = 2 Then
                                    MlistRowT(InstTypeColum) = "NEFT"
                                ElseIf trs.Fields("v6").Value = 3 Then
                                    MlistRowT(InstTypeColum) = "CHQ"
                                ElseIf trs.Fields("v6").Value = 4 Then
                                    MlistRowT(InstTypeColum) = "P.O."
                                ElseIf trs.Fields("v6").Value = 5 Then
                                    MlistRowT(InstTypeColum) = "D.D"
                                ElseIf trs.Fields("v6").Value = 6 Then
                                    MlistRowT(InstTypeColum) = "ECS"
                                ElseIf trs.Fields("v6").Value = 7 Then
                                    MlistRowT(InstTypeColum) = "A2A"
                                ElseIf trs.Fields("v6").Value = 8 Then
                                    MlistRowT(InstTypeColum) = "Other"
                                ElseIf trs.Fields("v6").Value = 0 Then
                                    MlistRowT(InstTypeColum) = "N.A"
                                End If
                                InstTypeColum = InstTypeColum + 1
                                MlistRowT(InstTypeColum) = trs.Fields("t2").Value
                            End If
                        Else
                            ' This is a continuation row of the voucher held in VoucherCode. The
                            ' heading cells are blanked explicitly, and every other cell is filled
                            ' exactly as in the voucher's first row, including the additions to
                            ' the footer totals.
                            MlistRowT(0) = ""
                            MlistRowT(1) = ""
                            MlistRowT(2) = ""
                            MlistRowT(3) = If(IsDBNull(trs.Fields("pname1").Value), "", CStr(trs.Fields("pname1").Value))
                            If FormatAmount(trs.Fields("deposit").Value, 2) = 0 Then
                                MlistRowT(4) = ""
                            Else
                                MlistRowT(4) = FormatAmount(trs.Fields("deposit").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(trs.Fields("deposit").Value), 2)
                            End If
                            If FormatAmount(trs.Fields("withdraw").Value, 2) = 0 Then
                                MlistRowT(5) = ""
                            Else
                                MlistRowT(5) = FormatAmount(trs.Fields("withdraw").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(trs.Fields("withdraw").Value), 2)
                            End If
                            If trs.Fields("clrvch").Value = -1 Then
                                If IsDBNull(trs.Fields("clrdated").Value) = False Then
                                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                        MlistRowT(6) = FormatDateFN(trs.Fields("clrdated").Value)
                                    Else
                                        MlistRowT(6) = Format(trs.Fields("clrdated").Value, "dd-MM-yyyy")
                                    End If
                                Else
                                    MlistRowT(6) = ""
                                End If
                            Else
                                MlistRowT(6) = ""
                            End If
                            If FormatAmount(trs.Fields("bank").Value, 2) < 0 Then
                                MlistRowT(7) = FormatAmount(trs.Fields("bank").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(trs.Fields("bank").Value * -1), 2)
                            Else
                                MlistRowT(7) = FormatAmount(trs.Fields("bank").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(trs.Fields("bank").Value), 2)
                            End If
                            InstTypeColum = 8
                            If ReportFilters(4) = "Y" Then
                                MlistRowT(InstTypeColum) = trs.Fields("t1").Value
                                InstTypeColum = InstTypeColum + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                If trs.Fields("v6").Value = 1 Then
                                    MlistRowT(InstTypeColum) = "RTGS"
                                ElseIf trs.Fields("v6").Value = 2 Then
                                    MlistRowT(InstTypeColum) = "NEFT"
                                ElseIf trs.Fields("v6").Value = 3 Then
                                    MlistRowT(InstTypeColum) = "CHQ"
                                ElseIf trs.Fields("v6").Value = 4 Then
                                    MlistRowT(InstTypeColum) = "P.O."
                                ElseIf trs.Fields("v6").Value = 5 Then
                                    MlistRowT(InstTypeColum) = "D.D"
                                ElseIf trs.Fields("v6").Value = 6 Then
                                    MlistRowT(InstTypeColum) = "ECS"
                                ElseIf trs.Fields("v6").Value = 7 Then
                                    MlistRowT(InstTypeColum) = "A2A"
                                ElseIf trs.Fields("v6").Value = 8 Then
                                    MlistRowT(InstTypeColum) = "Other"
                                ElseIf trs.Fields("v6").Value = 0 Then
                                    MlistRowT(InstTypeColum) = "N.A"
                                End If
                                InstTypeColum = InstTypeColum + 1
                                MlistRowT(InstTypeColum) = trs.Fields("t2").Value
                            End If
                        End If
                        ' VoucherCode changes only when a row is listed. A cleared line between
                        ' two uncleared lines of one voucher therefore does not make the second
                        ' line repeat the heading.
                        VoucherCode = trs.Fields("vchcode").Value
                        MlistRow = New ListViewItem(MlistRowT)
                        ' Voucher tags carry vchcode, seriescode, vchtype and srno. For example,
                        ' vchcode 88, series 2, type 5 and srno 3 give Voucher;88;2;5;3;.
                        MlistRow.Tag = "Voucher" & ";" & trs.Fields("vchcode").Value & ";" & trs.Fields("seriescode").Value & ";" & trs.Fields("vchtype").Value & ";" & trs.Fields("srno").Value & ";"
                        MastList.Items.Add(MlistRow)
                    End If
                    trs.MoveNext()
                Loop
            End If
            ' Normal completion closes the recordset and resumes painting, then matches the stop
            ' branch: it raises both ReportOptions flags, hides the bar and calls DoEvents so the
            ' form repaints before control returns.
            trs.Close()
            MastList.EndUpdate()
            ' reportAbort stays True after a full load. The voucher loop exits on its first record
            ' while the flag is True, so it has to be cleared before the next load reaches that
            ' loop.
            ReportOptions.reportAbort = True
            ReportOptions.tmpentercnt = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub
End Class
