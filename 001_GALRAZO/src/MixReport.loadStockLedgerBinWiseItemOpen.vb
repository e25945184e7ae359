' Builds the bin-wise stock ledger for a single item in a ListView, as a partial member of
' MixReport. The method reads its filters from positional entries in ReportFilters and adds
' quantity and value columns to suit them. It then queries MasterBinItem in date order and walks
' the rows, keeping running quantity and value balances. Per-column totals go into
' Throw_Total_Footer, and the opening balance goes into a header label. A second call with the
' refresh box ticked aborts the run through the shared AppGlobals flags and the cleanup label.
Imports System.Data.SQLite
Imports System.Windows.Forms

Partial Public Class MixReport

    ''' <summary>
    ''' Filter slots used here: 0 and 1 are the from and to dates, 2 is the item name, 3 is the bin
    ''' scope, 4 and 5 are the group and bin names, 7, 8 and 9 switch the main, alt and sub quantity
    ''' columns, and 10 switches the amount and value columns.
    ''' </summary>
    Public Sub loadStockLedgerBinWiseItemOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowIndex As Integer
        ' The first call sets ReportReload so that a later call with the refresh box ticked takes
        ' this branch and only stops the report. That branch jumps to 1000 before tmpRS1 is
        ' assigned, which is why the cleanup line tests for Nothing.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo 1000
        Else
            ReportReload = True
        End If
        ' The row buffer is reused for every record. At most 13 cells are filled: 4 fixed columns,
        ' up to 6 quantity columns, Amount, Balance and Value.
        Dim tmpitem(0 To 16) As String
        Dim tmpArr As ListViewItem
        Dim tmpSQL1 As String
        Dim tmpRS1 As ADODB.Recordset
        Dim Close As Double, Close_value As Double
        Dim AmountCol As Integer, OPBAL As Double, OPVAL As Double
        Dim FirstRecord1 As Integer, FirstRecord2 As Integer
        Dim FirstRecord3 As Integer, Unit As Object
        Dim RunningTotalQty As Double, RunningTotalAmt As Double

        LableHading.Text = "Item Ledger Bin Wise Report"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        'Fill Coulmn Heaidng in List View
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchNo", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bin No", 100, HorizontalAlignment.Left)

        ' The In columns come before the Out columns. This order, with Amount, Balance and Value
        ' after them, must match the order in which the loop fills cells through AmountCol, or the
        ' values land under the wrong headings.
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Main Qty In", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Alt Qty In", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Sub Qty In", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Main Qty Out", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(8) = "Y" Then
            MastList.Columns.Add("Alt Qty Out", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("Sub Qty Out", 150, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        'Fill Header in Internal Grid

        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header text depends on the bin scope in filter 3. The SQL filter further down tests
        ' its own set of scope values for this slot.
        If ReportFilters.Item(3) = "ALL" Then
            Lbl_Header2.Text = "All Bin"
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header2.Text = "Bin Group : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(3) = "ONE" Then
            Lbl_Header2.Text = "Bin Name : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Bin"
        End If

        Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(2)
        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header4.Text = "Date From : " & FormatAltDate(CDate(ReportFilters.Item(0))) & " To : " & FormatAltDate(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        ' Saved column settings are applied after all columns exist, so the setting must match the
        ' dynamic column set for these filters.
        LoadColumnSettings("StockLedgerBinWiseItemOpen", MastList)
        Dim Cmd As String
        ' Voucher type 39 is left out of the ledger only when the job-work transfer-quantity
        ' option is off.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            Cmd = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            Cmd = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        ' Each row brings its unit name through a two-step master1 lookup, its series from tran1,
        ' and the bin name. The signed quantities V1, V2 and V3 and the value v6 drive the In/Out
        ' split below.
        tmpSQL1 = "select dated, VchNo, VchType ,vchcode, MasterCode2,mastercode, (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=MasterBinItem.MasterCode)) as unit,"
        tmpSQL1 += "(select seriescode from tran1 where vchcode=MasterBinItem.vchcode) as series,"
        tmpSQL1 += " (select Name from master1 where code=MasterBinItem.MasterCode2) as Bname , V1, V2,V3,v4,v6 "
        tmpSQL1 += " from MasterBinItem"
        ' The upper date bound is exclusive unless the to date, as text, equals the financial-year
        ' start in dd-MM-yyyy form. In that case the bound is inclusive, so rows dated on that day
        ' are kept.
        If ReportFilters.Item(1) <> Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
            tmpSQL1 = tmpSQL1 & " where " & Cmd & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
            tmpSQL1 = tmpSQL1 & " and dated >=" & FormatedDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated < " & FormatedDate(CDate(ReportFilters.Item(1)), 0, False) & ""
        Else
            tmpSQL1 = tmpSQL1 & " where " & Cmd & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
            tmpSQL1 = tmpSQL1 & " and dated >=" & FormatedDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters.Item(1)), 0, False) & ""
        End If

        ' The item filter always applies. Filter 3 adds a mastercode1 or mastercode2 restriction
        ' only for the values "Under MC" and "ONE".
        tmpSQL1 = tmpSQL1 & " and mastercode = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & " "
        If ReportFilters.Item(3) = "ALL" Then
            tmpSQL1 = tmpSQL1 & ""
        ElseIf ReportFilters.Item(3) = "Under MC" Then
            tmpSQL1 = tmpSQL1 & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(4)), 11, 0) & " "
        ElseIf ReportFilters.Item(3) = "ONE" Then
            tmpSQL1 = tmpSQL1 & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(5)), 130, 0) & " "
        End If
        ' Running balances depend on this ordering, so the query must stay sorted by date and then
        ' voucher.
        tmpSQL1 &= " order by dated,VchCode,VchNo "
        tmpRS1 = New ADODB.Recordset
        tmpRS1 = QueryExecutor.RunSqlQueryReturn(tmpSQL1, 1)
        ' The index starts at 1 and is used before it is incremented. With 50 records, the first
        ' row sets the bar to 2 and the last to 100.
        ReportRowIndex = 1
        OPBAL = 0
        OPVAL = 0
        FirstRecord1 = 1
        FirstRecord2 = 1
        FirstRecord3 = 1


        While tmpRS1.EOF = False
            ' Each record checks the shared abort flag, so setting AppGlobals.reportAbort
            ' elsewhere stops the fill and goes to the cleanup.
            If AppGlobals.reportAbort = True Then GoTo 1000
            PrgressBar.Value = (ReportRowIndex / tmpRS1.RecordCount) * 100
            ReportRowIndex = ReportRowIndex + 1

            tmpitem(0) = "" : tmpitem(1) = "" : tmpitem(2) = "" : tmpitem(3) = "" : tmpitem(4) = "" : tmpitem(5) = ""
            tmpitem(6) = "" : tmpitem(7) = "" : tmpitem(8) = "" : tmpitem(9) = "" : tmpitem(10) = "" : tmpitem(11) = ""
            tmpitem(12) = "" : tmpitem(13) = "" : tmpitem(14) = "" : tmpitem(15) = ""

            AmountCol = 4
            ' VchType 0 marks the opening row. Its quantity, value and unit feed the opening
            ' header after the loop.
            If tmpRS1.Fields("VchType").Value = 0 Then
                OPBAL = RoundDec(tmpRS1.Fields("V1").Value, 2)
                If IsDBNull(tmpRS1.Fields("unit").Value) = False Then
                    Unit = tmpRS1.Fields("unit").Value
                End If
                OPVAL = RoundDec(tmpRS1.Fields("v6").Value, 2)
            End If
            ''Find Quantity
            If FirstRecord1 = 1 Then
                Close = CDbl(tmpRS1.Fields("V1").Value)
                RunningTotalQty = Close
                FirstRecord1 = 2
            Else
                Close = RunningTotalQty + tmpRS1.Fields("V1").Value
                RunningTotalQty = Close
            End If


            ''Find Amount
            If FirstRecord2 = 1 Then
                Close_value = CDbl(tmpRS1.Fields("v6").Value)
                RunningTotalAmt = Close_value
                FirstRecord2 = 2
            Else
                Close_value = RunningTotalAmt + tmpRS1.Fields("v6").Value
                RunningTotalAmt = Close_value
            End If

            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                tmpitem(0) = FormatAltDate(CDate(tmpRS1.Fields("dated").Value))
            Else
                tmpitem(0) = Trim(Format(tmpRS1.Fields("dated").Value, "dd-MM-yyyy"))
            End If
            tmpitem(1) = Trim(tmpRS1.Fields("VchNo").Value)
            If tmpRS1.Fields("VchType").Value = 0 Then
                tmpitem(2) = "Opn"
            Else
                tmpitem(2) = MasterData.Vchtype2ShortName(CLng(tmpRS1.Fields("VchType").Value))
            End If

            tmpitem(3) = tmpRS1.Fields("Bname").Value

            ' AmountCol starts at 4 and advances once for every enabled column, whether or not the
            ' cell is filled. This keeps each footer total at the same index as its ListView
            ' column. Blank footer slots are set to 0 before adding.
            If ReportFilters.Item(7) = "Y" Then
                If tmpRS1.Fields("V1").Value > 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V1").Value), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If

            If ReportFilters.Item(8) = "Y" Then
                If tmpRS1.Fields("V2").Value > 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V2").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V2").Value), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If

            If ReportFilters.Item(9) = "Y" Then
                If tmpRS1.Fields("V3").Value > 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V3").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V3").Value), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If

            ' Negative quantities are shown positive in the Out columns. For example, a V1 of -3
            ' shows 3 under Main Qty Out and adds 3 to that column's total.
            If ReportFilters.Item(7) = "Y" Then
                If tmpRS1.Fields("V1").Value < 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V1").Value * -1), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If
            If ReportFilters.Item(8) = "Y" Then
                If tmpRS1.Fields("V2").Value < 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V2").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V2").Value * -1), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If
            If ReportFilters.Item(9) = "Y" Then
                If tmpRS1.Fields("V3").Value < 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("V3").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("V3").Value * -1), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = ""
                    AmountCol = AmountCol + 1
                End If
            End If

            ' The Amount column shows the size of v6 whatever its sign, and both branches add that
            ' size to the total. For example, v6 values of 200 and -150 show 200 and 150 and total
            ' 350.
            If ReportFilters.Item(10) = "Y" Then
                If tmpRS1.Fields("v6").Value > 0 Then
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("v6").Value, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("v6").Value), 2)
                    AmountCol = AmountCol + 1
                Else
                    tmpitem(AmountCol) = RoundDec(tmpRS1.Fields("v6").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(AmountCol))) = 0 Then Throw_Total_Footer(AmountCol) = CStr(0)
                    Throw_Total_Footer(AmountCol) = RoundDec(CDbl(Throw_Total_Footer(AmountCol)) + CDbl(tmpRS1.Fields("v6").Value * -1), 2)
                    AmountCol = AmountCol + 1
                End If
            End If

            ' Balance shows the running quantity after this row, so it is always filled even when
            ' the In and Out cells are blank.
            tmpitem(AmountCol) = RoundDec(Close, 2)
            AmountCol = AmountCol + 1

            If ReportFilters.Item(10) = "Y" Then
                tmpitem(AmountCol) = RoundDec(Close_value, 2)
                AmountCol = AmountCol + 1
            End If

            ' The opening row is not listed, but its quantities and value have already gone into
            ' the running balances and footer totals. The Tag holds "vchcode;VchType;series;" for
            ' later use with the row.
            If tmpRS1.Fields("VchType").Value <> 0 Then
                tmpArr = New ListViewItem(tmpitem)
                tmpArr.Tag = tmpRS1.Fields("vchcode").Value & ";" & tmpRS1.Fields("VchType").Value & ";" & tmpRS1.Fields("series").Value & ";"
                MastList.Items.Add(tmpArr)
            End If

            tmpRS1.MoveNext()
        End While

        ' Unit is taken only from an opening row with a non-null unit. Without one, the brackets
        ' are empty.
        If ReportFilters.Item(10) = "Y" Then
            Lbl_Header5.Text = "Opn. Qty. : " & RoundDec(OPBAL, 2) & "(" & Unit & ") , Opn.Amt. : " & OPVAL
        Else
            Lbl_Header5.Text = "Opn. Qty. : " & RoundDec(OPBAL, 2) & "(" & Unit & ")"
        End If

1000:
        ' Every path ends here, including normal completion, an abort inside the loop, and the
        ' early exit. The recordset is closed only if it exists and is open. The shared flags are
        ' then set and the progress bar is hidden.
        If tmpRS1 IsNot Nothing AndAlso (tmpRS1.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then tmpRS1.Close()
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
