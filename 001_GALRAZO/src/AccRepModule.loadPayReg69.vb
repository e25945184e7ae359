' Builds a payment register in a ListView from vouchers of type 19, or cancels a run already in
' progress, depending on the refresh checkbox and the ReportReload flag. It reads the
' ReportFilters slots, creates the columns and assembles one SQL query over tran2, with optional
' extra rows from tran1. It then walks the date-ordered recordset and adds one row per entry,
' leaving the date and voucher number blank on continuation rows of the same voucher. While it
' does this it adds up the debit and credit totals into Throw_Total_Footer, by column index, and
' sets the header labels.
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 series name, 1 and 2 the date range, 3 the master1
    ''' column used for the account name, 4 mobile, 6 GST nature, 7 narrations, 8 header-only
    ''' vouchers, 9 PDC, and 10 unapproved vouchers.
    ''' </summary>
    Public Sub loadPayReg69(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With refresh checked and a load already started, the call only raises the abort flag,
        ' which the running loop below checks on each row. It then lets the form process events.
        If RefreshReport.Checked And ReportReload Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before loading so the next call with refresh checked goes to the abort branch.
            ReportReload = True
            LableHading.Text = "Payment Register"
            MastList.Items.Clear()

            MastList.Columns.Clear()
            MastList.Refresh()

            StockValuationReport.ResetHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim ptr As Int32 = 0
            Dim percentage As Int32 = 0

            ' Eight slots match the widest layout. With both optional columns on, the row is Date
            ' 0, Vch 1, GST 2, Account 3, Mobile 4, Debit 5, Credit 6, Narration 7.
            Dim itmCollection(0 To 7) As String

            Dim LECol As Double

            MastList.Columns.Add("Date", 157, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 157, HorizontalAlignment.Center)
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("GST Nature", 100)
            End If


            MastList.Columns.Add("Account", 297, HorizontalAlignment.Left)
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100)
            End If
            MastList.Columns.Add("Debit", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 297)
            ' Saved widths are applied after the default widths above, so they override them.
            StockValuationReport.MastersColumnWidthFromXML("PaymentRegister", MastList)

            Dim lvItem As ListViewItem

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim strQuery As String = ""

            strQuery = "select seriescode,dated,vchcode,vchno,t1,mastercode1,srno,0 as cc,"

            strQuery = strQuery & "(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,"
            strQuery = strQuery & "(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1,"
            strQuery = strQuery & "(select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,"

            strQuery = strQuery & "(select narration1 from tran1 where vchcode=tran2.vchcode) as Narr1,"
            strQuery = strQuery & "(select narration2 from tran1 where vchcode=tran2.vchcode) as Narr2,"
            ' ReportFilters(3) is placed into the SQL as a column name, so it picks which master1
            ' field is shown as the account.
            strQuery = strQuery & "(select " & ReportFilters.Item(3) & " from master1 where code=tran2.mastercode1) as AccName ,  "
            strQuery = strQuery & "(select t18 from master1 where code=tran2.mastercode1) as mobileno,  "


            strQuery = strQuery & " v8 as Amt"
            strQuery = strQuery & " from tran2  where vchtype=" & 19 & ""

            ' Unless filter 10 is "Y", only vouchers with ApprovalStatus 0 or a nonzero v40 are
            ' kept.
            If ReportFilters.Item(10) <> "Y" Then strQuery = strQuery & " and vchcode in (select vchcode from tran1 where (ApprovalStatus = 0 or v40 <> 0))"

            strQuery = strQuery & "   and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
            ' The PDC exclusion is applied only to the tran2 part, not to the union below.
            If ReportFilters.Item(9) = "N" Then strQuery = strQuery & " and t3 <>'PDC' "

            If ReportFilters.Item(0) <> "--All Series--" Then strQuery = strQuery & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 19) & "  "


            ' Filter 8 adds tran1 rows (cc = 1) for type-19 vouchers that have no tran2 rows.
            ' UNION ALL matches columns by position, so this list must keep the same order as the
            ' first select, and its fields are read by the first select's names (v1 as
            ' mastercode1, tran1.t1 as gstNature, Amount as Amt).
            If ReportFilters.Item(8) = "Y" Then
                strQuery = strQuery & "  union all "

                strQuery = strQuery & "  select seriescode,dated,vchcode,vchno,'',v1,0 as srno,1 as cc,v40 as vchaproval,ApprovalStatus as  vchaproval1,t1,narration1,narration2, "
                strQuery = strQuery & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as AccName ,  "
                strQuery = strQuery & " (select t18 from master1 where code=tran1.v1) as mobileno ,Amount "

                strQuery = strQuery & " from tran1 where vchtype=" & 19 & " "
                If ReportFilters.Item(10) <> "Y" Then strQuery = strQuery & " and  (ApprovalStatus = 0  or v40 <> 0)"

                strQuery = strQuery & "   and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
                If ReportFilters.Item(0) <> "--All Series--" Then strQuery = strQuery & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 19) & "  "

                strQuery = strQuery & " and vchcode not in (select distinct vchcode from tran2 where vchtype=" & 19 & ")"
            End If


            ' The sort keeps all rows of one voucher next to each other, which the tag comparison
            ' in the loop relies on to detect a voucher change.
            strQuery = strQuery & "  order by dated,vchno,vchcode,srno "
            Dim rsetLedger As ADODB.Recordset = New ADODB.Recordset
            rsetLedger = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)

            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Dim currentMinValue As Double = "99999999999.99"
            ' Sentinel meaning no voucher seen yet. It stops narration rows from being emitted
            ' before the first row and forces the first row to show its date.
            Dim tag As Int64 = -9999999999999
            Dim ItemNarration As String
            Dim ItemSNarration As String

            ProgressCounter = 1
            ' Rows are read strictly in query order. An abort closes the recordset and leaves
            ' straight away without adding the final narration rows.
            While rsetLedger.EOF = False
                If StockValuationReport.ReportOptions.reportAbort = True Then rsetLedger.Close() : Exit Sub
                ' Progress is the share of rows read. For example, row 25 of 100 gives 25.
                PrgressBar.Value = (ProgressCounter / rsetLedger.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                itmCollection(0) = ""
                itmCollection(1) = ""
                itmCollection(2) = ""
                itmCollection(3) = ""
                itmCollection(4) = ""
                itmCollection(5) = ""
                itmCollection(6) = ""
                itmCollection(7) = ""
                LECol = 0
                ' When the voucher code changes, the narration of the previous voucher is written
                ' as separate rows before the new voucher's first row. The narration text goes in
                ' slot 2.
                If ReportFilters.Item(7) = "Y" Then
                    itmCollection(0) = ""
                    itmCollection(1) = ""
                    itmCollection(2) = ""
                    itmCollection(3) = ""
                    itmCollection(4) = ""
                    itmCollection(5) = ""
                    itmCollection(6) = ""
                    itmCollection(7) = ""

                    If (tag <> rsetLedger.Fields("vchcode").Value) And (tag <> -9999999999999) Then
                        If Len(Trim(ItemNarration)) > 0 Then
                            itmCollection(2) = "Narr1 : " & ItemNarration
                            lvItem = New ListViewItem(itmCollection)
                            MastList.Items.Add(lvItem)
                        End If
                        If Len(Trim(ItemSNarration)) > 0 Then
                            itmCollection(2) = "Narr2 : " & ItemSNarration
                            lvItem = New ListViewItem(itmCollection)
                            MastList.Items.Add(lvItem)
                        End If
                    End If
                End If
                itmCollection(0) = ""
                itmCollection(1) = ""
                itmCollection(2) = ""
                itmCollection(3) = ""
                itmCollection(4) = ""
                itmCollection(5) = ""
                itmCollection(6) = ""
                itmCollection(7) = ""
                ' A new voucher shows its date, number and optional GST nature. A continuation row
                ' fills the same slots with blanks so the later columns stay aligned.
                If tag <> rsetLedger.Fields("vchcode").Value Then

                    If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                        itmCollection(LECol) = FormatCompanyDate(CDate(rsetLedger.Fields("dated").Value))
                        LECol = LECol + 1
                    Else
                        itmCollection(LECol) = Format(rsetLedger.Fields("dated").Value, "dd-MM-yyyy")
                        LECol = LECol + 1
                    End If
                    itmCollection(LECol) = Trim(rsetLedger.Fields("vchno").Value)
                    LECol = LECol + 1

                    If ReportFilters.Item(6) = "Y" Then
                        itmCollection(LECol) = rsetLedger.Fields("gstNature").Value
                        LECol = LECol + 1
                    End If
                Else
                    itmCollection(LECol) = ""
                    LECol = LECol + 1
                    itmCollection(LECol) = ""
                    LECol = LECol + 1

                    If ReportFilters.Item(6) = "Y" Then
                        itmCollection(LECol) = ""
                        LECol = LECol + 1
                    End If
                End If


                itmCollection(LECol) = rsetLedger.Fields("AccName").Value
                LECol = LECol + 1

                ' LECol now points at the Debit column. Its value is 3, 4 or 5, depending on
                ' filters 6 and 4.
                If ReportFilters.Item(4) = "Y" Then
                    itmCollection(LECol) = rsetLedger.Fields("mobileno").Value
                    LECol = LECol + 1
                End If
                'Debit
                If rsetLedger.Fields("Amt").Value < 0 Then
                    itmCollection(LECol) = NumberToWords.FormatAmount(rsetLedger.Fields("Amt").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Footer totals are kept as strings at the same index as the list column. A
                    ' blank slot is seeded with 0 before adding, and the running sum is
                    ' reformatted to 2 decimals each time.
                    If Len(Trim(Throw_Total_Footer(LECol))) = 0 Then Throw_Total_Footer(LECol) = 0
                    Throw_Total_Footer(LECol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(LECol)) + CDbl(rsetLedger.Fields("Amt").Value * -1), 2)
                    LECol = LECol + 1
                    itmCollection(LECol) = ""
                    LECol = LECol + 1
                End If
                'Credit
                If rsetLedger.Fields("Amt").Value >= 0 Then
                    itmCollection(LECol) = ""
                    LECol = LECol + 1
                    itmCollection(LECol) = NumberToWords.FormatAmount(rsetLedger.Fields("Amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(LECol))) = 0 Then Throw_Total_Footer(LECol) = 0
                    Throw_Total_Footer(LECol) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(LECol)) + CDbl(rsetLedger.Fields("Amt").Value), 2)
                    LECol = LECol + 1
                End If
                ' The Short Narration column takes the row's t1 field, which is an empty string
                ' for the header-only union rows.
                itmCollection(LECol) = rsetLedger.Fields("t1").Value
                LECol = LECol + 1

                ' Kept from the current row so they can be written once the voucher changes or the
                ' loop ends.
                ItemNarration = rsetLedger.Fields("Narr1").Value
                ItemSNarration = rsetLedger.Fields("Narr2").Value


                lvItem = New ListViewItem(itmCollection)

                ' Header-only rows from the tran1 part are coloured Chocolate.
                If rsetLedger.Fields("cc").Value <> 0 Then lvItem.ForeColor = Color.Chocolate
                ' The tag carries the voucher code and series code, separated by semicolons, for
                ' later use by whatever reads the selected row.
                lvItem.Tag = rsetLedger.Fields("vchcode").Value & ";" & rsetLedger.Fields("seriescode").Value & ";"

                ' When unapproved vouchers are included, rows with v40 = 0 and a nonzero
                ' ApprovalStatus are shown in Maroon. This is applied after Chocolate, so it
                ' overrides it.
                If ReportFilters.Item(10) = "Y" And rsetLedger.Fields("vchaproval").Value = 0 And rsetLedger.Fields("vchaproval1").Value <> 0 Then lvItem.ForeColor = Color.Maroon
                MastList.Items.Add(lvItem)
                ' Remembered so the next row can tell whether it continues the same voucher.
                tag = rsetLedger.Fields("vchcode").Value
                rsetLedger.MoveNext()
            End While
            rsetLedger.Close()
            itmCollection(0) = ""
            itmCollection(1) = ""
            itmCollection(2) = ""
            itmCollection(3) = ""
            itmCollection(4) = ""
            itmCollection(5) = ""
            itmCollection(6) = ""
            itmCollection(7) = ""

            ' Adds the narration rows for the last voucher, which no later voucher change would
            ' have emitted.
            If ReportFilters.Item(7) = "Y" Then
                If Len(Trim(ItemNarration)) > 0 Then
                    itmCollection(2) = "Narr1 : " & ItemNarration
                    lvItem = New ListViewItem(itmCollection)
                    MastList.Items.Add(lvItem)
                End If
                If Len(Trim(ItemSNarration)) > 0 Then
                    itmCollection(2) = "Narr2 : " & ItemSNarration
                    lvItem = New ListViewItem(itmCollection)
                    MastList.Items.Add(lvItem)
                End If
            End If

            ' The same flags as the abort branch are set on a normal finish, so a later call
            ' starts from the same state either way.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
