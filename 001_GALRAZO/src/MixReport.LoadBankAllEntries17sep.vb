' Builds a bank reconciliation listing for one bank account in a ListView when the entry filter is
' "All Entries". For the other modes it hands the request to the cleared or uncleared loaders on
' AccRepModule. Rows come from two queries, run in order. The first gives opening entries from
' bankrcopn. The second gives the counter-side lines of tran2 vouchers that also post to the bank
' account, grouped by voucher. While rows are added, running deposit, withdrawal and bank-amount
' totals build up as formatted strings in Throw_Total_Footer slots 4, 5 and 7. The refresh
' checkbox and the ByRef ReportReload flag decide whether a call builds the report or only raises
' the shared abort flags.
Imports System.Data.SqlClient
Imports System.Math


Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is the account name and slots 1 and 2 are the date
    ''' bounds. Slot 3 is the master1 column shown as the account name. Slots 4 and 5 are "Y" flags
    ''' for the narration and instrument columns, and slot 6 is the entry mode. ReportReload is
    ''' ByRef, so the True set when a build starts reaches the caller. Because of that, a later call
    ''' with the refresh box checked takes the abort path.
    ''' </summary>
    Public Sub LoadBankAllEntries17sep(ByRef LableHading As Label, ByRef Lable19 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Used only on the label-21 path, which delegates the cleared and uncleared modes.
        Dim BankReports As New AccRepModule
        Dim Company_Currency As ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Counts tran2 rows from 1 and drives the progress bar; opening rows are not counted.
        Dim reportSerial As Long

        ' Once a build has set ReportReload, a checked refresh box turns this call into a stop
        ' signal. It raises the shared flags and hides the progress bar, and ReportReload stays
        ' True, so further checked calls do the same.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work so the caller sees that a build has started, even if this call
            ' then delegates at label 21.
            ReportReload = True
            Lable19.Visible = True
            LableHading.Text = "Bank Reconciliation Entries"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Only "All Entries" is built in this block; any other mode skips it entirely and
            ' jumps to label 21.
            If ReportFilters(6) = "All Entries" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
                MastList.Columns.Add("Deposit (" & Company_Currency.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Withdrawls (" & Company_Currency.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Bank Amt (" & Company_Currency.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
                ' Optional columns are appended after the eight fixed ones. The per-row cursors
                ' below must therefore fill narration first, then instrument type, then instrument
                ' number.
                If ReportFilters(4) = "Y" Then MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)
                End If

                ' The eleven slots cover the eight fixed columns plus at most one narration and
                ' two instrument columns. Every slot is blanked before each row so no text carries
                ' over from the previous row.
                Dim List(10) As String

                ' Applied after every column, including the optional ones, has been added, so the
                ' stored widths for this report key meet the final column set.
                Call AddColWidths("BankAllEntries17sep", MastList)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                Dim itmx As ListViewItem
                Dim qrystr As String


                ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                ' Companies using the alternate date type get dates through ToAltDate; all others
                ' get dd-MM-yyyy. The same choice is repeated for every date cell below.
                If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                    Lbl_Header3.Text = "Date From : " & ToAltDate(ReportFilters(1)) & " To : " & ToAltDate(ReportFilters(2))
                Else
                    Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                End If
                Lbl_Header2.Text = "AccountName : " & ReportFilters(0)

                Dim rsOPN As ADODB.Recordset
                qrystr = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
                ' The column name from ReportFilters(3) is inserted as SQL text. It picks which
                ' master1 field is shown for the second master code of the opening entry.
                qrystr = qrystr & ",(select " & ReportFilters(3) & " from master1 where code=bankrcopn.mastercode2) as pname "
                ' MasterName2Code turns the chosen account name into its code. Both date bounds
                ' are inclusive.
                qrystr = qrystr & " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
                qrystr = qrystr & " and entrydate >= " & FixDate2(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & FixDate2(CDate(ReportFilters(2)), 0, False)
                ' Sorting by type lists every type 0 opening row before the type 1 rows.
                qrystr = qrystr & " order by type,srno"
                rsOPN = New ADODB.Recordset
                rsOPN = QueryExecutor.RunSqlQueryReturn(qrystr, 1)

                ' With no opening rows nothing is added here, and the tran2 section still runs.
                If rsOPN.RecordCount > 0 Then
                    Do While Not rsOPN.EOF
                        List(0) = ""
                        List(1) = ""
                        List(2) = ""
                        List(3) = ""
                        List(4) = ""
                        List(5) = ""
                        List(6) = ""
                        List(7) = ""
                        List(8) = ""
                        List(9) = ""
                        List(10) = ""
                        If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                            List(0) = ToAltDate(rsOPN.Fields("entrydate").Value)
                        Else
                            List(0) = Format(rsOPN.Fields("entrydate").Value, "dd-MM-yyyy")
                        End If

                        ' Opening rows are marked "Opn" in the Type column in place of a voucher
                        ' type name.
                        List(1) = "Opn"
                        List(2) = rsOPN.Fields("vchno").Value

                        List(3) = If(IsDBNull(rsOPN.Fields("pname").Value), "", rsOPN.Fields("pname").Value)

                        ' Type 0 puts v1 under Deposit and adds it to footer slot 4, and type 1
                        ' puts it under Withdrawals and adds it to slot 5. Any other type leaves
                        ' both cells blank and the totals unchanged. A blank slot is first set to
                        ' 0 so CDbl can read it. For example, a blank slot 4 with v1 of 500
                        ' becomes FormatAmount(500, 2).
                        If rsOPN.Fields("type").Value = 0 Then
                            List(4) = FormatAmount(rsOPN.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rsOPN.Fields("v1").Value), 2)
                            List(5) = ""
                        ElseIf rsOPN.Fields("type").Value = 1 Then
                            List(4) = ""
                            List(5) = FormatAmount(rsOPN.Fields("v1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(rsOPN.Fields("v1").Value), 2)
                        End If

                        ' Status -1 shows the clear date. Status 0, any other value or null leaves
                        ' the cell blank.
                        If Not IsDBNull(rsOPN.Fields("status").Value) Then
                            If rsOPN.Fields("status").Value = -1 Then 'cleared
                                If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                                    List(6) = ToAltDate(rsOPN.Fields("cleardate").Value)
                                Else
                                    List(6) = Format(rsOPN.Fields("cleardate").Value, "dd-MM-yyyy")
                                End If

                            ElseIf rsOPN.Fields("status").Value = 0 Then 'uncleared
                                List(6) = ""
                            End If
                        Else
                            List(6) = ""
                        End If
                        ' Opening rows never carry a bank amount, so column 7 and footer slot 7
                        ' are left alone here.
                        List(7) = ""
                        Dim inspk As Integer
                        ' inspk is the cursor for the optional columns. With narration off and
                        ' instruments on, the type goes to 8 and the number to 9. With both on,
                        ' narration goes to 8, type to 9 and number to 10.
                        inspk = 8
                        If ReportFilters(4) = "Y" Then
                            List(inspk) = If(IsDBNull(rsOPN.Fields("narration").Value), "", rsOPN.Fields("narration").Value)
                            inspk = inspk + 1
                        End If

                        If ReportFilters(5) = "Y" Then
                            ' Instrument codes 0 to 8 map to short labels. A non-null code outside
                            ' that range leaves the cell blank but still advances the cursor, so
                            ' the number stays in its own column.
                            If Not IsDBNull(rsOPN.Fields("insttype").Value) Then
                                If rsOPN.Fields("insttype").Value = 1 Then
                                    List(inspk) = "RTGS"
                                ElseIf rsOPN.Fields("insttype").Value = 2 Then
                                    List(inspk) = "NEFT"
                                ElseIf rsOPN.Fields("insttype").Value = 3 Then
                                    List(inspk) = "CHQ"
                                ElseIf rsOPN.Fields("insttype").Value = 4 Then
                                    List(inspk) = "P.O."
                                ElseIf rsOPN.Fields("insttype").Value = 5 Then
                                    List(inspk) = "D.D"
                                ElseIf rsOPN.Fields("insttype").Value = 6 Then
                                    List(inspk) = "ECS"
                                ElseIf rsOPN.Fields("insttype").Value = 7 Then
                                    List(inspk) = "A2A"
                                ElseIf rsOPN.Fields("insttype").Value = 8 Then
                                    List(inspk) = "Other"
                                ElseIf rsOPN.Fields("insttype").Value = 0 Then
                                    List(inspk) = "N.A"
                                End If
                                inspk = inspk + 1
                            Else
                                List(inspk) = ""
                                inspk = inspk + 1
                            End If

                            If Not IsDBNull(rsOPN.Fields("instno").Value) Then
                                List(inspk) = rsOPN.Fields("instno").Value
                            Else
                                List(inspk) = ""
                            End If
                        End If


                        itmx = New ListViewItem(List)
                        ' The tag starts with "Account" so opening rows can be told apart from
                        ' "Voucher" rows. It also carries type, srno and the bank master code,
                        ' separated by semicolons.
                        itmx.Tag = "Account;" & rsOPN.Fields("type").Value & ";" & rsOPN.Fields("srno").Value & ";" & _
                        rsOPN.Fields("mastercode1").Value & ";"
                        MastList.Items.Add(itmx)
                        rsOPN.MoveNext()
                    Loop
                End If


                Dim rs As ADODB.Recordset
                ' v1 is read as withdraw and v2 as deposit. pname names each line's own account.
                ' bank is the v3 of the bank account's own line in the same voucher.
                qrystr = " select seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1 as withdraw ,v2 as deposit,t1,srno,clrdated,clrvch "
                qrystr = qrystr & ",(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as pname" & _
                ",(select m.v3 from tran2 as m where m.vchcode= tran2.vchcode and  mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") as bank"
                ' Only lines of voucher types 9, 14, 19, 15 and 16 are listed, and only from
                ' vouchers that also post to the chosen account. The account's own line is
                ' excluded; its amount appears only through the bank subquery.
                qrystr = qrystr & " from tran2 where vchtype in (9,14,19,15,16)" & _
                " and mastercode1<>" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & _
                " and vchcode in (select vchcode from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"

                qrystr = qrystr & " and dated >= " & FixDate2(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FixDate2(CDate(ReportFilters(2)), 0, False)
                ' Ordering by date and then vchcode keeps the lines of one voucher next to each
                ' other, which the PrvVchCode grouping below relies on.
                qrystr = qrystr & " order by dated,vchcode,vchno,srno"
                rs = New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(qrystr, 1)

                reportSerial = 1
                ' PrvVchCode holds the previous row's vchcode. Starting it at 0 makes the first
                ' row open a new group unless that row's vchcode is 0. colsp is the
                ' optional-column cursor for voucher rows.
                Dim PrvVchCode As Double = 0, colsp As Integer
                If rs.RecordCount > 0 Then
                    Do While Not rs.EOF
                        ' Checked before each row, so a raised abort flag stops the listing and
                        ' keeps the rows already added.
                        If AppGlobals.reportAbort Then Exit Do
                        ' With 4 rows, reportSerial runs from 1 to 4 and sets the bar to 25, 50,
                        ' 75 and 100.
                        PrgressBar.Value = (reportSerial / rs.RecordCount) * 100
                        reportSerial = reportSerial + 1
                        List(0) = ""
                        List(1) = ""
                        List(2) = ""
                        List(3) = ""
                        List(4) = ""
                        List(5) = ""
                        List(6) = ""
                        List(7) = ""
                        List(8) = ""
                        List(9) = ""
                        List(10) = ""
                        ' The first line of each voucher carries the date, type, number and bank
                        ' amount. Later lines of the same voucher show only the account, amounts
                        ' and cleared details. For example, vchcodes 101, 101, 102 give full
                        ' header cells on the first and third rows only.
                        If PrvVchCode <> rs.Fields("vchcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                                List(0) = ToAltDate(rs.Fields("dated").Value)
                            Else
                                List(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            List(1) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                            List(2) = Trim(rs.Fields("vchno").Value)
                            List(3) = rs.Fields("pname").Value

                            ' Zero amounts show as blank. On a first line, the deposit and
                            ' withdrawal are added to the totals here. The shared code below adds
                            ' them only for later lines, so each line is counted once.
                            If FormatAmount(rs.Fields("deposit").Value, 2) = 0 Then
                                List(4) = ""
                            Else
                                List(4) = FormatAmount(rs.Fields("deposit").Value, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rs.Fields("deposit").Value), 2)
                            End If

                            If FormatAmount(rs.Fields("withdraw").Value, 2) = 0 Then
                                List(5) = ""
                            Else
                                List(5) = FormatAmount(rs.Fields("withdraw").Value, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(rs.Fields("withdraw").Value), 2)
                            End If

                            ' A clear date is shown only when clrvch is -1 and the date is not
                            ' null; otherwise the cell is blank.
                            If rs.Fields("clrvch").Value = -1 Then

                                If Not IsDBNull(rs.Fields("clrdated").Value) Then
                                    If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                                        List(6) = ToAltDate(rs.Fields("clrdated").Value)
                                    Else
                                        List(6) = Format(rs.Fields("clrdated").Value, "dd-MM-yyyy")
                                    End If
                                Else
                                    List(6) = ""
                                End If
                            Else
                                List(6) = ""
                            End If

                            ' The bank amount is shown and totalled as its absolute value: -750
                            ' shows as 750 and adds 750 to slot 7. It is set only on a voucher's
                            ' first line, so each voucher adds to slot 7 once.
                            If FormatAmount(rs.Fields("bank").Value, 2) < 0 Then
                                List(7) = FormatAmount(rs.Fields("bank").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(rs.Fields("bank").Value * -1), 2)
                            Else
                                List(7) = FormatAmount(rs.Fields("bank").Value, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(rs.Fields("bank").Value), 2)
                            End If
                            ' Uses the same column order as the opening rows. Narration comes from
                            ' t1, the instrument code from v6 and the instrument number from t2.
                            colsp = 8
                            If ReportFilters(4) = "Y" Then
                                List(colsp) = rs.Fields("t1").Value
                                colsp = colsp + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                If rs.Fields("v6").Value = 1 Then
                                    List(colsp) = "RTGS"
                                ElseIf rs.Fields("v6").Value = 2 Then
                                    List(colsp) = "NEFT"
                                ElseIf rs.Fields("v6").Value = 3 Then
                                    List(colsp) = "CHQ"
                                ElseIf rs.Fields("v6").Value = 4 Then
                                    List(colsp) = "P.O."
                                ElseIf rs.Fields("v6").Value = 5 Then
                                    List(colsp) = "D.D"
                                ElseIf rs.Fields("v6").Value = 6 Then
                                    List(colsp) = "ECS"
                                ElseIf rs.Fields("v6").Value = 7 Then
                                    List(colsp) = "A2A"
                                ElseIf rs.Fields("v6").Value = 8 Then
                                    List(colsp) = "Other"
                                ElseIf rs.Fields("v6").Value = 0 Then
                                    List(colsp) = "N.A"
                                End If
                                colsp = colsp + 1
                                List(colsp) = rs.Fields("t2").Value
                            End If

                        Else
                            ' Later lines of a voucher leave date, type and number blank so the
                            ' voucher reads as one group.
                            List(0) = ""
                            List(1) = ""
                            List(2) = ""

                            List(3) = rs.Fields("pname").Value
                        End If

                        ' Runs for every row. On a first line it rewrites the same cells, and the
                        ' PrvVchCode test keeps the totals from being added a second time.
                        If FormatAmount(rs.Fields("deposit").Value, 2) = 0 Then
                            List(4) = ""
                        Else
                            List(4) = FormatAmount(rs.Fields("deposit").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            If PrvVchCode = rs.Fields("vchcode").Value Then Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rs.Fields("deposit").Value), 2)
                        End If

                        If FormatAmount(rs.Fields("withdraw").Value, 2) = 0 Then
                            List(5) = ""
                        Else
                            List(5) = FormatAmount(rs.Fields("withdraw").Value, 2)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            If PrvVchCode = rs.Fields("vchcode").Value Then Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(rs.Fields("withdraw").Value), 2)
                        End If

                        ' The clear date, narration and instrument cells are rewritten here only
                        ' when clrvch is -1. A later line of an uncleared voucher shows them
                        ' blank, while a first line keeps what the block above set.
                        If rs.Fields("clrvch").Value = -1 Then
                            If Not IsDBNull(rs.Fields("clrdated").Value) Then
                                If Not IsDBNull(rs.Fields("clrdated").Value) Then
                                    If AppGlobals.Comp_CompanyDateType = AltDateTypeName Then
                                        List(6) = ToAltDate(rs.Fields("clrdated").Value)
                                    Else
                                        List(6) = Format(rs.Fields("clrdated").Value, "dd-MM-yyyy")
                                    End If
                                Else
                                    List(6) = ""
                                End If
                            Else
                                List(6) = ""
                            End If
                            colsp = 8
                            If ReportFilters(4) = "Y" Then
                                List(colsp) = rs.Fields("t1").Value
                                colsp = colsp + 1
                            End If

                            If ReportFilters(5) = "Y" Then
                                If rs.Fields("v6").Value = 1 Then
                                    List(colsp) = "RTGS"
                                ElseIf rs.Fields("v6").Value = 2 Then
                                    List(colsp) = "NEFT"
                                ElseIf rs.Fields("v6").Value = 3 Then
                                    List(colsp) = "CHQ"
                                ElseIf rs.Fields("v6").Value = 4 Then
                                    List(colsp) = "P.O."
                                ElseIf rs.Fields("v6").Value = 5 Then
                                    List(colsp) = "D.D"
                                ElseIf rs.Fields("v6").Value = 6 Then
                                    List(colsp) = "ECS"
                                ElseIf rs.Fields("v6").Value = 7 Then
                                    List(colsp) = "A2A"
                                ElseIf rs.Fields("v6").Value = 8 Then
                                    List(colsp) = "Other"
                                ElseIf rs.Fields("v6").Value = 0 Then
                                    List(colsp) = "N.A"
                                End If
                                colsp = colsp + 1
                                List(colsp) = rs.Fields("t2").Value
                            End If

                        End If

                        ' Updated only after the row is built, so the next row compares against
                        ' this voucher.
                        PrvVchCode = rs.Fields("vchcode").Value
                        itmx = New ListViewItem(List)
                        ' The "Voucher" tag carries vchcode, seriescode, vchtype and srno, which
                        ' identify the tran2 line behind the row.
                        itmx.Tag = "Voucher;" & rs.Fields("vchcode").Value & ";" & rs.Fields("seriescode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("srno").Value & ";"
                        MastList.Items.Add(itmx)

                        rs.MoveNext()
                    Loop
                End If
            Else
                ' The cleared and uncleared modes are handled at label 21.
                GoTo 21
            End If
        End If

        ' Reached after an abort request or a finished build. Both shared flags are left True and
        ' the progress bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        ' Returning here keeps a finished build from falling through into the label-21 delegation.
        Exit Sub
21:     If ReportFilters(6) = "Cleared Entries" Then
            BankReports.LoadBankClearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters(6) = "Uncleared Entries" Then
            BankReports.LoadBankUnclearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If

    End Sub
End Class
