' Fills a ListView with a Contra Register of voucher type 15 between two dates, unless a refresh
' is requested for a report already loaded, in which case it only resets the report flags and
' hides the progress bar. It builds one SQL union of header-only vouchers from tran1 and line rows
' from tran2, runs it through QueryExecutor, and walks the ordered rows, writing the date and
' number only on the first row of each voucher. Amounts are split into the Debit or Credit column
' and summed per column into Throw_Total_Footer, which is handed to Del_Header_Footer at the end.
' When narrations are requested, a voucher's narration rows are added once its last line has
' passed, found by watching the voucher code change, with a final pass after the loop for the last
' voucher.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 series name, 1 and 2 the date range, 3 the master1
    ''' column used as account name, 4 "Y" to show narrations, 5 "N" to drop cancelled header-only
    ''' vouchers, 6 "Y" to include unapproved vouchers.
    ''' </summary>
    Public Sub loadContralReg(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                            ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                            ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim VchRecQry As String
        Dim VchRS As ADODB.Recordset
        Dim Rcnt As Integer
        Dim UseMenua() As String
        Dim LstItmeX As ListViewItem
        Dim PrvVchCode As String
        Dim PrvVchCode1 As Double
        Dim LastColm As Integer
        Dim RSSec, RSThird As Recordset
        Dim lastCol1, lastCol2 As Long
        Dim Previous_VchCode As Long
        Dim Previous_Cancelled As Boolean
        Dim seriesCode As Long
        Dim rowaprovalstatus As Integer
        Dim VchRecQry12 As String
        Dim lastCol9 As Long


        ' A checked refresh box with a report already loaded skips the rebuild; ReportReload is
        ' set True on every rebuild so the next call can take this branch.
        If RefreshReport.Checked And ReportReload = True Then


            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False

            System.Windows.Forms.Application.DoEvents()

        Else
            ReportReload = True

            LableHading.Text = "Contra Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            Call Del_Header_ByLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            rowaprovalstatus = 0

            Rcnt = 0

            ' Column indexes fixed here are relied on below: 0 date, 1 number, 2 account, 3 debit,
            ' 4 credit, 5 narration, which is also the index used in Throw_Total_Footer.
            MastList.Columns.Add("Date", 157, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 157, HorizontalAlignment.Center)
            MastList.Columns.Add("Account", 297, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit", 157, HorizontalAlignment.Right)

            MastList.Columns.Add("Credit", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 297)

            Alter_List_ColourProcess(MastList)

            Call LedgerRegisterColumnSetting("ContraRegister", MastList)

            ReDim UseMenua(7)

            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' First half of the union lists vouchers with no tran2 lines, padded with literal
            ' blanks so its columns line up with the second half; they get a zero amount and a
            ' literal cancelled value of 1.
            VchRecQry = " select seriescode,dated,vchcode,vchno,'' as narration1, '' as t1, 0 as amount,1 as cancelled ,"
            VchRecQry += " v40 as vchaproval,ApprovalStatus as vchaproval1, '' as gstNature, "
            VchRecQry += " '' as AccName, '' as mobileno "

            VchRecQry += " from tran1 where vchcode not in(select vchcode from tran2 where vchtype=15) and vchtype=15 "
            VchRecQry += " and dated >= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""

            ' Unless unapproved vouchers are wanted, only rows with ApprovalStatus 0 or a nonzero
            ' v40 are kept; the second half applies the same test through a subquery on tran1.
            If ReportFilters(6) <> "Y" Then
                VchRecQry += "  and (ApprovalStatus = 0 or v40 <> 0)"
            End If

            If ReportFilters(0) = "--All Series--" Then
                VchRecQry += ""
            Else
                VchRecQry += " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
            End If

            ' The cancelled filter is added to the header-only half only.
            If ReportFilters(5) = "N" Then
                VchRecQry += " and Cancelled = 0 "
            End If

            VchRecQry += " union all   "

            ' Line rows take v3 as the signed amount and look up approval fields, gstNature and
            ' the account name from tran1 and master1 per row.
            VchRecQry += " select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount, '0' as cancelled, "
            VchRecQry += "(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,"
            VchRecQry += "(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1,"
            VchRecQry += " (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,"
            ' The account name column comes straight from ReportFilters(3), so that entry must
            ' hold a valid master1 column name.
            VchRecQry += "(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
            VchRecQry += " (select t18 from master1 where code=tran2.mastercode1) as mobileno "

            VchRecQry += " from tran2 where vchtype=15 "
            VchRecQry += " and dated >= " & FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""

            If ReportFilters(6) <> "Y" Then
                VchRecQry += " and vchcode in (select vchcode from tran1 where ( ApprovalStatus = 0 or v40 <> 0))"
            End If

            If ReportFilters(0) = "--All Series--" Then
                VchRecQry += ""
            Else
                VchRecQry += " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
            End If


            ' Sorting by date, number and then code keeps every line of a voucher contiguous,
            ' which the change-of-voucher test in the loop depends on.
            VchRecQry += " order by dated,vchno,vchcode "


            ' A sentinel no real voucher code should equal, so the first row is always treated as
            ' the start of a voucher.
            PrvVchCode1 = "99999999999.99"

            VchRS = New ADODB.Recordset

            VchRS = QueryExecutor.RunSqlQueryReturn(VchRecQry, 1)


            PrvVchCode = ""

            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

            ' Header dates follow the company date format when it matches DateFormatTag, otherwise
            ' dd-MM-yyyy.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & Date2Text(CDate(ReportFilters(1))) & " To : " & Date2Text(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            ProgressCounter = 1

            MastList.BeginUpdate()


            While Not VchRS.EOF = True

                ' An abort set elsewhere stops the fill mid-way and returns before the footer
                ' totals and flag resets at the end.
                If ReportOptions.reportAbort = True Then
                    VchRS.Close()
                    MastList.EndUpdate()
                    Exit Sub
                End If

                ' Percentage of rows read so far; for example row 25 of 200 gives 12.
                PrgressBar.Value = (ProgressCounter / VchRS.RecordCount) * 100
                ProgressCounter += 1

                UseMenua(0) = ""
                UseMenua(1) = ""
                UseMenua(2) = ""
                UseMenua(3) = ""
                UseMenua(4) = ""
                UseMenua(5) = ""
                UseMenua(6) = ""
                UseMenua(7) = ""


                LastColm = 0

                ' A new voucher code means the previous voucher is finished, so its narrations are
                ' written before this voucher's first line.
                If PrvVchCode1 <> VchRS.Fields("vchcode").Value Then

                    ' Narration1 rows are also passed to Add_To_ListView with a zero code;
                    ' narration2 rows below are only added to the list.
                    If ReportFilters(4) = "Y" And Previous_VchCode >= 0 Then


                        VchRecQry = "select narration1 from tran1 "
                        VchRecQry += " where  vchcode=" & Previous_VchCode & ""

                        RSSec = New Recordset
                        lastCol1 = 0
                        RSSec = QueryExecutor.RunSqlQueryReturn(VchRecQry, 1)

                        While RSSec.EOF = False

                            UseMenua(0) = ""
                            UseMenua(1) = ""
                            UseMenua(2) = ""
                            UseMenua(3) = ""
                            UseMenua(4) = ""
                            UseMenua(5) = ""
                            UseMenua(6) = ""
                            UseMenua(7) = ""

                            lastCol1 = 2

                            UseMenua(lastCol1) = RSSec.Fields("narration1").Value & ""

                            Add_To_ListView(MastList, UseMenua, 0, 1, 1, 1, 0)

                            LstItmeX = New ListViewItem(UseMenua)
                            ' Narration rows take the cancelled colour of the voucher they belong
                            ' to, kept in Previous_Cancelled.
                            If Previous_Cancelled Then
                                LstItmeX.ForeColor = Color.Chocolate
                            End If
                            LstItmeX.Tag = Previous_VchCode & ";" & seriesCode & ""
                            MastList.Items.Add(LstItmeX)

                            RSSec.MoveNext()
                        End While
                        RSSec.Close()

                        VchRecQry = "select narration2 from tran1 "
                        VchRecQry += " where  vchcode=" & Previous_VchCode & ""
                        RSThird = New Recordset
                        lastCol2 = 0

                        RSThird = QueryExecutor.RunSqlQueryReturn(VchRecQry, 1)


                        While RSThird.EOF = False

                            UseMenua(0) = ""
                            UseMenua(1) = ""
                            UseMenua(2) = ""
                            UseMenua(3) = ""
                            UseMenua(4) = ""
                            UseMenua(5) = ""
                            UseMenua(6) = ""
                            UseMenua(7) = ""

                            lastCol2 = 2

                            UseMenua(lastCol2) = RSThird.Fields("narration2").Value & ""

                            LstItmeX = New ListViewItem(UseMenua)
                            If Previous_Cancelled Then
                                LstItmeX.ForeColor = Color.Chocolate
                            End If
                            LstItmeX.Tag = Previous_VchCode & ";" & seriesCode & ""
                            MastList.Items.Add(LstItmeX)

                            RSThird.MoveNext()
                        End While
                        RSThird.Close()

                    End If

                    ' First line of a voucher shows its date and number; later lines leave both
                    ' cells blank.
                    Rcnt = 0
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        UseMenua(0) = Date2Text(VchRS.Fields("dated").Value)
                    Else

                        UseMenua(0) = Format(VchRS.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    UseMenua(1) = Trim(VchRS.Fields("vchno").Value)

                    LastColm = 2

                Else
                    Rcnt = 1
                    UseMenua(0) = ""
                    UseMenua(1) = ""

                    LastColm = 2
                End If

                ' These are saved before the row is written so that the narration step for the
                ' next voucher, or the final pass, knows which voucher just ended.
                seriesCode = VchRS.Fields("seriescode").Value
                Previous_VchCode = VchRS.Fields("vchcode").Value
                Previous_Cancelled = (VchRS.Fields("Cancelled").Value <> 0)

                PrvVchCode1 = VchRS.Fields("vchcode").Value
                UseMenua(LastColm) = VchRS.Fields("AccName").Value & ""


                LastColm += 1

                ' Zero and positive amounts go to Credit, index 4; negatives go to Debit, index 3,
                ' as their absolute value. For -250, Debit shows 250 and the Debit total grows by
                ' 250.
                If VchRS.Fields("Amount").Value >= 0 Then
                    LastColm += 1

                    ' An empty footer cell is seeded with 0 so CDbl can add to it.
                    UseMenua(LastColm) = FormatAmount(VchRS.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(LastColm))) = 0 Then Throw_Total_Footer(LastColm) = 0
                    Throw_Total_Footer(LastColm) = FormatAmount((CDbl(Throw_Total_Footer(LastColm)) + CDbl(VchRS.Fields("Amount").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    If VchRS.Fields("Amount").Value < 0 Then
                        UseMenua(LastColm) = FormatAmount((VchRS.Fields("Amount").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(LastColm))) = 0 Then Throw_Total_Footer(LastColm) = 0
                        Throw_Total_Footer(LastColm) = FormatAmount((CDbl(Throw_Total_Footer(LastColm)) + CDbl(VchRS.Fields("Amount").Value * -1)), DefaultInfoSettings.CurrencyDecimalPlace)
                        ' Together with the step after the branch this puts the narration at index
                        ' 5 in both cases: positive 3→4→5, negative 3→4→5.
                        LastColm += 1

                    End If
                End If

                LastColm += 1

                UseMenua(LastColm) = VchRS.Fields("narration1").Value & ""
                Add_To_ListView(MastList, UseMenua, VchRS.Fields("Vchcode").Value, 1, 1, 1, 0)

                LstItmeX = New ListViewItem(UseMenua)
                ' Header-only rows carry cancelled 1 from the query, so they are always drawn in
                ' this colour.
                If VchRS.Fields("Cancelled").Value <> 0 Then
                    LstItmeX.ForeColor = Color.Chocolate
                End If
                ' Line rows are tagged "vchcode;seriescode;15;", while narration rows carry only
                ' the code and series.
                LstItmeX.Tag = VchRS.Fields("vchcode").Value & ";" & VchRS.Fields("seriescode").Value & ";" & "15" & ";"

                ' Set after the cancelled colour, so an unapproved row shows maroon even if
                ' cancelled; this only happens when unapproved vouchers are included.
                If ReportFilters(6) = "Y" And VchRS.Fields("vchaproval").Value = 0 And VchRS.Fields("vchaproval1").Value <> 0 Then
                    LstItmeX.ForeColor = Color.Maroon
                End If

                MastList.Items.Add(LstItmeX)


                VchRS.MoveNext()

            End While
            VchRS.Close()

            ' Narrations of the last voucher are never reached by the change test inside the loop,
            ' so they are written here the same way but without the cancelled colour.
            If ReportFilters(4) = "Y" And Previous_VchCode >= 0 Then

                VchRecQry12 = "select narration1 from tran1 "
                VchRecQry12 += " where  vchcode=" & Previous_VchCode & ""

                RSSec = New Recordset
                lastCol9 = 0

                RSSec = QueryExecutor.RunSqlQueryReturn(VchRecQry12, 1)


                While RSSec.EOF = False

                    UseMenua(0) = ""
                    UseMenua(1) = ""
                    UseMenua(2) = ""
                    UseMenua(3) = ""
                    UseMenua(4) = ""
                    UseMenua(5) = ""
                    UseMenua(6) = ""
                    UseMenua(7) = ""


                    lastCol9 = 2

                    UseMenua(lastCol9) = RSSec.Fields("narration1").Value & ""

                    Add_To_ListView(MastList, UseMenua, 0, 1, 1, 1, 0)

                    LstItmeX = New ListViewItem(UseMenua)
                    LstItmeX.Tag = Previous_VchCode & ";" & seriesCode & ";"
                    MastList.Items.Add(LstItmeX)

                    RSSec.MoveNext()
                End While
                RSSec.Close()

                VchRecQry12 = "select narration2 from tran1 "
                VchRecQry12 += " where  vchcode=" & Previous_VchCode & ""


                RSThird = New Recordset
                lastCol9 = 0

                RSThird = QueryExecutor.RunSqlQueryReturn(VchRecQry12, 1)


                While RSThird.EOF = False

                    UseMenua(0) = ""
                    UseMenua(1) = ""
                    UseMenua(2) = ""
                    UseMenua(3) = ""
                    UseMenua(4) = ""
                    UseMenua(5) = ""
                    UseMenua(6) = ""
                    UseMenua(7) = ""

                    lastCol9 = 2

                    UseMenua(lastCol9) = RSThird.Fields("narration2").Value & ""

                    LstItmeX = New ListViewItem(UseMenua)
                    LstItmeX.Tag = Previous_VchCode & ";" & seriesCode & ";"
                    MastList.Items.Add(LstItmeX)

                    RSThird.MoveNext()
                End While
                RSThird.Close()

            End If


            ' The footer array is replaced by what Del_Header_Footer returns from the totals built
            ' above.
            Throw_Total_Footer = Del_Header_Footer(MastList, Throw_Total_Footer)

            MastList.EndUpdate()

            ' Same flag resets as the refresh branch, so both paths leave the report options in
            ' the same state.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False

            System.Windows.Forms.Application.DoEvents()

        End If

    End Sub

End Class
