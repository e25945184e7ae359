' Builds a payment register in a ListView from vouchers of type 19 read through an ADODB
' recordset. When a load is already marked as done and the refresh box is checked, loadPayReg only
' raises the shared stop flags. Otherwise it adds columns according to the ReportFilters flags,
' assembles one SQL query over tran2 (optionally unioned with tran1 voucher rows) and walks the
' result into an eight-slot row array. In that array, a slot index advances only for the columns
' that are shown. Debit and credit totals build up in Throw_Total_Footer by column index and go to
' ThrowTotalToListview at the end. ReportOptions.reportAbort is shared state: the row loop stops
' as soon as it is set.
Imports ADODB
Partial Public Class AccRepModule
    Public Sub loadPayReg(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box checked and a load already done, this call ends the report by
        ' setting the abort flags instead of rebuilding the list.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks a load as started, so the next call with RefreshReport checked takes the abort
            ' branch above.
            ReportReload = True

            Dim RecordSet As ADODB.Recordset
            Dim Sql As String

            LableHading.Text = "Payment Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Footer labels and totals are blanked first because the loop adds onto whatever
            ' Throw_Total_Footer already holds.
            BlankTotalFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim c As Integer = 0


            ' The order of the columns must match the order in which the loop fills the row slots,
            ' because both are driven by the same flags 6 and 4.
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

            setSortableColumns(MastList)

            fillGST_Segment("PaymentRegister", MastList)
            ' Eight slots (0 to 7) cover every column when both optional columns are on.
            Dim Item(7) As String
            MastList.View = View.Details

            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Each tran2 row is one account line of a voucher. The subqueries bring in
            ' voucher-level fields from tran1 and the name and mobile from master1, and cc 0 marks
            ' these lines. The account-name field is taken from ReportFilters item 3 as a column
            ' name.
            sql = "select seriescode,dated,vchcode,vchno,t1,mastercode1,srno,0 as cc,"
            sql = sql & "(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,"
            sql = sql & "(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1,"
            sql = sql & "(select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,"
            sql = sql & "(select narration1 from tran1 where vchcode=tran2.vchcode) as Narr1,"
            sql = sql & "(select narration2 from tran1 where vchcode=tran2.vchcode) as Narr2,"
            sql = sql & "(select " & ReportFilters.Item(3) & " from master1 where code=tran2.mastercode1) as AccName ,  "
            sql = sql & "(select t18 from master1 where code=tran2.mastercode1) as mobileno,  "
            sql = sql & " v8 as Amt"
            sql = sql & " from tran2  where vchtype=" & 19 & ""
            ' Unless flag 10 is "Y", only vouchers with ApprovalStatus 0 or a nonzero v40 are
            ' listed.
            If ReportFilters.Item(10) <> "Y" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where (ApprovalStatus = 0 or v40 <> 0))"
            End If
            ' Both ends of the date range are inclusive.
            sql = sql & "   and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""
            If ReportFilters.Item(9) = "N" Then
                sql = sql & " and t3 <>'PDC' "
            End If

            ' A named series is turned into its code for voucher type 19, and "--All Series--"
            ' applies no series filter.
            If ReportFilters.Item(0) <> "--All Series--" Then
                sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 19) & "  "
            End If

            ' Flag 8 adds tran1 rows with the same column list, with cc 1, zero master code and
            ' serial number, and the account taken from v1. Only vouchers that have no tran2 rows
            ' of type 19 qualify, so no voucher appears twice.
            If ReportFilters.Item(8) = "Y" Then
                sql = sql & "  union all "

                sql = sql & "  SELECT SeriesCode, Dated, vchcode, VchNo,T1, 0 AS Mastercode1, 0 AS SrNo,1 AS cc, V40 AS vchaproval,ApprovalStatus AS vchaproval1,'' AS gstNature,Narration1 as Narr1,Narration2 as Narr2,"

                sql = sql & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as AccName ,  "
                sql = sql & " (select t18 from master1 where code=tran1.v1) as mobileno ,Amount as Amt "
                sql = sql & " from tran1 where vchtype=" & 19 & " "
                If ReportFilters.Item(10) <> "Y" Then
                    sql = sql & " and  (ApprovalStatus = 0  or v40 <> 0)"
                End If
                sql = sql & "   and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""

                If ReportFilters.Item(0) <> "--All Series--" Then
                    sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 19) & "  "
                End If

                sql = sql & " and vchcode not in (select distinct vchcode from tran2 where vchtype=" & 19 & ")"
            End If
            ' Ordering keeps the lines of each voucher adjacent, which the loop needs because it
            ' finds voucher boundaries only by a change of vchcode.
            sql = sql & "  order by dated,vchno,vchcode,srno "
            RecordSet = New ADODB.Recordset
            RecordSet = QueryExecutor.RunSqlQueryReturn(sql, 1)
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & DateAD(CDate(ReportFilters.Item(1))) & " To : " & DateAD(CDate(ReportFilters.Item(2)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If
            ' The sentinel means "no previous voucher", so the first row prints its date and
            ' number and emits no narration lines.
            Dim LastCode As Long = -9999999999999
            Dim Narr1 As String
            Dim Narr2 As String
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While Not RecordSet.EOF()
                If ReportOptions.reportAbort = True Then Exit Do
                ' The value is a percentage of rows read, for example row 50 of 200 gives 25.
                PrgressBar.Value = CInt((ProgressCounter / RecordSet.RecordCount) * 100)
                ProgressCounter = ProgressCounter + 1
                Item(0) = ""
                Item(1) = ""
                Item(2) = ""
                Item(3) = ""
                Item(4) = ""
                Item(5) = ""
                Item(6) = ""
                Item(7) = ""
                c = 0
                ' When flag 7 is on and vchcode changes, Narr1 and Narr2 still hold the previous
                ' voucher's values, so its narration lines are added before the new voucher's
                ' first line.
                If ReportFilters.Item(7) = "Y" Then
                    Item(0) = ""
                    Item(1) = ""
                    Item(2) = ""
                    Item(3) = ""
                    Item(4) = ""
                    Item(5) = ""
                    Item(6) = ""
                    Item(7) = ""
                    If LastCode <> RecordSet.Fields("vchcode").Value And LastCode <> -9999999999999 Then
                        If Len(Trim(Narr1)) > 0 Then
                            Item(2) = "Narr1 : " & Narr1
                            PutToList(MastList, Item, RecordSet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim lsiRb As New ListViewItem(Item)
                            MastList.Items.Add(lsiRb)
                        End If
                        If Len(Trim(Narr2)) > 0 Then
                            Item(2) = "Narr2 : " & Narr2
                            PutToList(MastList, Item, RecordSet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim lsiRb As New ListViewItem(Item)
                            MastList.Items.Add(lsiRb)
                        End If
                    End If
                End If

                Item(0) = ""
                Item(1) = ""
                Item(2) = ""
                Item(3) = ""
                Item(4) = ""
                Item(5) = ""
                Item(6) = ""
                Item(7) = ""


                ' Only the first line of a voucher shows its date, number and GST nature. Later
                ' lines leave those cells blank but still advance c, which keeps Account in the
                ' same column.
                If LastCode <> RecordSet.Fields("vchcode").Value Then
                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        Item(c) = DateAD(RecordSet.Fields("dated").Value)
                        c = c + 1
                    Else
                        Item(c) = Format(RecordSet.Fields("dated").Value, "dd-MM-yyyy")
                        c = c + 1
                    End If
                    Item(c) = Trim(RecordSet.Fields("vchno").Value)
                    c = c + 1
                    If ReportFilters.Item(6) = "Y" Then
                        Item(c) = RecordSet.Fields("gstNature").Value
                        c = c + 1
                    End If
                Else
                    Item(c) = ""
                    c = c + 1
                    Item(c) = ""
                    c = c + 1
                    If ReportFilters.Item(6) = "Y" Then
                        Item(c) = ""
                        c = c + 1
                    End If
                End If

                Item(c) = RecordSet.Fields("AccName").Value
                c = c + 1

                If ReportFilters.Item(4) = "Y" Then
                    Item(c) = RecordSet.Fields("mobileno").Value
                    c = c + 1
                End If

                ' A negative amount is shown positive under Debit, with Credit left blank. For
                ' example, Amt -500 with two decimals gives "500.00" and adds 500 to the footer at
                ' the Debit index. The footer is kept as a formatted string, and an empty value
                ' counts as 0.
                If RecordSet.Fields("Amt").Value < 0 Then
                    Item(c) = FormatAmount(RecordSet.Fields("Amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatAmount(CDbl(Throw_Total_Footer(c)) + CDbl(RecordSet.Fields("Amt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    c = c + 1
                    Item(c) = ""
                    c = c + 1
                End If


                ' Zero or positive amounts go under Credit instead. Exactly one of the two
                ' branches runs, so c always advances by two.
                If (RecordSet.Fields("Amt").Value >= 0) Then
                    Item(c) = ""
                    c = c + 1
                    Item(c) = FormatAmount(RecordSet.Fields("Amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatAmount(CDbl(Throw_Total_Footer(c)) + CDbl(RecordSet.Fields("Amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    c = c + 1
                End If

                ' The Short Narration column takes t1 from tran2 lines, or from tran1 for
                ' voucher-only rows.
                Item(c) = RecordSet.Fields("t1").Value
                c = c + 1
                ' The narrations are kept so they can be printed once the voucher ends.
                Narr1 = RecordSet.Fields("Narr1").Value
                Narr2 = RecordSet.Fields("Narr2").Value
                PutToList(MastList, Item, RecordSet.Fields("Vchcode").Value, 1, 1, 1, 0)
                Dim lsi As New ListViewItem(Item)
                ' Rows from the tran1-only part of the union are coloured chocolate.
                If RecordSet.Fields("cc").Value <> 0 Then
                    lsi.ForeColor = Color.Chocolate
                End If
                ' The tag packs voucher code, series code and type 19, separated by semicolons.
                lsi.Tag = RecordSet.Fields("vchcode").Value & ";" & RecordSet.Fields("seriescode").Value & ";" & "19" & ";"
                ' When unapproved vouchers are included, rows with v40 0 and a nonzero
                ' ApprovalStatus turn maroon. Because this check runs after the chocolate one,
                ' maroon wins.
                If ReportFilters.Item(10) = "Y" And RecordSet.Fields("vchaproval").Value = 0 And RecordSet.Fields("vchaproval1").Value <> 0 Then
                    lsi.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(lsi)

                ' The stored code is compared with the next row to detect a voucher boundary.
                LastCode = RecordSet.Fields("vchcode").Value

                RecordSet.MoveNext()
            Loop
            RecordSet.Close()

            Item(0) = ""
            Item(1) = ""
            Item(2) = ""
            Item(3) = ""
            Item(4) = ""
            Item(5) = ""
            Item(6) = ""
            Item(7) = ""
            ' No later vchcode change will trigger the last voucher's narration lines, so they are
            ' added here after the loop.
            If ReportFilters.Item(7) = "Y" Then
                If Len(Trim(Narr1)) > 0 Then
                    Item(2) = "Narr1 : " & Narr1
                    Dim lsiRb As New ListViewItem(Item)
                    MastList.Items.Add(lsiRb)
                End If
                If Len(Trim(Narr2)) > 0 Then
                    Item(2) = "Narr2 : " & Narr2
                    Dim lsiRb As New ListViewItem(Item)
                    MastList.Items.Add(lsiRb)
                End If
            End If
            MastList.EndUpdate()
            ' The accumulated totals are written into the list, and the returned array replaces
            ' the caller's footer array.
            Throw_Total_Footer = ThrowTotalToListview(MastList, Throw_Total_Footer)

            ' Both flags are left set, so a running loop or the next refresh call sees the report
            ' as finished.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False

            Application.DoEvents()
        End If

    End Sub


End Class
