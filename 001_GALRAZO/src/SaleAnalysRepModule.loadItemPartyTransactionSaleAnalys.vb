' Builds a party-by-item transaction listing in a ListView from tran2 rows, driven by positional
' entries in ReportFilters. The method returns early when the refresh box is checked and the
' report is already loaded; otherwise it lays out columns chosen by filters 7, 8 and 9, fills the
' header labels, runs one SQL query and adds one row per record. Running totals go into
' Throw_Total_Footer at the same index as each column, so the column layout and the order in which
' Descr is filled must stay in step. It ends by setting the shared tmpentercnt and reportAbort
' flags and hiding the progress bar.
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' ReportFilters positions as read here: 0 party name, 1 item name, 2 MC mode (ONE, ALL, GROUP
    ''' or SELECTED), 3 MC group, 4 single MC name, 5 and 6 from and to dates, 7 price and amount
    ''' columns, 8 alt unit columns, 9 sub unit columns, 10 amount source.
    ''' </summary>
    Public Sub loadItemPartyTransactionSaleAnalys(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                           ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                           ByRef Throw_Total_Footer() As String, _
                           ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                           ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                           ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                           ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                           ByRef SelectedMaster() As String, _
                           ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpRecordCnt As Long
        Dim Descracc As ListViewItem
        Dim Descr(0 To 12) As String
        Dim rsTemp As ADODB.Recordset
        Dim BillAmt As Double
        Dim PrevVchCode As Long

        ' When the report is already loaded and the refresh box is checked, the rebuild is skipped
        ' but the same end flags as a normal finish are still set.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, so the next call with the refresh box checked takes the
        ' early exit.
        ReportReload = True

        LableHading.Text = " Party Wise - Item Wise Transaction "

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        headeralign(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, _
                            Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Columns are added in the exact order the loop fills Descr; for example, with filters 7
        ' and 8 set to Y the row is Dated, Vch No, Vch Type, Qty, Unit, Price, Alt Qty, Alt Unit,
        ' Price, Amount, which is 10 columns.
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        FormatListView("ItemPartyTransactionSaleAnalys", MastList)
        Dim tmpPrice As Double

        Dim i As Integer
        Dim SelectQuery As String

        Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
        ' For ALL the query below adds no mastercode2 condition, so only the label changes.
        If ReportFilters(2) = "ONE" Then
            Lbl_Header3.Text = "MC : " & ReportFilters(4)
        ElseIf ReportFilters(2) = "ALL" Then
            Lbl_Header3.Text = "MC : " + "All "
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header3.Text = "MC Group- " & ReportFilters(3)
        ElseIf ReportFilters(2) = "SELECTED" Then
            Lbl_Header3.Text = "MC Name : " + "Selected "
        End If
        If Comp_CompanyDateType = PERIOD Then
            Lbl_Header5.Text = "From : " & PeriodFormat(ReportFilters(5)) & " To : " & PeriodFormat(ReportFilters(6))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        SelectQuery = " select  dated,vchcode,vchno,vchtype,seriescode,srno,v11,v151"
        ' Each of the three quantity columns v145, v146 and v147 comes with a unit code (v4, v7,
        ' v10) whose name is looked up in master1 by a subquery.
        SelectQuery = SelectQuery & " ,v145,v4,(select name from master1 where code =tran2.v4) as MUnit"
        SelectQuery = SelectQuery & " ,v146,v7,(select name from master1 where code =tran2.v7) as AUnit"
        SelectQuery = SelectQuery & " ,v147,v10,(select name from master1 where code =tran2.v10) as SUnit"
        SelectQuery = SelectQuery & " from tran2 where vchtype in (9,3) and TranType=1 "
        SelectQuery = SelectQuery & " and dated >= " & DateToSqlValue(CDate(ReportFilters(5)), 0, False)
        SelectQuery = SelectQuery & "  and dated <= " & DateToSqlValue(CDate(ReportFilters(6)), 0, False)
        SelectQuery = SelectQuery & " "
        ' The party is matched through the tran1 row's v1 field, so only vouchers whose tran1 row
        ' points at that party are kept.
        SelectQuery = SelectQuery & " and vchcode in (select vchcode from tran1 where v1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") "
        SelectQuery = SelectQuery & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & ")   "
        If ReportFilters(2) = "ONE" Then
            SelectQuery = SelectQuery & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ")   "
        ElseIf ReportFilters(2) = "GROUP" Then
            ' The group list is joined directly before -1, so getMasterGroup1 must return either
            ' nothing or a list ending in a comma for the SQL to parse.
            SelectQuery = SelectQuery & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & getMasterGroup1(ReportFilters(3)) & "-1))    "
        ElseIf ReportFilters(2) = "SELECTED" Then
            ' TempSelectedMC is shared state that must already hold a comma-separated code list,
            ' or the IN clause is empty and the query fails.
            SelectQuery = SelectQuery & " and  mastercode2 in (" & TempSelectedMC & ")    "
        End If
        ' Ordering by srno within each voucher keeps a voucher's lines together and in entry
        ' order.
        SelectQuery = SelectQuery & " order by dated,vchno,vchcode,srno"

        rsTemp = New ADODB.Recordset
        rsTemp = QueryExecutor.RunSqlQueryReturn(SelectQuery, 1)
        ' The counter starts at 1, so with 200 records the first row sets the bar to 0.5 and the
        ' last sets it to 100.
        tmpRecordCnt = 1
        BillAmt = 0
        tmpPrice = 0
        PrevVchCode = -99999
        Do While rsTemp.EOF = False
            ' reportAbort is checked on every row so that outside code can stop the fill; leaving
            ' here skips the closing steps at the end.
            If reportAbort = True Then Exit Sub

            PrgressBar.Value = (tmpRecordCnt / rsTemp.RecordCount) * 100
            tmpRecordCnt = tmpRecordCnt + 1

            Descr(0) = ""
            Descr(1) = ""
            Descr(2) = ""
            Descr(3) = ""
            Descr(4) = ""
            Descr(5) = ""
            Descr(6) = ""
            Descr(7) = ""
            Descr(8) = ""
            Descr(9) = ""
            Descr(10) = ""

            i = 0
            tmpPrice = 0

            BillAmt = 0

            ' Any other value in filter 10 leaves BillAmt at 0, so every price and amount on the
            ' row shows 0.00.
            If ReportFilters(10) = "Item Basic Amount" Then
                BillAmt = rsTemp.Fields("v11").Value
            ElseIf ReportFilters(10) = "Item Cost Amount" Then
                BillAmt = rsTemp.Fields("v151").Value
            End If

            If Comp_CompanyDateType = PERIOD Then
                Descr(i) = PeriodFormat(rsTemp.Fields("dated").Value)
                i = i + 1
            Else
                Descr(i) = Format((rsTemp.Fields("dated").Value), "dd-MM-yyyy")
                i = i + 1
            End If

            Descr(i) = Trim(rsTemp.Fields("vchno").Value)
            i = i + 1

            Descr(i) = MasterData.Vchtype2ShortName(rsTemp.Fields("vchtype").Value)
            i = i + 1


            ' Quantities are shown with their sign flipped; a stored v145 of -5 displays as 5.00.
            If Not IsDBNull(rsTemp.Fields("v145").Value) Then Descr(i) = FormatNumber(rsTemp.Fields("v145").Value * -1, 2)
            ' A blank footer slot is seeded with 0 first; the total is kept as a formatted string
            ' and converted back to a number implicitly on each row.
            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = FormatNumber(Throw_Total_Footer(i) + rsTemp.Fields("v145").Value * -1, 2)

            i = i + 1

            If Not IsDBNull(rsTemp.Fields("MUnit").Value) Then Descr(i) = rsTemp.Fields("MUnit").Value
            i = i + 1

            If ReportFilters(7) = "Y" Then
                'Price
                tmpPrice = 0
                ' Price is the amount divided by the quantity, with the sign dropped: BillAmt 500
                ' with v145 -4 gives -125, which shows as 125.00. A zero quantity leaves the price
                ' at 0.
                If rsTemp.Fields("v145").Value <> 0 Then tmpPrice = BillAmt / (rsTemp.Fields("v145").Value)
                If tmpPrice < 0 Then tmpPrice = tmpPrice * (-1)
                Descr(i) = FormatNumber(tmpPrice, 2)
                i = i + 1
            End If

            'if altunit filter is been selected

            If ReportFilters(8) = "Y" Then
                ' The alt quantity follows the same pattern as the main quantity, and its total
                ' goes into the footer slot at this column's index.
                If Not IsDBNull(rsTemp.Fields("v146").Value) Then Descr(i) = FormatNumber(rsTemp.Fields("v146").Value * -1, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatNumber(Throw_Total_Footer(i) + rsTemp.Fields("v146").Value * -1, 2)
                i = i + 1

                If Not IsDBNull(rsTemp.Fields("AUnit").Value) Then Descr(i) = rsTemp.Fields("AUnit").Value
                i = i + 1

                If ReportFilters(7) = "Y" Then
                    'Price
                    tmpPrice = 0
                    If rsTemp.Fields("v146").Value <> 0 Then tmpPrice = BillAmt / (rsTemp.Fields("v146").Value)
                    If tmpPrice < 0 Then tmpPrice = tmpPrice * (-1)
                    Descr(i) = FormatNumber(tmpPrice, 2)
                    i = i + 1
                End If
            End If

            If ReportFilters(9) = "Y" Then
                ' The sub quantity follows the same pattern again; its index depends on whether
                ' the price and alt columns came before it.
                If Not IsDBNull(rsTemp.Fields("v147").Value) Then Descr(i) = FormatNumber(rsTemp.Fields("v147").Value * -1, 2)

                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatNumber(Throw_Total_Footer(i) + rsTemp.Fields("v147").Value * -1, 2)

                i = i + 1
                If Not IsDBNull(rsTemp.Fields("SUnit").Value) Then Descr(i) = rsTemp.Fields("SUnit").Value
                i = i + 1

                If ReportFilters(7) = "Y" Then
                    'Price
                    tmpPrice = 0
                    If rsTemp.Fields("v147").Value <> 0 Then tmpPrice = BillAmt / (rsTemp.Fields("v147").Value)
                    If tmpPrice < 0 Then tmpPrice = tmpPrice * (-1)
                    Descr(i) = FormatNumber(tmpPrice, 2)
                    i = i + 1
                End If
            End If

            ' Amount is always the last column when shown, and its footer slot sums BillAmt across
            ' all rows.
            If ReportFilters(7) = "Y" Then
                Descr(i) = FormatNumber(BillAmt, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatNumber(Throw_Total_Footer(i) + (BillAmt), 2)
                i = i + 1
            End If


            Descracc = New ListViewItem(Descr)
            ' The Tag holds vchcode, vchtype and seriescode, each followed by a semicolon, so
            ' splitting it on semicolons yields an empty fourth piece.
            Descracc.Tag = rsTemp.Fields("vchcode").Value & ";" & rsTemp.Fields("vchtype").Value & ";" & rsTemp.Fields("seriescode").Value & ";"
            MastList.Items.Add(Descracc)

            rsTemp.MoveNext()

        Loop

        ' reportAbort is left True after a full run, so it has to be reset before the next fill,
        ' or the loop exits on its first row.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
