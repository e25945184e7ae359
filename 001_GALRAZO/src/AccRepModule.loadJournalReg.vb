' Builds the Journal Register report for voucher type 16 into a ListView. It reads the report
' filters and runs one union query over voucher headers and voucher lines. It then adds one row
' per line, keeping running debit and credit totals in the footer array. Rows arrive grouped by
' voucher code, and only the first row of each voucher shows its date, number and optional GST
' nature and mobile values. When narrations are requested, a voucher's narration rows are written
' when the next voucher begins, and once more after the loop for the last voucher. The shared
' ReportOptions flags reportAbort and tmpentercnt are polled and set so a load can be stopped or
' marked finished.
Imports ADODB


Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by index: 0 is the series name or "--All Series--"; 1 and 2 are the
    ''' from and to dates; 3 is the master1 column shown as the account; 4 and 6 are "Y" to add the
    ''' mobile and GST nature columns; 5 is a GST nature value or "All"; 7 is "Y" for narration
    ''' rows; 8 is "N" to drop cancelled vouchers; 9 is "N" to filter on approval or "Y" to colour
    ''' pending vouchers.
    ''' </summary>
    Public Sub loadJournalReg(ByRef LableHading As Label, _
                           ByVal PrgressBar As ProgressBar, _
                           ByRef MastList As ListView, _
                           ByRef ReportFilters As ArrayList, _
                           ByRef Throw_Total_Footer() As String, _
                           ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                           ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                           ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When auto refresh is checked and a load has already run, the call only marks the report
        ' finished and returns, so the list keeps its rows. Otherwise ReportReload is set so the
        ' next refreshed call takes this path.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else

            ReportReload = True
        End If

        LableHading.Text = "Journal Register"
        Dim RdoBal As New ADODB.Recordset

        Dim R1 As ADODB.Recordset
        Dim str As String
        Dim c1 As Integer
        Dim c4b As String
        Dim ColInteger As Double
        Dim Cnt As Integer
        ' Columns are rebuilt on each load because the optional GST and mobile columns change the
        ' column count and every later index.
        MastList.Items.Clear()
        MastList.Columns.Clear()

        MastList.Refresh()

        Call funShowHeaderTitle(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        c1 = 0
        Cnt = 0

        Dim listarr() As String
        Dim lstitem As ListViewItem
        Dim temp_check As Long
        Dim temp_seriescode As Long
        Dim temp_cancelled As Object = Nothing
        Dim temp_vchaproval As Object = Nothing
        Dim temp_vchaproval1 As Object = Nothing

        ' Column positions are Date 0 and Vch No 1, then GST Nature and Mobile No. when enabled,
        ' then Account, Debit, Credit and Short Narration. With both options on, the last index is
        ' 7.
        MastList.Columns.Add("Date", 157, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 157, HorizontalAlignment.Center)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100)
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100)
        End If

        MastList.Columns.Add("Account", 297, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit", 157, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 157, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 297)

        Call SetListViewItem(MastList)

        Call Get_Column_Width("JournalRegister", MastList)

        ' Eight slots cover the widest layout of eight columns; narrower layouts leave the
        ' trailing slots empty.
        ReDim listarr(7)

        '' Tran2 Narration
        str = " select seriescode,dated,vchcode,vchno,'' as narration1, '' as t1, 0 as amount,1 as cancelled ,  '' as gstNature,  '' as AccName, '' as mobileno ,v40 as vchaproval,ApprovalStatus  as vchaproval1 "
        str = str & " from tran1 where vchcode not in(select vchcode from tran2 where vchtype=16) and vchtype=16 "
        str = str & "   and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""

        ' With filter 9 at "N", only vouchers whose ApprovalStatus is 0 or whose v40 is nonzero
        ' are kept; the second half repeats this through a tran1 subquery.
        If ReportFilters(9) = "N" Then
            str = str & " and (ApprovalStatus = 0  or v40 <> 0)"
        End If

        '' If series number is All then Series code Will not be used otherwise Series Code Is Is used in condition
        If ReportFilters(0) = "--All Series--" Then
            str = str & ""
        Else
            ' The series name is turned into its code for voucher type 16 before being compared
            ' with seriescode.
            str = str & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
        End If

        If ReportFilters(8) = "N" Then
            str = str & " and Cancelled = 0 "
        End If

        If ReportFilters(5) <> "All" Then
            ' The GST nature value has single quotes doubled so it stays inside the SQL string
            ' literal.
            str = str & "  and t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' "
        End If


        ''With Tran2 Narration
        str = str & "   union all   "

        ' Second half gives one row per tran2 line with its signed v3 amount. GST nature, approval
        ' flags, account name and mobile are pulled by correlated subqueries on tran1 and master1,
        ' and ReportFilters(3) names the master1 column used as the account name.
        str = str & "  select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount, '0' as cancelled, "
        str = str & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature," & "(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
        str = str & "  (select t18 from master1 where code=tran2.mastercode1) as mobileno,(select v40 from tran1 where vchcode = tran2.vchcode) as Vchaproval,(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as Vchaproval1  "
        str = str & "  from tran2 where vchtype=16 "

        str = str & "   and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""

        If ReportFilters(9) = "N" Then
            str = str & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0))"
        End If

        '' If series number is All then Series code Will not be used otherwise Series Code Is Is used in condition
        If ReportFilters(0) = "--All Series--" Then
            str = str & ""
        Else
            str = str & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
        End If


        '' If Accounts is ALL then no Account Code will be used for filter otherwise selected Account Code is used
        If ReportFilters(5) = "All" Then
            str = str & "   "
        ElseIf ReportFilters(5) <> "All" Then
            ' Lines are matched on GST nature through their voucher header in tran1, since t1 on
            ' tran2 is shown as the short narration.
            str = str & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') "
        End If


        ' Ordering by date, voucher number and voucher code keeps each voucher's rows adjacent.
        ' The loop relies on this to find voucher boundaries by comparing consecutive vchcode
        ' values.
        str = str & "   order by dated,vchno,vchcode "

        ' ColInteger holds the previous row's voucher code. Starting it at this value makes the
        ' first row count as a new voucher, as long as no vchcode equals it.
        ColInteger = "99999999999.99"
        RdoBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
        c4b = ""

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' Dates use the company short form when the company date type matches DateFormatTag,
        ' otherwise dd-MM-yyyy; the same choice is made for each voucher's date column.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & GetSmallDate(ReportFilters(1)) & " To : " & GetSmallDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' The counter is 1-based, so the bar reaches 100 on the last row: with 4 records it shows
        ' 25, 50, 75 and 100.
        ProgressCounter = 1
        ' Repainting is suspended while rows are added; both the abort exit and the normal end
        ' call EndUpdate.
        MastList.BeginUpdate()

        Do While RdoBal.EOF = False
            ' reportAbort is checked on every row so the load can be stopped from elsewhere. Rows
            ' already added stay, and the footer totals are not passed to ShowListTotal.
            If ReportOptions.reportAbort = True Then
                MastList.EndUpdate()
                Exit Sub
            End If
            PrgressBar.Value = (ProgressCounter / (RdoBal.RecordCount)) * 100
            ProgressCounter = ProgressCounter + 1

            ' The same buffer is reused for every ListViewItem, so it is cleared per record.
            listarr(0) = ""
            listarr(1) = ""
            listarr(2) = ""
            listarr(3) = ""
            listarr(4) = ""
            listarr(5) = ""
            listarr(6) = ""
            listarr(7) = ""

            Dim Ch_1 As Double = 0
            If ColInteger <> RdoBal!vchcode Then

                ''With Tran2 Narration
                If ReportFilters(7) = "Y" And temp_check >= 0 Then
                    R1 = New ADODB.Recordset
                    Dim tovarNaration1 As String = ""
                    tovarNaration1 = "select narration1 from tran1 "
                    tovarNaration1 = tovarNaration1 & " where  vchcode=" & temp_check
                    Dim j As Long = 0
                    R1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(tovarNaration1, 1)
                    While R1.EOF = False
                        listarr(0) = ""
                        listarr(1) = ""
                        listarr(2) = ""
                        listarr(3) = ""
                        listarr(4) = ""
                        listarr(5) = ""
                        listarr(6) = ""
                        listarr(7) = ""
                        ' j lands on the Account column (2 plus one per enabled optional column),
                        ' so narration text appears under the account names.
                        j = 2
                        If ReportFilters(6) = "Y" Then
                            j = j + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            j = j + 1
                        End If
                        listarr(j) = R1!narration1 & ""
                        lstitem = New ListViewItem(listarr)
                        ' Cancelled vouchers are coloured Chocolate. Pending approval under filter
                        ' 9 "Y" replaces that with Maroon because it is applied afterwards.
                        If temp_cancelled <> 0 Then
                            Call PlLoadDN(MastList, listarr, temp_check, 1, 1, 1, 0)
                            lstitem.ForeColor = Color.Chocolate
                        End If
                        ' Tag holds voucher code and series code separated by semicolons, the same
                        ' form as the line rows below.
                        lstitem.Tag = temp_check & ";" & temp_seriescode & ";"
                        If ReportFilters(9) = "Y" And temp_vchaproval = 0 And temp_vchaproval1 <> 0 Then
                            lstitem.ForeColor = Color.Maroon
                        End If
                        MastList.Items.Add(lstitem)
                        R1.MoveNext()
                    End While

                    R1 = New ADODB.Recordset
                    Dim tovarNaration2 As String = ""
                    tovarNaration2 = "select narration2 from tran1 "
                    tovarNaration2 = tovarNaration2 & " where  vchcode=" & temp_check
                    Dim k As Long = 0
                    R1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(tovarNaration2, 1)
                    While R1.EOF = False
                        listarr(0) = ""
                        listarr(1) = ""
                        listarr(2) = ""
                        listarr(3) = ""
                        listarr(4) = ""
                        listarr(5) = ""
                        listarr(6) = ""
                        listarr(7) = ""
                        k = 2
                        If ReportFilters(6) = "Y" Then
                            k = k + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            k = k + 1
                        End If
                        listarr(k) = R1!narration2 & ""
                        lstitem = New ListViewItem(listarr)
                        If temp_cancelled <> 0 Then
                            lstitem.ForeColor = Color.Chocolate

                        End If
                        ' Narration2 rows also append voucher type 16 to the tag.
                        lstitem.Tag = temp_check & ";" & temp_seriescode & ";" & 16 & ";"
                        If ReportFilters(9) = "Y" And temp_vchaproval = 0 And temp_vchaproval1 <> 0 Then
                            lstitem.ForeColor = Color.Maroon
                        End If
                        MastList.Items.Add(lstitem)
                        R1.MoveNext()
                    End While
                End If
                ''End Tran2 narration

                c1 = 0
                ' Only the first row of a voucher fills the date, number, GST nature and mobile
                ' slots; c1 is 0 here and 1 for continuation rows.
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    listarr(0) = GetSmallDate(CDate(RdoBal!dated))
                Else
                    listarr(0) = Format(RdoBal!dated.Value, "dd-MM-yyyy")
                End If
                listarr(1) = Trim(RdoBal!vchno)
                Ch_1 = 2
                If ReportFilters(6) = "Y" Then
                    listarr(Ch_1) = RdoBal!gstNature & ""
                    Ch_1 = Ch_1 + 1
                End If
                If ReportFilters(4) = "Y" Then
                    ' A DBNull mobile leaves the slot empty, but the index still advances so later
                    ' columns stay aligned.
                    If Not IsDBNull(RdoBal!mobileno) Then
                        listarr(Ch_1) = RdoBal!mobileno
                    End If
                    Ch_1 = Ch_1 + 1
                End If
            Else
                ' Continuation rows of the same voucher blank the leading columns while Ch_1
                ' advances the same way, so the account lands in the same column.
                c1 = 1
                listarr(0) = ""
                listarr(1) = ""
                Ch_1 = 2
                If ReportFilters(6) = "Y" Then
                    listarr(Ch_1) = ""
                    Ch_1 = Ch_1 + 1
                End If
                If ReportFilters(4) = "Y" Then
                    listarr(Ch_1) = ""
                    Ch_1 = Ch_1 + 1
                End If
            End If

            ' The current row's voucher details are kept so its narration rows can be written when
            ' the next voucher starts or after the loop.
            temp_seriescode = RdoBal!SeriesCode
            temp_check = RdoBal!vchcode
            temp_cancelled = RdoBal!cancelled
            temp_vchaproval = RdoBal!vchaproval
            temp_vchaproval1 = RdoBal!vchaproval1

            ColInteger = RdoBal!vchcode
            listarr(Ch_1) = RdoBal!AccName & ""

            Ch_1 = Ch_1 + 1

            ' Non-negative amounts go to Credit and negative ones to Debit as positive values.
            ' With no optional columns Account is 2: an amount of 500 moves Ch_1 to 4 (Credit),
            ' while -200 is written at 3 (Debit) as 200 and Ch_1 then moves to 4. Either way the
            ' next step reaches column 5.
            If RdoBal!Amount >= 0 Then
                Ch_1 = Ch_1 + 1
                listarr(Ch_1) = NumberToWords.FormatAmount(RdoBal!Amount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ' The footer slot for the column holds a formatted running total. A blank slot is
                ' seeded with 0 so CDbl can parse it, then the total is added to and re-formatted
                ' on each row.
                If Len(Trim(Throw_Total_Footer(Ch_1))) = 0 Then
                    Throw_Total_Footer(Ch_1) = 0
                End If
                Throw_Total_Footer(Ch_1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(Ch_1)) + CDbl(RdoBal!Amount), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ElseIf RdoBal!Amount < 0 Then
                listarr(Ch_1) = NumberToWords.FormatAmount(RdoBal!Amount * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Ch_1))) = 0 Then
                    Throw_Total_Footer(Ch_1) = 0
                End If
                Throw_Total_Footer(Ch_1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(Ch_1)) + CDbl(RdoBal!Amount * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                Ch_1 = Ch_1 + 1

            End If

            Ch_1 = Ch_1 + 1


            ' Short Narration takes t1, which the first union half leaves blank.
            listarr(Ch_1) = RdoBal!t1 & ""

            Call PlLoadDN(MastList, listarr, RdoBal!Vchcode, 1, 1, 1, 0)

            lstitem = New ListViewItem(listarr)
            If RdoBal!cancelled <> 0 Then
                lstitem.ForeColor = Color.Chocolate
            End If
            ' Tag lets the list map a row back to its voucher and series code.
            lstitem.Tag = RdoBal!Vchcode & ";" & RdoBal!SeriesCode & ";"
            If ReportFilters(9) = "Y" And RdoBal!vchaproval = 0 And RdoBal!vchaproval1 <> 0 Then
                lstitem.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(lstitem)

            RdoBal.MoveNext()
        Loop

        ''With Tran2 Narration
        If ReportFilters(7) = "Y" And temp_check >= 0 Then
            R1 = New ADODB.Recordset
            Dim tovarNaration1 As String = ""
            tovarNaration1 = "select narration1 from tran1 "
            tovarNaration1 = tovarNaration1 & " where  vchcode=" & temp_check
            Dim j As Long = 0
            R1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(tovarNaration1, 1)
            While R1.EOF = False
                listarr(0) = ""
                listarr(1) = ""
                listarr(2) = ""
                listarr(3) = ""
                listarr(4) = ""
                listarr(5) = ""
                listarr(6) = ""
                listarr(7) = ""
                j = 2
                If ReportFilters(6) = "Y" Then
                    j = j + 1
                End If
                If ReportFilters(4) = "Y" Then
                    j = j + 1
                End If
                listarr(j) = R1!narration1 & ""
                lstitem = New ListViewItem(listarr)
                lstitem.Tag = temp_check & ";" & temp_seriescode & ";"
                MastList.Items.Add(lstitem)
                R1.MoveNext()
            End While

            R1 = New ADODB.Recordset
            Dim tovarNaration2 As String = ""
            tovarNaration2 = "select narration2 from tran1 "
            tovarNaration2 = tovarNaration2 & " where  vchcode=" & temp_check
            Dim k As Long = 0
            R1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(tovarNaration2, 1)
            While R1.EOF = False
                listarr(0) = ""
                listarr(1) = ""
                listarr(2) = ""
                listarr(3) = ""
                listarr(4) = ""
                listarr(5) = ""
                listarr(6) = ""
                listarr(7) = ""
                k = 2
                If ReportFilters(6) = "Y" Then
                    k = k + 1
                End If
                If ReportFilters(4) = "Y" Then
                    k = k + 1
                End If
                listarr(k) = R1!narration2 & ""
                Call PlLoadDN(MastList, listarr, 0, 1, 1, 1, 0)
                lstitem = New ListViewItem(listarr)
                lstitem.Tag = temp_check & ";" & temp_seriescode & ";"
                MastList.Items.Add(lstitem)
                R1.MoveNext()
            End While
        End If

        ''End Tran2 narration
        MastList.EndUpdate()
        ' ShowListTotal receives the accumulated column totals, and its result replaces the footer
        ' array passed back to the caller.
        Throw_Total_Footer = ShowListTotal(MastList, Throw_Total_Footer)
        ' Setting both flags marks the load finished, and hiding the bar before DoEvents lets the
        ' form repaint before returning.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
