' Builds the bank reconciliation listing of all entries for one bank account in a ListView, using
' the master, query and configuration services held by AppGlobals. It first lists opening entries
' from bankrcopn. It then lists the counter-side lines of tran2 vouchers of types 14, 19 and 15
' that post to the bank account, grouping each voucher's lines under its first line. Deposit,
' withdrawal and bank-amount totals build up as FormatNumber strings in Throw_Total_Footer slots
' 4, 5 and 7. A call with the refresh box checked after an earlier build only raises the shared
' abort flags and hides the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is the account name and slots 1 and 2 are the date
    ''' bounds. Slot 3 is the master1 column used for account names, and slots 4 and 5 are "Y" flags
    ''' for the narration and instrument columns. Slot 6 is not read, so every entry is listed.
    ''' ReportReload is ByRef so the caller sees that a build has begun.
    ''' </summary>
    Public Sub LoadBankAllEntries2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim oDbmaster As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim cCompany As ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Once a build has set ReportReload, a checked refresh box makes this call only a stop
        ' signal for a listing that is still running.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so the next call with the refresh box checked takes the abort
            ' path above.
            ReportReload = True

            LableHading.Text = "Bank Reconciliation - Bank All Entries"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Showrptfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
            MastList.Columns.Add("Deposit (" & cCompany.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Withdrawls (" & cCompany.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bank Amt (" & cCompany.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            ' Optional columns follow the eight fixed ones in a fixed order: narration, then
            ' instrument type and number. The per-row cursors below keep that same order.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
            End If
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)
            End If

            Dim i As Integer
            i = 0
            ' The eleven slots cover the eight fixed columns plus at most three optional ones.
            ' Every slot is blanked before each row is filled.
            Dim colarr(10) As String
            ' Runs after every column exists, so the widths stored for this report name meet the
            ' final column set.
            FIllColWidthServer("BankAllEntries2", MastList)

            Dim itmx As ListViewItem
            ' Holds the previous tran2 row's voucher code for grouping. It is set to 0 just before
            ' that loop.
            Dim vchcode As Double

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            '1st Opening




            Showrptfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' CalanderTypeC companies get dates through GetEnglishDate; all others get dd-MM-yyyy.
            ' Every date cell below repeats this choice.
            If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                Lbl_Header3.Text = "Date From : " & GetEnglishDate(ReportFilters(1)) & " To : " & GetEnglishDate(ReportFilters(2))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "AccountName : " & ReportFilters(0)

            Dim bankqry As String
            bankqry = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
            ' The column name in ReportFilters(3) becomes part of the SQL text and picks the
            ' master1 field shown for the second master code.
            bankqry = bankqry & ",(select " & ReportFilters(3) & " from master1 where code=bankrcopn.mastercode2) as pname "
            bankqry = bankqry & " from bankrcopn where mastercode1=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " "
            ' Both date bounds are inclusive, and the formatted dates are placed straight into the
            ' query text.
            bankqry = bankqry & " and entrydate >= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & FormatDateTime(CDate(ReportFilters(2)), 0, False)
            ' Type 0 opening rows are listed before type 1 rows.
            bankqry = bankqry & " order by type,srno"


            Dim SrvrRs As ADODB.Recordset
            SrvrRs = New ADODB.Recordset
            SrvrRs = oDbmaster.RunSqlQueryReturn(bankqry, 1)

            ' With no opening rows, the tran2 section still runs.
            If SrvrRs.RecordCount > 0 Then
                Do While Not SrvrRs.EOF

                    colarr(0) = ""
                    colarr(1) = ""
                    colarr(2) = ""
                    colarr(3) = ""
                    colarr(4) = ""
                    colarr(5) = ""
                    colarr(6) = ""
                    colarr(7) = ""
                    colarr(8) = ""
                    colarr(9) = ""
                    colarr(10) = ""
                    If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                        colarr(0) = GetEnglishDate(SrvrRs.Fields("entrydate").Value)
                    Else
                        colarr(0) = Format(SrvrRs.Fields("entrydate").Value, "dd-MM-yyyy")
                    End If
                    colarr(1) = "Opn"
                    colarr(2) = SrvrRs.Fields("vchno").Value
                    colarr(3) = If(IsDBNull(SrvrRs.Fields("pname").Value), "", SrvrRs.Fields("pname").Value)
                    ' Type 0 shows v1 under Deposit and adds it to slot 4, and type 1 shows it
                    ' under Withdrawals and adds it to slot 5. Other types leave both cells blank.
                    ' A blank slot is set to 0 first so CDbl can read it. For example, a blank
                    ' slot 4 plus v1 of 1200 becomes FormatNumber(1200, 2).
                    If SrvrRs.Fields("type").Value = 0 Then
                        colarr(4) = FormatNumber(SrvrRs.Fields("v1").Value, 2)


                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatNumber(CDbl(Throw_Total_Footer(4)) + CDbl(SrvrRs.Fields("v1").Value), 2)

                        colarr(5) = ""

                    ElseIf SrvrRs.Fields("type").Value = 1 Then
                        colarr(4) = ""
                        colarr(5) = FormatNumber(SrvrRs.Fields("v1").Value, 2)


                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatNumber(CDbl(Throw_Total_Footer(5)) + CDbl(SrvrRs.Fields("v1").Value), 2)

                    End If

                    ' Status -1 shows the clear date. Status 0, another value or null leaves the
                    ' cell blank.
                    If Not IsDBNull(SrvrRs.Fields("status").Value) Then
                        If SrvrRs.Fields("status").Value = -1 Then
                            If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                                colarr(6) = GetEnglishDate(SrvrRs.Fields("cleardate").Value)
                            Else
                                colarr(6) = Format(SrvrRs.Fields("cleardate").Value, "dd-MM-yyyy")
                            End If
                        ElseIf SrvrRs.Fields("status").Value = 0 Then
                            colarr(6) = ""
                        End If
                    Else
                        colarr(6) = ""
                    End If
                    ' Opening rows have no bank amount, so column 7 and slot 7 stay untouched.
                    colarr(7) = ""
                    ' Cursor for the optional columns. With narration off and instruments on, the
                    ' type lands in 8 and the number in 9. With both on, they land in 8, 9 and 10.
                    i = 8
                    If ReportFilters(4) = "Y" Then
                        colarr(i) = If(IsDBNull(SrvrRs.Fields("narration").Value), "", SrvrRs.Fields("narration").Value)
                        i = i + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        ' Codes 0 to 8 map to labels. A non-null code outside that range leaves
                        ' the cell blank but still moves the cursor, keeping the number in its own
                        ' column.
                        If Not IsDBNull(SrvrRs.Fields("insttype").Value) Then
                            If SrvrRs.Fields("insttype").Value = 1 Then
                                colarr(i) = "RTGS"
                            ElseIf SrvrRs.Fields("insttype").Value = 2 Then
                                colarr(i) = "NEFT"
                            ElseIf SrvrRs.Fields("insttype").Value = 3 Then
                                colarr(i) = "CHQ"
                            ElseIf SrvrRs.Fields("insttype").Value = 4 Then
                                colarr(i) = "P.O."
                            ElseIf SrvrRs.Fields("insttype").Value = 5 Then
                                colarr(i) = "D.D"
                            ElseIf SrvrRs.Fields("insttype").Value = 6 Then
                                colarr(i) = "ECS"
                            ElseIf SrvrRs.Fields("insttype").Value = 7 Then
                                colarr(i) = "A2A"
                            ElseIf SrvrRs.Fields("insttype").Value = 8 Then
                                colarr(i) = "Other"
                            ElseIf SrvrRs.Fields("insttype").Value = 0 Then
                                colarr(i) = "N.A"
                            End If
                            i = i + 1

                        Else
                            colarr(i) = ""
                            i = i + 1
                        End If
                        If Not IsDBNull(SrvrRs.Fields("instno").Value) Then
                            colarr(i) = SrvrRs.Fields("instno").Value
                        Else
                            colarr(i) = ""
                        End If
                    End If

                    itmx = New ListViewItem(colarr)
                    ' The "Account" prefix marks opening rows; type, srno and the bank master code
                    ' follow, separated by semicolons.
                    itmx.Tag = "Account;" & SrvrRs.Fields("type").Value & ";" & SrvrRs.Fields("srno").Value & ";" & SrvrRs.Fields("mastercode1").Value & ";"
                    MastList.Items.Add(itmx)
                    SrvrRs.MoveNext()

                Loop
            End If


            'end Opening
            '2. Bank

            Dim EntrQry As String
            ' v1 is read as withdraw and v2 as deposit. pname names each line's account, and bank
            ' is the v3 of the chosen account's line in the same voucher.
            EntrQry = " select seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1 as withdraw ,v2 as deposit,t1,srno,clrdated,clrvch "
            EntrQry = EntrQry & ",(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as pname"
            EntrQry = EntrQry & ",(select m.v3 from tran2 as m where m.vchcode= tran2.vchcode and  mastercode1=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & ") as bank"
            ' Only counter-side lines are kept, from vouchers that also post to the chosen
            ' account. The account's own line is excluded and is seen only through the bank
            ' subquery.
            EntrQry = EntrQry & " from tran2 where vchtype in (14,19,15) and mastercode1<>" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & " and vchcode in (select vchcode from tran2 where mastercode1=" & MasterService.MasterName2Code(ReportFilters(0), 2, 0) & ")"
            EntrQry = EntrQry & " and dated >= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(2)), 0, False)
            ' Date-then-vchcode ordering keeps each voucher's lines together, which the vchcode
            ' comparison below needs.
            EntrQry = EntrQry & " order by dated,vchcode,vchno,srno"

            Dim EntrRs As ADODB.Recordset
            ' This local shares its name with the AppGlobals field but only drives the progress
            ' bar, counting rows from 1.
            Dim tmpentercnt As Long
            EntrRs = New ADODB.Recordset
            EntrRs = oDbmaster.RunSqlQueryReturn(EntrQry, 1)
            tmpentercnt = 1
            vchcode = 0
            Dim k As Integer = 0

            If EntrRs.RecordCount > 0 Then

                Do While Not EntrRs.EOF

                    ' Checked before each row, so a raised abort flag ends the listing and keeps
                    ' the rows already added.
                    If AppGlobals.reportAbort = True Then Exit Do
                    ' With 5 rows the bar reads 20, 40, 60, 80 and 100.
                    PrgressBar.Value = (tmpentercnt / EntrRs.RecordCount) * 100
                    tmpentercnt = tmpentercnt + 1

                    colarr(0) = ""
                    colarr(1) = ""
                    colarr(2) = ""
                    colarr(3) = ""
                    colarr(4) = ""
                    colarr(5) = ""
                    colarr(6) = ""
                    colarr(7) = ""
                    colarr(8) = ""
                    colarr(9) = ""
                    colarr(10) = ""
                    ' A change of vchcode marks a voucher's first line, which gets the date, type,
                    ' number and bank amount. For example, vchcodes 7, 7, 9 give full header cells
                    ' on rows one and three.
                    If vchcode <> EntrRs.Fields("vchcode").Value Then


                        If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                            colarr(0) = GetEnglishDate(EntrRs.Fields("dated").Value)
                        Else
                            colarr(0) = Format(EntrRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        colarr(1) = MasterService.Vchtype2ShortName(EntrRs.Fields("vchtype").Value)
                        colarr(2) = Trim(EntrRs.Fields("vchno").Value)


                        colarr(3) = EntrRs.Fields("pname").Value
                        ' Zero amounts show blank. Each line's nonzero amounts are totalled once:
                        ' here for a first line, and in the Else branch for later lines.
                        If FormatNumber(EntrRs.Fields("deposit").Value, 2) = 0 Then
                            colarr(4) = ""
                        Else
                            colarr(4) = FormatNumber(EntrRs.Fields("deposit").Value, 2)

                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatNumber(CDbl(Throw_Total_Footer(4)) + CDbl(EntrRs.Fields("deposit").Value), 2)

                        End If
                        If FormatNumber(EntrRs.Fields("withdraw").Value, 2) = 0 Then
                            colarr(5) = ""
                        Else
                            colarr(5) = FormatNumber(EntrRs.Fields("withdraw").Value, 2)

                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatNumber(CDbl(Throw_Total_Footer(5)) + CDbl(EntrRs.Fields("withdraw").Value), 2)

                        End If
                        ' The clear date appears only when clrvch is -1 and the date is not null.
                        If EntrRs.Fields("clrvch").Value = -1 Then

                            If Not IsDBNull(EntrRs.Fields("clrdated").Value) Then
                                If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                                    colarr(6) = GetEnglishDate(EntrRs.Fields("clrdated").Value)
                                Else
                                    colarr(6) = Format(EntrRs.Fields("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                colarr(6) = ""
                            End If
                        Else
                            colarr(6) = ""
                        End If
                        ' The bank amount is shown and totalled as its absolute value: -750 shows
                        ' as 750.00 and adds 750 to slot 7.
                        If FormatNumber(EntrRs.Fields("bank").Value, 2) < 0 Then
                            colarr(7) = FormatNumber(EntrRs.Fields("bank").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatNumber(CDbl(Throw_Total_Footer(7)) + CDbl(EntrRs.Fields("bank").Value * -1), 2)
                        Else
                            colarr(7) = FormatNumber(EntrRs.Fields("bank").Value, 2)

                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = FormatNumber(CDbl(Throw_Total_Footer(7)) + CDbl(EntrRs.Fields("bank").Value), 2)

                        End If


                        k = 8
                        If ReportFilters(4) = "Y" Then
                            ' Null narration and null instrument number both show as blank.
                            colarr(k) = If(IsDBNull(EntrRs.Fields("t1").Value), "", EntrRs.Fields("t1").Value)
                            k = k + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            ' v6 holds the instrument code. An unlisted code leaves the cell
                            ' blank, and the cursor still advances before t2 is written.
                            If EntrRs.Fields("v6").Value = 1 Then
                                colarr(k) = "RTGS"
                            ElseIf EntrRs.Fields("v6").Value = 2 Then
                                colarr(k) = "NEFT"
                            ElseIf EntrRs.Fields("v6").Value = 3 Then
                                colarr(k) = "CHQ"
                            ElseIf EntrRs.Fields("v6").Value = 4 Then
                                colarr(k) = "P.O."
                            ElseIf EntrRs.Fields("v6").Value = 5 Then
                                colarr(k) = "D.D"
                            ElseIf EntrRs.Fields("v6").Value = 6 Then
                                colarr(k) = "ECS"
                            ElseIf EntrRs.Fields("v6").Value = 7 Then
                                colarr(k) = "A2A"
                            ElseIf EntrRs.Fields("v6").Value = 8 Then
                                colarr(k) = "Other"
                            ElseIf EntrRs.Fields("v6").Value = 0 Then
                                colarr(k) = "N.A"
                            End If
                            k = k + 1
                            colarr(k) = If(IsDBNull(EntrRs.Fields("t2").Value), "", EntrRs.Fields("t2").Value)
                        End If

                    Else


                        ' Later lines of a voucher leave date, type and number blank so the
                        ' voucher reads as one group.
                        colarr(0) = ""
                        colarr(1) = ""
                        colarr(2) = ""


                        colarr(3) = EntrRs.Fields("pname").Value
                        If FormatNumber(EntrRs.Fields("deposit").Value, 2) = 0 Then
                            colarr(4) = ""
                        Else
                            colarr(4) = FormatNumber(EntrRs.Fields("deposit").Value, 2)

                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatNumber(CDbl(Throw_Total_Footer(4)) + CDbl(EntrRs.Fields("deposit").Value), 2)

                        End If
                        If FormatNumber(EntrRs.Fields("withdraw").Value, 2) = 0 Then
                            colarr(5) = ""
                        Else
                            colarr(5) = FormatNumber(EntrRs.Fields("withdraw").Value, 2)

                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatNumber(CDbl(Throw_Total_Footer(5)) + CDbl(EntrRs.Fields("withdraw").Value), 2)

                        End If
                        ' Later lines show their own clear date when clrvch is -1. The narration
                        ' and instrument cells below are filled whether or not the line is
                        ' cleared.
                        If EntrRs.Fields("clrvch").Value = -1 Then
                            If Not IsDBNull(EntrRs.Fields("clrdated").Value) Then
                                If AppGlobals.Comp_CompanyDateType = CalanderTypeC Then
                                    colarr(6) = GetEnglishDate(EntrRs.Fields("clrdated").Value)
                                Else
                                    colarr(6) = Format(EntrRs.Fields("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                colarr(6) = ""
                            End If
                        Else
                            colarr(6) = ""
                        End If
                        ' Only a voucher's first line shows and totals the bank amount, so slot 7
                        ' counts each voucher once.
                        colarr(7) = ""
                        k = 8
                        If ReportFilters(4) = "Y" Then
                            colarr(k) = If(IsDBNull(EntrRs.Fields("t1").Value), "", EntrRs.Fields("t1").Value)
                            k = k + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            If EntrRs.Fields("v6").Value = 1 Then
                                colarr(k) = "RTGS"
                            ElseIf EntrRs.Fields("v6").Value = 2 Then
                                colarr(k) = "NEFT"
                            ElseIf EntrRs.Fields("v6").Value = 3 Then
                                colarr(k) = "CHQ"
                            ElseIf EntrRs.Fields("v6").Value = 4 Then
                                colarr(k) = "P.O."
                            ElseIf EntrRs.Fields("v6").Value = 5 Then
                                colarr(k) = "D.D"
                            ElseIf EntrRs.Fields("v6").Value = 6 Then
                                colarr(k) = "ECS"
                            ElseIf EntrRs.Fields("v6").Value = 7 Then
                                colarr(k) = "A2A"
                            ElseIf EntrRs.Fields("v6").Value = 8 Then
                                colarr(k) = "Other"
                            ElseIf EntrRs.Fields("v6").Value = 0 Then
                                colarr(k) = "N.A"
                            End If
                            k = k + 1
                            colarr(k) = If(IsDBNull(EntrRs.Fields("t2").Value), "", EntrRs.Fields("t2").Value)
                        End If

                    End If
                    ' Stored after the row is built so the next row is compared with this voucher.
                    vchcode = EntrRs.Fields("vchcode").Value
                    itmx = New ListViewItem(colarr)

                    ' The "Voucher" tag carries vchcode, seriescode, vchtype and srno, which
                    ' identify the tran2 line behind the row.
                    itmx.Tag = "Voucher;" & EntrRs.Fields("vchcode").Value & ";" & EntrRs.Fields("seriescode").Value & ";" & EntrRs.Fields("vchtype").Value & ";" & EntrRs.Fields("srno").Value & ";"
                    MastList.Items.Add(itmx)
                    EntrRs.MoveNext()

                Loop
            End If
        End If

        ' Reached on the abort path and after a build alike. Both shared flags are left True and
        ' the progress bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
