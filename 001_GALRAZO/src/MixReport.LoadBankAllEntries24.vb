' Builds the Bank Reconciliation Entries report for one bank account into a ListView. In "All
' Entries" mode it first lists the account's opening reconciliation rows from bankrcopn. It then
' lists the voucher lines from tran2 that post against the bank, grouping each voucher's lines
' under one header row and adding deposit, withdrawal and bank amounts into Throw_Total_Footer as
' it goes. Cleared and uncleared modes are handed to AccRepModule once the list and headers are
' reset. ReportReload and the RefreshReport checkbox together make a repeated refresh return
' early, and the All Entries path leaves AppGlobals.reportAbort and tmpentercnt True and the
' progress bar hidden when it finishes.
Imports csDEN
Imports System.Data.SqlClient
Imports System.IO.StringReader
Imports System.Data.SQLite
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account name, 1 and 2 the date range, 3 the
    ''' master1 column used for display names, 4 and 5 are "Y" flags for the narration and
    ''' instrument columns, and 6 is the entry mode. Throw_Total_Footer is also passed to
    ''' RecreateHeader, and this method collects running totals in it as strings at index 4
    ''' (deposits), 5 (withdrawals) and 7 (bank amount). ReportReload is set here and read again on
    ''' the next call.
    ''' </summary>
    Public Sub LoadBankAllEntries24(ByRef LableHading As Label, ByRef Lable19 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportCounter As Integer
        Dim BankReport As New AccRepModule
        Dim Srno As Integer
        Dim ConcatKey As Double
        ' When refresh is ticked and a load has already happened, the call only marks the report
        ' finished and returns, leaving the current rows untouched. And evaluates both sides, so
        ' both conditions must be true to return here.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks that a load has run, so a later call with RefreshReport checked takes the early
        ' return above.
        ReportReload = True
        Lable19.Visible = True
        LableHading.Text = "Bank Reconciliation Entries"
        ' Rows and columns are cleared for every mode, including the delegated cleared and
        ' uncleared modes and any unmatched mode value, which then ends with an empty list.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        RecreateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Only this branch builds the list itself. It ends with Exit Sub, so the mode checks after
        ' it run only for other mode values.
        If ReportFilters(6) = "All Entries" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
            MastList.Columns.Add("Deposit (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Withdrawls (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Clr. Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bank Amt (" & DefaultInfoSettings.CurrencySymbol & ")", 150, HorizontalAlignment.Right)
            ' Optional columns go after the fixed eight, so narration lands at index 8 and
            ' instrument type and number follow it, or start at 8 when narration is off. The row
            ' filling below uses the same Currentrow order.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Narration", 150, HorizontalAlignment.Left)
            End If
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Inst. Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Inst. No.", 150, HorizontalAlignment.Left)
            End If
            ' Eleven slots cover the eight fixed columns plus the three optional ones. Every slot
            ' is reset to an empty string before each row, so values never carry over from the
            ' previous row.
            Dim ItmArr(10) As String
            Dim LVitem As ListViewItem
            Dim Currentrow As Integer
            getSettingsReport("BankAllEntries24", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Headers are rebuilt again after the columns and saved layout are set. The labels
            ' below are then overwritten with the account and date range.
            RecreateHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The company's date type picks between the mydate conversion and a fixed dd-MM-yyyy
            ' format, and the same choice is repeated for every date cell in both loops.
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                Lbl_Header3.Text = "Date From : " & mydate(ReportFilters(1)) & " To : " & mydate(ReportFilters(2))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "AccountName : " & ReportFilters(0)
            ' First query: opening reconciliation rows for the account, resolved from its name
            ' through MasterName2Code, within the date range. The pname subquery looks up the
            ' other account's display column named by ReportFilters(3). Ordering by type puts all
            ' type 0 rows before type 1 rows.
            Dim SqlStr As String = "select srno,mastercode1,v1,type,narration,vchcode,vchno,entrydate,cleardate,insttype,instno,status "
            SqlStr = SqlStr & ",(select " & ReportFilters(3) & " from master1 where code=bankrcopn.mastercode2) as pname "
            SqlStr = SqlStr & " from bankrcopn where mastercode1=" & ms.MasterName2Code(ReportFilters(0), 2, 0) & " "
            SqlStr = SqlStr & " and entrydate >= " & SqlDateFormat(CDate(ReportFilters(1)), 0, False) & "  and entrydate <= " & SqlDateFormat(CDate(ReportFilters(2)), 0, False) & ""
            SqlStr = SqlStr + " order by type,srno"
            Dim RsExpr As New ADODB.Recordset
            RsExpr = AppGlobals.RunSqlQueryReturn(SqlStr, 1)
            ' RecordCount is checked before looping; this loop neither moves the progress bar nor
            ' tests reportAbort.
            If RsExpr.RecordCount > 0 Then
                While Not RsExpr.EOF
                    ItmArr(0) = ""
                    ItmArr(1) = ""
                    ItmArr(2) = ""
                    ItmArr(3) = ""
                    ItmArr(4) = ""
                    ItmArr(5) = ""
                    ItmArr(6) = ""
                    ItmArr(7) = ""
                    ItmArr(8) = ""
                    ItmArr(9) = ""
                    ItmArr(10) = ""
                    If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                        ItmArr(0) = mydate(RsExpr.Fields("entrydate").Value)
                    Else
                        ItmArr(0) = Format(RsExpr.Fields("entrydate").Value, "dd-MM-yyyy")
                    End If
                    ' Opening rows carry the fixed type text Opn instead of a voucher type name.
                    ItmArr(1) = "Opn"
                    ItmArr(2) = RsExpr.Fields("vchno").Value
                    ItmArr(3) = If(IsDBNull(RsExpr.Fields("pname").Value), "", RsExpr.Fields("pname").Value)

                    ' Type 0 fills the deposit column and type 1 the withdrawal column. Any other
                    ' type leaves both blank and adds nothing to the totals.
                    If RsExpr.Fields("type").Value = 0 Then
                        ItmArr(4) = Rupiya(RsExpr.Fields("v1").Value, 2)  'Dr or Deposit
                        ' A blank or whitespace total is seeded with 0 first, because CDbl of an
                        ' empty string throws. Each addition then stores the Rupiya result back as
                        ' the new running total, so a first deposit of 2500 leaves that figure for
                        ' the next row to add to.
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = Rupiya(CDbl(Throw_Total_Footer(4)) + CDbl(RsExpr.Fields("v1").Value), 2)
                        ItmArr(5) = "" 'withdraw
                    ElseIf RsExpr.Fields("type").Value = 1 Then
                        ItmArr(4) = "" 'Dr or Deposit
                        ItmArr(5) = Rupiya(RsExpr.Fields("v1").Value, 2)  'withdraw
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = Rupiya(CDbl(Throw_Total_Footer(5)) + CDbl(RsExpr.Fields("v1").Value), 2)
                    End If

                    ' A status of -1 means cleared and shows the clear date. A status of 0 or null
                    ' shows no date, and any other status leaves the slot blank from the reset.
                    If Not IsDBNull(RsExpr.Fields("status").Value) Then
                        If RsExpr.Fields("status").Value = -1 Then
                            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                                ItmArr(6) = mydate(RsExpr.Fields("cleardate").Value)  'Cleardate
                            Else
                                ItmArr(6) = Format(RsExpr.Fields("cleardate").Value, "dd-MM-yyyy")
                            End If
                        ElseIf RsExpr.Fields("status").Value = 0 Then
                            ItmArr(6) = "" 'Cleardate
                        End If
                    Else
                        ItmArr(6) = "" 'Cleardate
                    End If
                    ' Opening rows never show or add a bank amount.
                    ItmArr(7) = ""
                    Currentrow = 8
                    If ReportFilters(4) = "Y" Then
                        ItmArr(Currentrow) = If(IsDBNull(RsExpr.Fields("narration").Value), "", RsExpr.Fields("narration").Value)  'Narration
                        Currentrow = Currentrow + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        ' Instrument codes 0 to 8 map to short labels. An unknown non-null code
                        ' leaves the slot blank but still advances Currentrow, so the instrument
                        ' number stays in its own column.
                        If Not IsDBNull(RsExpr.Fields("insttype").Value) Then
                            If RsExpr.Fields("insttype").Value = 1 Then  'insttype
                                ItmArr(Currentrow) = "RTGS"
                            ElseIf RsExpr.Fields("insttype").Value = 2 Then
                                ItmArr(Currentrow) = "NEFT"
                            ElseIf RsExpr.Fields("insttype").Value = 3 Then
                                ItmArr(Currentrow) = "CHQ"
                            ElseIf RsExpr.Fields("insttype").Value = 4 Then
                                ItmArr(Currentrow) = "P.O."
                            ElseIf RsExpr.Fields("insttype").Value = 5 Then
                                ItmArr(Currentrow) = "D.D"
                            ElseIf RsExpr.Fields("insttype").Value = 6 Then
                                ItmArr(Currentrow) = "ECS"
                            ElseIf RsExpr.Fields("insttype").Value = 7 Then
                                ItmArr(Currentrow) = "A2A"
                            ElseIf RsExpr.Fields("insttype").Value = 8 Then
                                ItmArr(Currentrow) = "Other"
                            ElseIf RsExpr.Fields("insttype").Value = 0 Then
                                ItmArr(Currentrow) = "N.A"
                            End If
                            Currentrow = Currentrow + 1
                        Else
                            ItmArr(Currentrow) = "" 'insttype
                            Currentrow = Currentrow + 1
                        End If

                        If Not IsDBNull(RsExpr.Fields("instno").Value) Then
                            ItmArr(Currentrow) = RsExpr.Fields("instno").Value  'instno
                        Else
                            ItmArr(Currentrow) = "" 'instno
                        End If
                    End If
                    LVitem = New ListViewItem(ItmArr)
                    ' The tag records the row kind and keys as semicolon-separated text: Account,
                    ' then type, srno and mastercode1, each followed by a semicolon.
                    LVitem.Tag = "Account" & ";" & RsExpr.Fields("type").Value & ";" & RsExpr.Fields("srno").Value & ";" & RsExpr.Fields("mastercode1").Value & ";"
                    MastList.Items.Add(LVitem)
                    RsExpr.MoveNext()
                End While

            End If
            ' Second query: the other legs of vouchers of the listed types that contain the bank
            ' account, excluding the bank's own line. The bank subquery pulls the v3 value from
            ' the bank's line of the same voucher, so every leg of a voucher carries the same bank
            ' figure. Ordering by dated then vchcode keeps each voucher's legs adjacent, which the
            ' grouping below depends on.
            SqlStr = " select seriescode,dated,vchtype,vchno,vchcode,v6,t2,mastercode1,v1 as withdraw ,v2 as deposit,t1,srno,clrdated,clrvch "
            SqlStr = SqlStr & ",(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as pname"
            SqlStr = SqlStr & ",(select m.v3 from tran2 as m where m.vchcode= tran2.vchcode and  mastercode1=" & ms.MasterName2Code(ReportFilters(0), 2, 0) & ") as bank"
            SqlStr = SqlStr & " from tran2 where vchtype in (14,19,15) and mastercode1<>" & ms.MasterName2Code(ReportFilters(0), 2, 0)
            SqlStr = SqlStr & " and vchcode in (select vchcode from tran2 where mastercode1=" & ms.MasterName2Code(ReportFilters(0), 2, 0) & ")"
            SqlStr = SqlStr & " and dated >= " & SqlDateFormat(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDateFormat(CDate(ReportFilters(2)), 0, False) & ""
            SqlStr = SqlStr + " order by dated,vchcode,vchno,srno"

            Dim Rs As New ADODB.Recordset
            Rs = AppGlobals.RunSqlQueryReturn(SqlStr, 1)

            ' ReportCounter starts at 1 and ConcatKey at 0, so the first row opens a new voucher
            ' group unless its vchcode is 0.
            ReportCounter = 1
            ConcatKey = 0
            Srno = 0
            If Rs.RecordCount > 0 Then
                While Not Rs.EOF
                    ' The loop stops as soon as reportAbort is True when a row is reached. Rows
                    ' already added stay in the list.
                    If AppGlobals.reportAbort = True Then Exit While
                    ' Progress is the share of rows reached so far: with 4 rows the bar reads 25,
                    ' 50, 75 and 100.
                    PrgressBar.Value = (ReportCounter / Rs.RecordCount) * 100
                    ReportCounter = ReportCounter + 1
                    ItmArr(0) = ""
                    ItmArr(1) = ""
                    ItmArr(2) = ""
                    ItmArr(3) = ""
                    ItmArr(4) = ""
                    ItmArr(5) = ""
                    ItmArr(6) = ""
                    ItmArr(7) = ""
                    ItmArr(8) = ""
                    ItmArr(9) = ""
                    ItmArr(10) = ""
                    ' The first leg of each voucher shows the date, type, number and bank amount.
                    ' Later legs of the same voucher leave those cells blank, so the bank amount
                    ' is counted once per voucher.
                    If ConcatKey <> Rs.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                            ItmArr(0) = mydate(Rs.Fields("dated").Value)
                        Else
                            ItmArr(0) = Format(Rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        ItmArr(1) = ms.Vchtype2ShortName(Rs.Fields("vchtype").Value)
                        ItmArr(2) = Trim(Rs.Fields("vchno").Value)
                        ItmArr(3) = Rs.Fields("pname").Value
                        ' A zero amount after Rupiya shows as an empty cell and is not added to
                        ' the totals.
                        If Rupiya(Rs.Fields("deposit").Value, 2) = 0 Then 'Deposit Currency
                            ItmArr(4) = ""
                        Else
                            ItmArr(4) = Rupiya(Rs.Fields("deposit").Value, 2)  'Dr or Deposit
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Rupiya(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("deposit").Value), 2)
                        End If

                        If Rupiya(Rs.Fields("withdraw").Value, 2) = 0 Then 'Withdrawls Currency
                            ItmArr(5) = ""
                        Else
                            ItmArr(5) = Rupiya(Rs.Fields("withdraw").Value, 2)  'Cr or Withdrawls
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Rupiya(CDbl(Throw_Total_Footer(5)) + CDbl(Rs.Fields("withdraw").Value), 2)
                        End If

                        ' Only a clrvch of -1 with a non-null clrdated shows a clear date.
                        ' Everything else is shown as uncleared.
                        If Rs.Fields("clrvch").Value = -1 Then '---checkstatus if -1 then cleared
                            If Not IsDBNull(Rs.Fields("clrdated").Value) Then
                                If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                                    ItmArr(6) = mydate(Rs.Fields("clrdated").Value)  'Cleardate
                                Else
                                    ItmArr(6) = Format(Rs.Fields("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                ItmArr(6) = "" 'uncleared
                            End If
                        Else
                            ItmArr(6) = "" 'uncleared
                        End If
                        ' The bank amount is shown and totalled as a positive figure whatever its
                        ' sign. A bank value of -1500 shows as the Rupiya form of 1500 in the cell
                        ' and adds 1500 to the footer total at index 7.
                        If Rupiya(Rs.Fields("bank").Value, 2) < 0 Then
                            ItmArr(7) = Rupiya(Rs.Fields("bank").Value * -1, 2)  'Bank Amount
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Rupiya(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("bank").Value * -1), 2)
                        Else
                            ItmArr(7) = Rupiya(Rs.Fields("bank").Value, 2)  'Bank Amount
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = Rupiya(CDbl(Throw_Total_Footer(7)) + CDbl(Rs.Fields("bank").Value), 2)
                        End If
                        Currentrow = 8
                        If ReportFilters(4) = "Y" Then
                            ItmArr(Currentrow) = Rs.Fields("t1").Value  'Narration
                            Currentrow = Currentrow + 1
                        End If
                        ' v6 codes map to the same labels as the opening rows' insttype. An
                        ' unmatched code leaves the slot blank, and Currentrow still advances to
                        ' the instrument number slot filled from t2.
                        If ReportFilters(5) = "Y" Then
                            If Rs.Fields("v6").Value = 1 Then  'insttype
                                ItmArr(Currentrow) = "RTGS"
                            ElseIf Rs.Fields("v6").Value = 2 Then
                                ItmArr(Currentrow) = "NEFT"
                            ElseIf Rs.Fields("v6").Value = 3 Then
                                ItmArr(Currentrow) = "CHQ"
                            ElseIf Rs.Fields("v6").Value = 4 Then
                                ItmArr(Currentrow) = "P.O."
                            ElseIf Rs.Fields("v6").Value = 5 Then
                                ItmArr(Currentrow) = "D.D"
                            ElseIf Rs.Fields("v6").Value = 6 Then
                                ItmArr(Currentrow) = "ECS"
                            ElseIf Rs.Fields("v6").Value = 7 Then
                                ItmArr(Currentrow) = "A2A"
                            ElseIf Rs.Fields("v6").Value = 8 Then
                                ItmArr(Currentrow) = "Other"
                            ElseIf Rs.Fields("v6").Value = 0 Then
                                ItmArr(Currentrow) = "N.A"
                            End If
                            Currentrow = Currentrow + 1
                            ItmArr(Currentrow) = If(IsDBNull(Rs.Fields("t2").Value), "", Rs.Fields("t2").Value) 'instno
                        End If
                    Else
                        ' Continuation legs repeat the account, amounts, clear date and optional
                        ' columns but keep the date, type, number and bank amount empty.
                        ItmArr(0) = "" 'date
                        ItmArr(1) = "" 'vchtype
                        ItmArr(2) = "" 'vchno
                        ItmArr(3) = Rs.Fields("pname").Value
                        If Rupiya(Rs.Fields("deposit").Value, 2) = 0 Then 'Deposit Currency
                            ItmArr(4) = ""
                        Else
                            ItmArr(4) = Rupiya(Rs.Fields("deposit").Value, 2)  'Dr or Deposit
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = Rupiya(CDbl(Throw_Total_Footer(4)) + CDbl(Rs.Fields("deposit").Value), 2)
                        End If

                        If Rupiya(Rs.Fields("withdraw").Value, 2) = 0 Then 'Withdrawls Currency
                            ItmArr(5) = ""
                        Else
                            ItmArr(5) = Rupiya(Rs.Fields("withdraw").Value, 2)  'Cr or Withdrawls
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = Rupiya(CDbl(Throw_Total_Footer(5)) + CDbl(Rs.Fields("withdraw").Value), 2)
                        End If

                        If Rs.Fields("clrvch").Value = -1 Then '---checkstatus if -1 then cleared
                            If Not IsDBNull(Rs.Fields("clrdated").Value) Then
                                If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                                    ItmArr(6) = mydate(Rs.Fields("clrdated").Value)  'Cleardate
                                Else
                                    ItmArr(6) = Format(Rs.Fields("clrdated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                ItmArr(6) = "" 'uncleared
                            End If
                        Else
                            ItmArr(6) = "" 'uncleared
                        End If
                        ' Left blank so the voucher's bank figure is not totalled again for each
                        ' leg.
                        ItmArr(7) = ""  'Bank Amount
                        Currentrow = 8
                        If ReportFilters(4) = "Y" Then
                            ItmArr(Currentrow) = Rs.Fields("t1").Value  'Narration
                            Currentrow = Currentrow + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            If Rs.Fields("v6").Value = 1 Then  'insttype
                                ItmArr(Currentrow) = "RTGS"
                            ElseIf Rs.Fields("v6").Value = 2 Then
                                ItmArr(Currentrow) = "NEFT"
                            ElseIf Rs.Fields("v6").Value = 3 Then
                                ItmArr(Currentrow) = "CHQ"
                            ElseIf Rs.Fields("v6").Value = 4 Then
                                ItmArr(Currentrow) = "P.O."
                            ElseIf Rs.Fields("v6").Value = 5 Then
                                ItmArr(Currentrow) = "D.D"
                            ElseIf Rs.Fields("v6").Value = 6 Then
                                ItmArr(Currentrow) = "ECS"
                            ElseIf Rs.Fields("v6").Value = 7 Then
                                ItmArr(Currentrow) = "A2A"
                            ElseIf Rs.Fields("v6").Value = 8 Then
                                ItmArr(Currentrow) = "Other"
                            ElseIf Rs.Fields("v6").Value = 0 Then
                                ItmArr(Currentrow) = "N.A"
                            End If
                            Currentrow = Currentrow + 1
                            ItmArr(Currentrow) = If(IsDBNull(Rs.Fields("t2").Value), "", Rs.Fields("t2").Value) 'instno
                        End If
                    End If
                    ' Remembered after each row so the next row can tell whether it belongs to the
                    ' same voucher.
                    ConcatKey = Rs.Fields("vchcode").Value
                    LVitem = New ListViewItem(ItmArr)
                    ' Voucher rows are tagged Voucher followed by vchcode, seriescode, vchtype and
                    ' srno, each followed by a semicolon. This distinguishes them from the
                    ' Account-tagged opening rows.
                    LVitem.Tag = "Voucher" & ";" & Rs.Fields("vchcode").Value & ";" & Rs.Fields("seriescode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("srno").Value & ";"
                    MastList.Items.Add(LVitem)
                    Rs.MoveNext()
                End While
            End If
            ' Finishing leaves reportAbort and tmpentercnt True and hides the progress bar.
            ' DoEvents lets the UI repaint before returning.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Cleared and uncleared modes are passed to AccRepModule with the same controls and
        ' filters, minus Lable19. By this point the heading is set, the list is cleared and the
        ' headers have been rebuilt once.
        If ReportFilters(6) = "Cleared Entries" Then
            BankReport.LoadBankClearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        ElseIf ReportFilters(6) = "Uncleared Entries" Then
            BankReport.LoadBankUnclearEntries(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If

    End Sub

End Class
