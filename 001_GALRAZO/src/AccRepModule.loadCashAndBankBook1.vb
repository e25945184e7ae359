' Builds a columnar cash and bank book in a ListView. It shows one row per receipt or payment
' voucher line posted to a cash, bank or overdraft account in the chosen dates, with a receipt and
' a payment column for each such account. loadCashAndBankBook1 first queries the accounts to build
' the column pairs. It then queries the voucher lines and puts each amount in the column whose
' header text matches the line's account name, adding the same amount into Throw_Total_Footer at
' that column index. ReportFilters is read by position: group name at 0, from and to dates at 1
' and 2, narration flag at 3 and hide-zero flag at 4. InGroupList tests a row's parent group
' against the comma-separated list built for the group filters.
Partial Public Class AccRepModule

    Public Sub loadCashAndBankBook1(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim RepHdng() As String
        Dim itmcn As ListViewItem
        Dim mrs As ADODB.Recordset, Sql As String, ShowAccountDetails As Boolean
        Dim AFld As Integer
        Dim pkey As Guid
        Dim ColOrder As Integer
        Dim GrpList As String = ""

        ' A call made with the refresh box checked, after an earlier call has set ReportReload,
        ' does not rebuild the list. It sets the same tp flags as a finished run, hides the
        ' progress bar and returns. Any other call sets ReportReload, so the next call with the
        ' box checked is skipped.
        If RefreshReport.Checked And ReportReload = True Then
            tp.tmpentercnt = True
            tp.reportAbort = True

            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Cash And Bank Book Columnar"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        DisplayDateType(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ShowAccountDetails = True


        pkey = New Guid("00000535-0000-0010-8000-00AA006D2EA4")
        mrs = New ADODB.Recordset

        ' amt sums v8 over all trantype 0 lines of voucher types 14 and 19 for the account, with
        ' no date limit. It therefore covers every period, not only the chosen one.
        SQL = "   select name, (select sum(v8) from tran2 where mastercode1 = master1.code " & _
            " and trantype = 0 and Vchtype in(14,19)) as amt "

        SQL = SQL & " , code from master1 "

        ' ALL keeps accounts whose parent group is directly 111, 112 or 128. The other three
        ' filters put the AG list for one of those groups, followed by -1, inside the IN clause,
        ' and keep GrpList for InGroupList later. A filter text matching none of the four adds no
        ' WHERE clause, so every master1 row gets columns, yet the row loop then adds no rows.
        If ReportFilters.Item(0) = "ALL" Then
            SQL = SQL & " where parentgrp in (111,112,128) " & _
            " and mastertype = 2 " & _
            " order by name"
        Else
            If ReportFilters.Item(0) = "Cash-In-Hand" Then
                GrpList = AG(111)
                SQL = SQL & "where parentgrp in (" & GrpList & " -1)   and mastertype = 2    order by name"
            Else
                If ReportFilters.Item(0) = "Bank Accounts" Then
                    GrpList = AG(112)
                    SQL = SQL & " where parentgrp in (" & GrpList & " -1)   and mastertype = 2   order by name"
                Else
                    If ReportFilters.Item(0) = "Bank O/D Account" Then
                        GrpList = AG(128)
                        SQL = SQL & " where parentgrp in (" & GrpList & " -1)   and mastertype = 2   order by name"
                    End If
                End If
            End If
        End If


        mrs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL, 1)

        ' The four fixed columns take indexes 0 to 3. Account columns start at index 4, which is
        ' where the row loop begins its scan.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Particulars", 250, HorizontalAlignment.Left)

        ColOrder = 0

        If mrs.RecordCount > 0 Then
            Do While Not mrs.EOF

                ' With the hide-zero flag set, an account whose amt is null or nets to zero gets
                ' no columns. Example: lines of -1000 and +1000 give amt 0, so the account is
                ' hidden even if it has lines in the chosen period. Those lines still produce
                ' rows, but every amount cell is blank.
                If ReportFilters.Item(4) = "Y" Then
                    If IsDBNull(mrs.Fields("amt").Value) = True Then
                        ShowAccountDetails = False
                    Else
                        If CDbl(mrs.Fields("amt").Value) = 0 Then
                            ShowAccountDetails = False
                        Else
                            ShowAccountDetails = True
                        End If
                    End If
                Else
                    ShowAccountDetails = True
                End If

                If ShowAccountDetails = True Then

                    ' Headers are the account name plus " Rcpt." or " Pymt.", and the row loop
                    ' finds an account's cells by comparing these exact texts. Two accounts with
                    ' the same name get identical pairs, and a line of either one fills both pairs
                    ' and both footer totals.
                    MastList.Columns.Add(mrs.Fields("Name").Value & " Rcpt.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add(mrs.Fields("Name").Value & " Pymt.", 100, HorizontalAlignment.Right)

                    ColOrder = ColOrder + 2

                End If

                mrs.MoveNext()
            Loop
        End If

        ' When requested, the narration column is always the last column, and the row loop writes
        ' it at the final index.
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Short Narration", 120, HorizontalAlignment.Left)
        End If


        ' Header 4 names the group filter. A filter text outside the four leaves the label as it
        ' was.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        Else
            If ReportFilters.Item(0) = "Cash-In-Hand" Then
                Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
            Else
                If ReportFilters.Item(0) = "Bank Accounts" Then
                    Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
                Else
                    If ReportFilters.Item(0) = "Bank O/D Account" Then
                        Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(0)
                    End If
                End If
            End If
        End If

        ' Dates follow the company setting: dspDate1 when the setting equals DateFormatTag,
        ' otherwise a fixed dd-MM-yyyy format. The rows make the same choice for their date cell.
        If tp.Comp_CompanyDateType = DateFormatTag Then

            Lbl_Header5.Text = "From : " & dspDate1(ReportFilters.Item(1)) & " To : " & dspDate1(ReportFilters.Item(2))

        Else

            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")

        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        FormatListView("CashAndBankBook", MastList)


        ' RepHdng holds at least 31 cells, indexes 0 to 30, and at least one cell per list column:
        ' four fixed columns, two per account and an optional narration.
        ReDim RepHdng(Math.Max(30, MastList.Columns.Count - 1))

        ' pname picks the counterparty. For a negative line it takes the first other line of the
        ' voucher, by srno, with positive v8; otherwise it takes the first with negative v8.
        ' Example: a voucher with cash at -500 and a customer at +500 shows the customer's name on
        ' the cash row.
        SQL = " select * ,iif(Vchamt<0 ,(select name from master1 where code=v.dracr),(select Name from master1 where code=v.cracr)) as pname from"
        SQL = SQL & " (select seriescode,dated,vchcode,vchno,vchtype,srno,mastercode1,v8 as VchAmt,t22 as tt22,v22 as vv22,t1 as narration, "
        SQL = SQL & " (select parentgrp from master1 where code=tran2.mastercode1) as parentGrp,"
        SQL = SQL & " (select name from master1 where code=tran2.mastercode1) as accname,"
        ' dracr and cracr skip the line itself through srno. They are null when no other line of
        ' that sign exists, so pname is null and the Particulars cell becomes empty through & "".
        SQL = SQL & " (select top 1 t2.mastercode1 from tran2 as t2 where trantype in (0) and t2.vchcode=tran2.vchcode and t2.srno<>tran2.srno and t2.v8>0 order by t2.srno) as dracr, "
        SQL = SQL & " (select top 1 t2.mastercode1 from tran2 as t2 where trantype in (0) and t2.vchcode=tran2.vchcode and t2.srno<>tran2.srno and t2.v8<0 order by t2.srno) as cracr"
        ' The inner query returns every trantype 0 line of receipts and payments in the period,
        ' whatever the account. Rows outside the chosen group are dropped in the loop by their
        ' parentgrp.
        SQL = SQL & " from tran2 where trantype=0 "
        ' Both ends of the date range, from ReportFilters indexes 1 and 2, are inclusive.
        SQL = SQL & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
        SQL = SQL & " and Vchtype in(14,19)) as v "
        ' Rows come back ordered by date, then voucher code, then voucher number, and are added to
        ' the list in that order.
        SQL = SQL & " order by dated,vchcode,vchno "

        mrs.Close()
        mrs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQL, 1)

        ' to1 counts rows for the progress bar and starts at 1. Row k of N sets the bar to
        ' k/N*100, so row 5 of 20 shows 25 and the last row shows 100.
        to1 = 1

        Dim temp As Double
        temp = 0

        Do While Not mrs.EOF

            ' tp.reportAbort is checked before each row. When it is True, the list keeps the rows
            ' added so far and the footer totals stay partly summed.
            If tp.reportAbort = True Then
                mrs.Close()
                Exit Sub
            End If

            PrgressBar.Value = (to1 / mrs.RecordCount) * 100
            to1 = to1 + 1

            ' Only cells 0 to 10 are reset here. The column scan rewrites every cell from index 4
            ' to the last column, so no value carries over between added rows.
            RepHdng(0) = ""
            RepHdng(1) = ""
            RepHdng(2) = ""
            RepHdng(3) = ""
            RepHdng(4) = ""
            RepHdng(5) = ""
            RepHdng(6) = ""
            RepHdng(7) = ""
            RepHdng(8) = ""
            RepHdng(9) = ""
            RepHdng(10) = ""

            ' The four branches build identical rows and differ only in the group test. ALL
            ' accepts a parent group of exactly 111, 112 or 128, while the others ask InGroupList
            ' whether the parent group is in GrpList.
            If ReportFilters.Item(0) = "ALL" Then
                If mrs.Fields("parentgrp").Value = 111 Or mrs.Fields("parentgrp").Value = 112 Or mrs.Fields("parentgrp").Value = 128 Then

                    If tp.Comp_CompanyDateType = DateFormatTag Then
                        RepHdng(0) = dspDate1(mrs.Fields("dated").Value)
                    Else
                        RepHdng(0) = Format(mrs.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    RepHdng(1) = AppGlobals.MasterData.Vchtype2ShortName(mrs.Fields("vchtype").Value)
                    RepHdng(2) = Trim(mrs.Fields("vchno").Value)
                    RepHdng(3) = mrs.Fields("pname").Value & ""

                    ' temp moves in step with AFld, so the cell index, the column index and the
                    ' footer index are always the same number.
                    temp = 4
                    For AFld = 4 To MastList.Columns.Count - 1
                        ' A type 14 line fills its account's Rcpt. cell with the amount negated
                        ' and adds that into the footer at the same index. A type 19 line fills
                        ' the Pymt. cell with the amount as stored. Example: a type 14 line of
                        ' -500 shows 500 and raises a footer of 1200 to 1700.
                        If MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Rcpt." Then
                            If mrs.Fields("vchtype").Value = 14 Then

                                RepHdng(temp) = NumberToWords.FormatAmount((mrs.Fields("VchAmt").Value * -1), 2)

                                ' A blank footer cell is first set to 0 so that CDbl can read it.
                                ' The running total is kept as FormatAmount text and read back
                                ' with CDbl on the next matching row.
                                If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value * -1)), 2)

                            End If

                            If mrs.Fields("vchtype").Value <> 14 Then
                                RepHdng(temp) = ""
                            End If

                        ElseIf MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Pymt." Then
                            If mrs.Fields("vchtype").Value = 19 Then

                                RepHdng(temp) = NumberToWords.FormatAmount(mrs.Fields("VchAmt").Value, 2)

                                If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value)), 2)

                            End If

                            If mrs.Fields("vchtype").Value <> 19 Then
                                RepHdng(temp) = ""
                            End If
                        Else
                            ' Columns of other accounts stay blank, so a row's amount appears only
                            ' under its own account's headers.
                            RepHdng(temp) = ""
                        End If
                        temp = temp + 1
                    Next

                    ' After the scan, temp equals the column count. Stepping back one writes the
                    ' narration into the last column, replacing the blank the scan left there.
                    If ReportFilters.Item(3) = "Y" Then
                        temp = temp - 1
                        RepHdng(temp) = mrs.Fields("narration").Value & ""
                        temp = temp + 1
                    End If

                    itmcn = New ListViewItem(RepHdng)

                    ' The tag joins voucher code, voucher type and series code, each followed by a
                    ' semicolon, for code that acts on a selected row.
                    itmcn.Tag = mrs.Fields("vchcode").Value & ";" & mrs.Fields("vchtype").Value & ";" & mrs.Fields("seriescode").Value & ";"
                    MastList.Items.Add(itmcn)

                End If
            Else
                If ReportFilters.Item(0) = "Cash-In-Hand" Then
                    ' Same row layout as the ALL branch, limited to parent groups in the cash list
                    ' built from AG(111).
                    If InGroupList(GrpList, mrs.Fields("parentgrp").Value) Then

                        If tp.Comp_CompanyDateType = DateFormatTag Then
                            RepHdng(0) = dspDate1(mrs.Fields("dated").Value)
                        Else
                            RepHdng(0) = Format(mrs.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        RepHdng(1) = AppGlobals.MasterData.Vchtype2ShortName(mrs.Fields("vchtype").Value)
                        RepHdng(2) = Trim(mrs.Fields("vchno").Value)
                        RepHdng(3) = mrs.Fields("pname").Value & ""

                        temp = 4
                        For AFld = 4 To MastList.Columns.Count - 1
                            If MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Rcpt." Then
                                If mrs.Fields("vchtype").Value = 14 Then

                                    RepHdng(temp) = NumberToWords.FormatAmount((mrs.Fields("VchAmt").Value * -1), 2)

                                    If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                    Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value * -1)), 2)


                                End If

                                If mrs.Fields("vchtype").Value <> 14 Then
                                    RepHdng(temp) = ""
                                End If

                            ElseIf MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Pymt." Then
                                If mrs.Fields("vchtype").Value = 19 Then

                                    RepHdng(temp) = NumberToWords.FormatAmount(mrs.Fields("VchAmt").Value, 2)

                                    If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                    Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value)), 2)

                                End If

                                If mrs.Fields("vchtype").Value <> 19 Then
                                    RepHdng(temp) = ""
                                End If
                            Else
                                RepHdng(temp) = ""
                            End If

                            temp = temp + 1
                        Next

                        If ReportFilters.Item(3) = "Y" Then
                            temp = temp - 1
                            RepHdng(temp) = mrs.Fields("narration").Value & ""
                            temp = temp + 1
                        End If


                        itmcn = New ListViewItem(RepHdng)

                        itmcn.Tag = mrs.Fields("vchcode").Value & ";" & mrs.Fields("vchtype").Value & ";" & mrs.Fields("seriescode").Value & ";"
                        MastList.Items.Add(itmcn)

                    End If
                Else
                    If ReportFilters.Item(0) = "Bank Accounts" Then
                        ' Same row layout, limited to parent groups in the bank list built from
                        ' AG(112).
                        If InGroupList(GrpList, mrs.Fields("parentgrp").Value) Then

                            If tp.Comp_CompanyDateType = DateFormatTag Then
                                RepHdng(0) = dspDate1(mrs.Fields("dated").Value)
                            Else
                                RepHdng(0) = Format(mrs.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            RepHdng(1) = AppGlobals.MasterData.Vchtype2ShortName(mrs.Fields("vchtype").Value)
                            RepHdng(2) = Trim(mrs.Fields("vchno").Value)
                            RepHdng(3) = mrs.Fields("pname").Value & ""

                            temp = 4
                            For AFld = 4 To MastList.Columns.Count - 1
                                If MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Rcpt." Then
                                    If mrs.Fields("vchtype").Value = 14 Then

                                        RepHdng(temp) = NumberToWords.FormatAmount((mrs.Fields("VchAmt").Value * -1), 2)

                                        If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                        Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value * -1)), 2)

                                    End If

                                    If mrs.Fields("vchtype").Value <> 14 Then
                                        RepHdng(temp) = ""
                                    End If

                                ElseIf MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Pymt." Then
                                    If mrs.Fields("vchtype").Value = 19 Then

                                        RepHdng(temp) = NumberToWords.FormatAmount(mrs.Fields("VchAmt").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                        Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value)), 2)

                                    End If

                                    If mrs.Fields("vchtype").Value <> 19 Then
                                        RepHdng(temp) = ""
                                    End If
                                Else
                                    RepHdng(temp) = ""
                                End If

                                temp = temp + 1
                            Next

                            If ReportFilters.Item(3) = "Y" Then
                                temp = temp - 1
                                RepHdng(temp) = mrs.Fields("narration").Value & ""
                                temp = temp + 1
                            End If

                            itmcn = New ListViewItem(RepHdng)

                            itmcn.Tag = mrs.Fields("vchcode").Value & ";" & mrs.Fields("vchtype").Value & ";" & mrs.Fields("seriescode").Value & ";"
                            MastList.Items.Add(itmcn)

                        End If
                    Else
                        If ReportFilters.Item(0) = "Bank O/D Account" Then
                            ' Same row layout, limited to parent groups in the overdraft list
                            ' built from AG(128).
                            If InGroupList(GrpList, mrs.Fields("parentgrp").Value) Then

                                If tp.Comp_CompanyDateType = DateFormatTag Then
                                    RepHdng(0) = dspDate1(mrs.Fields("dated").Value)
                                Else
                                    RepHdng(0) = Format(mrs.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                RepHdng(1) = AppGlobals.MasterData.Vchtype2ShortName(mrs.Fields("vchtype").Value)
                                RepHdng(2) = Trim(mrs.Fields("vchno").Value)
                                RepHdng(3) = mrs.Fields("pname").Value & ""

                                temp = 4
                                For AFld = 4 To MastList.Columns.Count - 1
                                    If MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Rcpt." Then
                                        If mrs.Fields("vchtype").Value = 14 Then

                                            RepHdng(temp) = NumberToWords.FormatAmount((mrs.Fields("VchAmt").Value * -1), 2)

                                            If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                            Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value * -1)), 2)

                                        End If

                                        If mrs.Fields("vchtype").Value <> 14 Then
                                            RepHdng(temp) = ""
                                        End If

                                    ElseIf MastList.Columns.Item(AFld).Text = mrs.Fields("accname").Value & " Pymt." Then
                                        If mrs.Fields("vchtype").Value = 19 Then

                                            RepHdng(temp) = NumberToWords.FormatAmount(mrs.Fields("VchAmt").Value, 2)

                                            If Len(Trim(Throw_Total_Footer(temp))) = 0 Then Throw_Total_Footer(temp) = 0
                                            Throw_Total_Footer(temp) = NumberToWords.FormatAmount((CDbl(Throw_Total_Footer(temp)) + CDbl(mrs.Fields("VchAmt").Value)), 2)

                                        End If

                                        If mrs.Fields("vchtype").Value <> 19 Then
                                            RepHdng(temp) = ""
                                        End If
                                    Else
                                        RepHdng(temp) = ""
                                    End If

                                    temp = temp + 1
                                Next

                                If ReportFilters.Item(3) = "Y" Then
                                    temp = temp - 1
                                    RepHdng(temp) = mrs.Fields("narration").Value & ""
                                    temp = temp + 1
                                End If

                                itmcn = New ListViewItem(RepHdng)

                                itmcn.Tag = mrs.Fields("vchcode").Value & ";" & mrs.Fields("vchtype").Value & ";" & mrs.Fields("seriescode").Value & ";"
                                MastList.Items.Add(itmcn)

                            End If
                        End If
                    End If
                End If
            End If

            mrs.MoveNext()
        Loop

        ' A finished run sets the same tp flags as the skipped path and hides the progress bar.
        ' DoEvents lets the form repaint before control returns.
        mrs.Close()

        tp.tmpentercnt = True
        tp.reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns True when Grp, as trimmed text, equals one of GrpList's comma-separated entries
    ''' after trimming. Example: for "111, 205," and Grp 205, the part " 205" trims to "205" and
    ''' matches. The empty part after the last comma never matches, because an empty Grp has already
    ''' returned False. Matching is by text, so "0205" would not match 205.
    ''' </summary>
    Private Function InGroupList(ByVal GrpList As String, ByVal Grp As Object) As Boolean
        ' Concatenating with "" turns a database null into an empty string, which then returns
        ' False.
        Dim GrpText As String = Trim(Grp & "")
        If GrpText = "" Then Return False
        For Each Part As String In Split(GrpList, ",")
            If Trim(Part) = GrpText Then Return True
        Next
        Return False
    End Function

End Class
