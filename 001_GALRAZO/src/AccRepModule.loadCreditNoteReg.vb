' Lists credit-note vouchers (voucher type 18 in tran1) in a ListView. The vouchers are filtered
' by date range, account, series, cancellation, approval and GST nature. A single query returns
' the rows in date and voucher order, and each row becomes one list line. A row whose vchcode
' repeats the previous row's is shown with blank date and number cells. When filter 10 is "Y",
' narration lines for a voucher are added after its rows: in the loop when the voucher changes,
' and once more after the loop for the last voucher. The amount column is totalled into
' Throw_Total_Footer. ReportOptions.reportAbort, shared with other calls, stops the loop.
Imports ADODB

Partial Public Class AccRepModule

    Public Sub loadCreditNoteReg(ByRef LableHading As Label, PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' With Refresh checked and ReportReload already True, a second click only raises
        ' reportAbort, which ends a run still in the row loop below.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Credit Note Register"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call loadheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim shownarr As Integer = 0
        Dim cnt As Integer = 0
        MastList.Columns.Add("Date", 157, Windows.Forms.HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 157, Windows.Forms.HorizontalAlignment.Center)

        ' These optional columns shift every later column right by one, so each index below is
        ' counted from 2 with the same two checks.
        If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("GST Nature", 100)
        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Mobile No.", 100)

        MastList.Columns.Add("Account", 297, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amount", 157, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 297)
        Call CheckScrollBar(MastList)

        Call funpfLoadLevelcnt("CreditNoteRegister", MastList)

        ' Seven slots: date, number, GST nature, mobile, account, amount and short narration, with
        ' both optional columns on.
        Dim item(6) As String
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.BeginUpdate()

        Dim itmx As ListViewItem
        Dim narstr As String
        Dim SeriesCode As Long = 0
        Dim rs As Recordset, tempvchcode As Long = 0
        Dim tempcancelled As Boolean = False
        Dim i As Double

        Dim Sqlstr As String
        ' shornarr is the trimmed t1 of the first tran2 line with trantype 0 on the same voucher,
        ' date and account (v1).
        Sqlstr = "  select seriescode,dated,vchcode,vchno,narration1,t1,Amount,Cancelled,v40  as vchaproval,ApprovalStatus as vchaproval1,(select TOP 1  ltrim(t1) from tran2 where trantype = 0 and vchcode = tran1.vchcode and dated = tran1.dated and mastercode1 = tran1.v1" _
            & ") as shornarr, "
        ' ReportFilters(6) is placed into the SQL as a column name of master1, and that column
        ' becomes the displayed account name.
        Sqlstr = Sqlstr & "  t1 as gstNature,(select " & ReportFilters(6) & " from master1 where code=tran1.v1" & ") as AccName ,"
        Sqlstr = Sqlstr & "  (select t18 from master1 where code=tran1.v1" & ") as mobileno"
        Sqlstr = Sqlstr & "  from tran1 where vchtype=" & 18 & " "
        ' Both dates are inclusive.
        Sqlstr = Sqlstr & "  and dated >= " & FormatDateLiteral(CType(ReportFilters(4), Date), 0, False) _
            & "  and dated <= " & FormatDateLiteral(CType(ReportFilters(5), Date), 0, False) & ""

        ' Unless filter 12 is "Y", only rows with ApprovalStatus 0 or a non-zero v40 are listed.
        If ReportFilters(12) <> "Y" Then
            Sqlstr = Sqlstr & " and ( ApprovalStatus = 0 or v40 <> 0 )"
        End If

        If ReportFilters(1) = "ALL" Then
            Sqlstr = Sqlstr & " "
        ElseIf ReportFilters(1) = "ONE" Then
            Sqlstr = Sqlstr & " and v1 = " & MasterData.MasterName2Code(CStr(ReportFilters(3)), 2, 0)
        ElseIf ReportFilters(1) = "GROUP" Then
            ' The group code list is followed directly by " -1", so pcChildGr must return an empty
            ' string or a list ending in a comma.
            Sqlstr = Sqlstr & " and v1 in ( select Code from master1 where parentgrp in  (" & pcChildGr(CStr(ReportFilters(2)), False) & " -1 ) and MasterType = 2  ) "
        ElseIf ReportFilters(1) = "SELECTED" Then
            Sqlstr = Sqlstr & " and v1 in ( " & ReportOptions.TempSelectedAccount & ") "
        Else
            Sqlstr = Sqlstr & " "
        End If

        If ReportFilters(0) = "--All Series--" Then
            Sqlstr &= ""
        Else
            Sqlstr &= " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 18) & "  "
        End If

        If ReportFilters.Item(11) = "N" Then
            Sqlstr = Sqlstr & " and Cancelled = 0 "
        End If

        If ReportFilters.Item(8) = "All" Then
            Sqlstr &= "   "
        ElseIf ReportFilters.Item(8) <> "All" Then
            ' Single quotes are doubled so the GST nature text stays inside its SQL literal.
            Sqlstr = Sqlstr & " and t1='" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "' "
        End If
        Sqlstr = Sqlstr & "   order by dated,vchno,vchcode "

        ' This holds the previous row's vchcode. The first row takes the new-voucher branch unless
        ' its vchcode equals this start value.
        Dim vsTotalCNAmount As Double = "99999999999.99"
        rs = New Recordset
        rs = QueryExecutor.RunSqlQueryReturn(Sqlstr, 1)
        narstr = ""
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & FormatViewDate(CDate(ReportFilters.Item(4))) & " To : " & FormatViewDate(CDate(ReportFilters.Item(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If
        ' The counter starts at 1, so the last row reaches 100. With 4 rows the bar shows 25, 50,
        ' 75 and 100.
        ProgressCounter = 1

        While rs.EOF = False
            ' An abort leaves the rows already added, and skips the trailing narration and the
            ' footer totals.
            If ReportOptions.reportAbort = True Then
                MastList.EndUpdate()
                ReportOptions.tmpentercnt = True
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            item(0) = ""
            item(1) = ""
            item(2) = ""
            item(3) = ""
            item(4) = ""
            item(5) = ""
            item(6) = ""
            i = 0


            If vsTotalCNAmount <> rs("vchcode").Value Then
                ' On a voucher change, the narration of the previous voucher (tempvchcode) is
                ' added before the new voucher's first row.
                If ReportFilters.Item(10) = "Y" And tempvchcode >= 0 Then

                    Dim narSqlstr As String
                    narSqlstr = "select narration1,narration2 from tran1 "
                    narSqlstr = narSqlstr & " where  vchcode=" & tempvchcode
                    Dim narctr As Long = 0
                    Dim narrs As Recordset

                    narrs = New Recordset
                    narrs = QueryExecutor.RunSqlQueryReturn(narSqlstr, 1)
                    While narrs.EOF = False

                        item(0) = ""
                        item(1) = ""
                        item(2) = ""
                        item(3) = ""
                        item(4) = ""
                        item(5) = ""
                        item(6) = ""
                        ' The narration text goes into the Account column: index 2, plus one for
                        ' each optional column shown. With both optional columns on, the index is
                        ' 4.
                        narctr = 2
                        If ReportFilters(9) = "Y" Then narctr = narctr + 1
                        If ReportFilters.Item(7) = "Y" Then narctr = narctr + 1

                        If Not (IsDBNull(narrs.Fields("narration1").Value)) AndAlso Len(Trim(narrs.Fields("narration1").Value)) > 0 Then
                            item(narctr) = narrs.Fields("narration1").Value
                            MastList_Click(MastList, item, 0, 1, 1, 1, 0)
                            itmx = New ListViewItem(item)
                            ' The colour and the series come from the previous voucher, because
                            ' tempcancelled and SeriesCode are updated only after this block.
                            If tempcancelled Then itmx.ForeColor = Color.Chocolate Else itmx.ForeColor = Color.Blue
                            ' Narration tags carry the voucher and series codes but no voucher
                            ' type, unlike the main rows.
                            itmx.Tag = tempvchcode & ";" & SeriesCode & ";"
                            MastList.Items.Add(itmx)
                        End If

                        If Not (IsDBNull(narrs.Fields("narration2").Value)) AndAlso Len(Trim(narrs.Fields("narration2").Value)) > 0 Then
                            item(narctr) = narrs.Fields("narration2").Value
                            MastList_Click(MastList, item, 0, 1, 1, 1, 0)
                            itmx = New ListViewItem(item)
                            If tempcancelled Then itmx.ForeColor = Color.Chocolate Else itmx.ForeColor = Color.Blue
                            itmx.Tag = tempvchcode & ";" & SeriesCode & ";"
                            MastList.Items.Add(itmx)
                        End If
                        narrs.MoveNext()
                    End While
                End If

                shownarr = 0
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    item(0) = FormatViewDate(CDate(rs.Fields("dated").Value))
                Else
                    item(0) = Format(rs("dated").Value, "dd-MM-yyyy")
                End If
                item(1) = Trim(rs("vchno").Value)
                i = 2
                If ReportFilters.Item(9) = "Y" Then
                    item(i) = rs("gstNature").Value & ""
                    i = i + 1
                End If
                If ReportFilters.Item(7) = "Y" Then
                    item(i) = rs("mobileno").Value & ""
                    i = i + 1
                End If
            Else
                ' A repeated vchcode is a continuation line, so the date, number and optional
                ' cells are left blank.
                shownarr = 1
                item(0) = ""
                item(1) = ""
                i = 2
                If ReportFilters.Item(9) = "Y" Then
                    item(i) = ""
                    i = i + 1
                End If
                If ReportFilters.Item(7) = "Y" Then
                    item(i) = ""
                    i = i + 1
                End If
            End If

            ' These are captured after the narration block, so the next voucher change prints
            ' narration under the right voucher.
            SeriesCode = rs.Fields("seriescode").Value
            tempvchcode = rs.Fields("vchcode").Value
            tempcancelled = (rs.Fields("Cancelled").Value <> 0)
            vsTotalCNAmount = rs("vchcode").Value



            item(i) = rs.Fields("AccName").Value & ""
            i = i + 1

            ' After the optional columns and the account, i points at the amount column, and the
            ' same index is used for its footer slot.
            item(i) = FormatAmount(CDbl(rs.Fields("Amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)

            ' A blank footer slot counts as 0. The running total is stored as a string, parsed
            ' back with CDbl on every row and re-formatted to 2 decimals. The cell itself uses the
            ' currency decimal setting.
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(rs("Amount").Value), 2)
            i += 1

            ' A null short narration leaves the cell empty, because the slot was reset at the top
            ' of the loop.
            If Not IsDBNull(rs.Fields("shornarr").Value) Then item(i) = rs.Fields("shornarr").Value

            MastList_Click(MastList, item, 0, 1, 1, 1, 0)
            itmx = New ListViewItem(item)
            If rs.Fields("Cancelled").Value <> 0 Then itmx.ForeColor = Color.Chocolate
            ' Main-row tags add the voucher type 18 after the voucher and series codes.
            itmx.Tag = rs("Vchcode").Value & ";" & rs("seriescode").Value & ";" & 18 & ";"

            ' When pending vouchers are shown, a row with v40 = 0 and a non-zero ApprovalStatus is
            ' coloured maroon, and this replaces the cancelled colour.
            If ReportFilters(12) = "Y" And rs.Fields("vchaproval").Value = 0 And rs.Fields("vchaproval1").Value <> 0 Then itmx.ForeColor = Color.Maroon

            MastList.Items.Add(itmx)

            rs.MoveNext()
        End While

        ' The loop adds narration only on a voucher change, so the last voucher's narration is
        ' added here.
        If ReportFilters.Item(10) = "Y" And tempvchcode >= 0 Then
            Dim narSqlstr As String
            narSqlstr = "select narration1 from tran1 "
            narSqlstr = narSqlstr & " where  vchcode=" & tempvchcode
            Dim narctr As Long = 0
            Dim narrs As Recordset

            narrs = New Recordset
            narrs = QueryExecutor.RunSqlQueryReturn(narSqlstr, 1)
            While narrs.EOF = False
                item(0) = ""
                item(1) = ""
                item(2) = ""
                item(3) = ""
                item(4) = ""
                item(5) = ""
                item(6) = ""
                narctr = 2
                If ReportFilters(9) = "Y" Then narctr += 1
                If ReportFilters.Item(7) = "Y" Then narctr += 1

                ' These trailing rows keep the default colour and a tag with no trailing ';'.
                If Not IsDBNull(narrs.Fields("narration1").Value) AndAlso Len(Trim(narrs.Fields("narration1").Value)) > 0 Then
                    item(narctr) = narrs.Fields("narration1").Value
                    itmx = New ListViewItem(item)
                    itmx.Tag = tempvchcode & ";" & SeriesCode

                    MastList.Items.Add(itmx)
                End If
                narrs.MoveNext()
            End While
            ' narration2 is queried separately, so all narration1 lines for the voucher come
            ' before its narration2 lines.
            narSqlstr = "select narration2 from tran1 "
            narSqlstr = narSqlstr & " where  vchcode=" & tempvchcode
            narctr = 0

            narrs = New Recordset
            narrs = QueryExecutor.RunSqlQueryReturn(narSqlstr, 1)
            While narrs.EOF = False
                item(0) = ""
                item(1) = ""
                item(2) = ""
                item(3) = ""
                item(4) = ""
                item(5) = ""
                item(6) = ""
                narctr = 2
                If ReportFilters(9) = "Y" Then narctr += 1
                If ReportFilters.Item(7) = "Y" Then narctr += 1
                If Not IsDBNull(narrs.Fields("narration2").Value) AndAlso Len(Trim(narrs.Fields("narration2").Value)) > 0 Then
                    item(narctr) = narrs.Fields("narration2").Value
                    itmx = New ListViewItem(item)
                    itmx.Tag = tempvchcode & ";" & SeriesCode
                    MastList.Items.Add(itmx)
                End If
                narrs.MoveNext()
            End While
        End If

        ' The returned array replaces the running totals built row by row above.
        Throw_Total_Footer = loadtotalfooter(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' Completion sets the same flags as the abort path, so the next call starts from a stopped
        ' state.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
