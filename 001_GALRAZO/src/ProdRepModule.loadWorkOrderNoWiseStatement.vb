' Builds a work order history report for one voucher number into a ListView. It resets the list,
' adds columns according to Y/N flags in ReportFilters, and runs one SQL query over tran2 for
' voucher type 30. It then walks the recordset and adds one row per voucher line. Optional header
' columns and the per-row DetailList cells must be added in the same order under the same flags,
' or values land under the wrong headings. AppGlobals.reportAbort is checked on every row to stop
' early, and it is set True again once loading finishes.
Partial Public Class ProdRepModule


    Public Sub loadWorkOrderNoWiseStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                              ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                              ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcounter As Long

        ' When Refresh is checked and a load has already happened, the call only marks the report
        ' finished and hides the progress bar without rebuilding. Otherwise ReportReload is set,
        ' so the next call made with Refresh checked returns here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Work Order No. History"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call show_ReportHeadersAndFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Column order is Process, optional Work Area (filter 5), Type, Item, optional MC (6),
        ' Worker (7), Machine (8), Unit, Qty, Adj. Qty., Pending Qty. ColCounter in the row loop
        ' follows this exact sequence.
        MastList.Columns.Add("Process", 200, HorizontalAlignment.Left)

        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Work Area", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Item", 250, HorizontalAlignment.Left)
        If (ReportFilters(6)) = "Y" Then MastList.Columns.Add("MC", 200, HorizontalAlignment.Left)
        If (ReportFilters(7)) = "Y" Then MastList.Columns.Add("Worker", 200, HorizontalAlignment.Left)
        If (ReportFilters(8)) = "Y" Then MastList.Columns.Add("Machine", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Qty", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj. Qty.", 150, HorizontalAlignment.Right)

        MastList.Columns.Add("Pending Qty.", 150, HorizontalAlignment.Right)


        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' ReportFilters(2) selects the process scope. A value other than ALL, GROUP or ONE leaves
        ' this header untouched and adds no process condition to the query.
        If ReportFilters(2) = "ALL" Then
            Lbl_Header5.Text = "All Process"
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header5.Text = "Process GROUP : " & ReportFilters(3)
        ElseIf ReportFilters(2) = "ONE" Then
            Lbl_Header5.Text = "Process Name : " & ReportFilters(4)
        End If

        Call funcAddProgramRecord("WorkOrderNoWiseStatement", MastList)
        ' Each row clears only slots 0 to 15. The widest layout uses 12 cells, so stale values
        ' from the previous row never reach a displayed column.
        Dim DetailList(40) As String

        Dim lv_item As ListViewItem
        Dim Stquery As String = "  select  SeriesCode,dated,vchtype,vchcode,vchno,v13,v14,srno,Mastercode1,"

        Stquery = Stquery & " (select Parentgrp from master1 where code=tran2.Mastercode1) as ItmGrp,"
        Stquery = Stquery & " (select Name from master1 where code=tran2.Mastercode1) as Itmname,"
        Stquery = Stquery & " (select name from master1 where code=tran2.Mastercode2) as MCname,"
        Stquery = Stquery & " (select name from master1 where code=tran2.v4) as Uname,"
        Stquery = Stquery & " (select name from master1 where code=tran2.v25) as Workername,"
        Stquery = Stquery & " (select name from master1 where code=tran2.v26) as Machinename,"
        Stquery = Stquery & "  (select Name from master1 where code=tran2.v12) as Processname,"

        Stquery = Stquery & "  v1,"
        ' Each subquery first collects the refcodes of this voucher line, matched by vchcode, item
        ' serial, work area v13 and type v14, with blank t3. It then sums MainQty over every
        ' vchitemref row carrying those refcodes. PendingQty counts all methods, AdjQty only
        ' method 2 and AvlQty only method 1.
        Stquery = Stquery & "  (select sum(MainQty) from vchitemref as v where v.refcode in  (select refcode from vchitemref where vchcode=tran2.vchcode and itemsrno=tran2.srno and v5=tran2.v13 and v6=tran2.v14 and ltrim(t3)='')) as PendingQty,"
        Stquery = Stquery & "  (select sum(MainQty) from vchitemref as v where v.method=2 and v.refcode in  (select refcode from vchitemref where vchcode=tran2.vchcode and itemsrno=tran2.srno and v5=tran2.v13 and v6=tran2.v14 and ltrim(t3)='')) as AdjQty,"
        Stquery = Stquery & "  (select sum(MainQty) from vchitemref as v where v.method=1 and v.refcode in  (select refcode from vchitemref where vchcode=tran2.vchcode and itemsrno=tran2.srno and v5=tran2.v13 and v6=tran2.v14 and ltrim(t3)='')) as AvlQty"

        ' The voucher number is trimmed and its single quotes are doubled before it is placed in
        ' the literal. ltrim on vchno lets stored values with leading spaces still match.
        Stquery = Stquery & "  from tran2 where ltrim(vchno)='" & Replace(Trim(ReportFilters(1)), "'", "''") & "' and vchtype=30 "
        If ReportFilters(0) = "--All Series--" Then
            Stquery = Stquery & ""
        Else
            ' The series name is turned into its code for voucher type 30. "--All Series--" adds
            ' no series condition.
            Stquery = Stquery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 30) & "  "
        End If

        If ReportFilters(2) = "ALL" Then
            Stquery = Stquery & ""
        ElseIf ReportFilters(2) = "GROUP" Then
            ' GROUP keeps lines whose process (v12) has the named group (master type 207) as
            ' parent. ONE keeps lines of a single process code (master type 206).
            Stquery = Stquery & " and v12 in ( select code from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(3), 207, 0) & ")"
        ElseIf ReportFilters(2) = "ONE" Then
            Stquery = Stquery & " and v12=" & MasterData.MasterName2Code(ReportFilters(4), 206, 0) & ""
        End If

        Stquery = Stquery & " order by srno"
        Dim MyRsIT_IB As New ADODB.Recordset

        MyRsIT_IB = QueryExecutor.RunSqlQueryReturn(Stquery, 1)
        tmpcounter = 1
        Dim ColCounter As Integer = 0

        Do While Not MyRsIT_IB.EOF

            ' Aborting closes the recordset and returns at once. Rows added so far stay in the
            ' list and the progress bar stays visible.
            If AppGlobals.reportAbort = True Then

                MyRsIT_IB.Close()
                Exit Sub
            End If

            ' Percent done is row number over total rows. For example, row 1 of 3 gives 1/3*100 =
            ' 33.33, stored as 33 in the integer Value.
            PrgressBar.Value = (CInt(tmpcounter) / CInt(MyRsIT_IB.RecordCount)) * 100
            tmpcounter = tmpcounter + 1


            DetailList(0) = ""
            DetailList(1) = ""
            DetailList(2) = ""
            DetailList(3) = ""
            DetailList(4) = ""
            DetailList(5) = ""
            DetailList(6) = ""
            DetailList(7) = ""
            DetailList(8) = ""
            DetailList(9) = ""
            DetailList(10) = ""
            DetailList(11) = ""
            DetailList(12) = ""
            DetailList(13) = ""
            DetailList(14) = ""
            DetailList(15) = ""

            ColCounter = 0

            ' Headers 2 and 3 are rewritten on every row, so after the loop they show the date and
            ' voucher number of the last row read.
            If AppGlobals.Comp_CompanyDateType = GALRAZO.Comp_CompDateType_AD Then
                Lbl_Header2.Text = "Date : " & getDateForReport(MyRsIT_IB("dated").Value)
            Else
                Lbl_Header2.Text = "Date : " & Format(CDate(MyRsIT_IB("dated").Value), "dd-MM-yyyy")
            End If
            Lbl_Header3.Text = "Voucher No : " & Trim(MyRsIT_IB("vchno").Value) & ""

            If Not IsDBNull(MyRsIT_IB("Processname").Value) Then DetailList(ColCounter) = MyRsIT_IB("Processname").Value
            ColCounter = ColCounter + 1

            ' v13 codes 1 to 3 become work area labels. Any other value, or null, leaves the cell
            ' empty, but the counter still advances to keep later cells aligned.
            If (ReportFilters(5)) = "Y" Then
                If Not IsDBNull(MyRsIT_IB("v13").Value) Then
                    If MyRsIT_IB("v13").Value = 1 Then DetailList(ColCounter) = "In-House"
                    If MyRsIT_IB("v13").Value = 2 Then DetailList(ColCounter) = "OS Job Work"
                    If MyRsIT_IB("v13").Value = 3 Then DetailList(ColCounter) = "Open Area"
                End If
                ColCounter = ColCounter + 1
            End If

            ' The Type column always exists, so its counter step sits outside any filter check.
            ' v14 codes 1 to 4 map to labels and anything else stays blank.
            If Not IsDBNull(MyRsIT_IB("v14").Value) Then
                If MyRsIT_IB("v14").Value = 1 Then DetailList(ColCounter) = "Output Goods"
                If MyRsIT_IB("v14").Value = 2 Then DetailList(ColCounter) = "Input Goods"
                If MyRsIT_IB("v14").Value = 3 Then DetailList(ColCounter) = "Issued"
                If MyRsIT_IB("v14").Value = 4 Then DetailList(ColCounter) = "Received"
            End If
            ColCounter = ColCounter + 1

            If Not IsDBNull(MyRsIT_IB("Itmname").Value) Then DetailList(ColCounter) = MyRsIT_IB("Itmname").Value
            ColCounter = ColCounter + 1
            If (ReportFilters(6)) = "Y" Then
                If Not IsDBNull(MyRsIT_IB("MCname").Value) Then DetailList(ColCounter) = MyRsIT_IB("MCname").Value
                ColCounter = ColCounter + 1
            End If
            If (ReportFilters(7)) = "Y" Then
                If Not IsDBNull(MyRsIT_IB("Workername").Value) Then DetailList(ColCounter) = MyRsIT_IB("Workername").Value
                ColCounter = ColCounter + 1
            End If
            If (ReportFilters(8)) = "Y" Then
                If Not IsDBNull(MyRsIT_IB("Machinename").Value) Then DetailList(ColCounter) = MyRsIT_IB("Machinename").Value
                ColCounter = ColCounter + 1
            End If
            If Not IsDBNull(MyRsIT_IB("Uname").Value) Then DetailList(ColCounter) = MyRsIT_IB("Uname").Value
            ColCounter = ColCounter + 1
            ' Qty is rounded to 2 places, while Adj. Qty. and Pending Qty. use the inventory
            ' quantity decimals.
            If Not IsDBNull(MyRsIT_IB("v1").Value) Then DetailList(ColCounter) = roundToString(CDbl(MyRsIT_IB("v1").Value), 2)

            ColCounter = ColCounter + 1
            ' AdjQty is shown with its sign flipped. For example, a summed -5 displays as 5.
            If Not IsDBNull(MyRsIT_IB("AdjQty").Value) Then DetailList(ColCounter) = curformat(MyRsIT_IB("AdjQty").Value * -1, InventorySettings.QtyDecimal)
            ColCounter = ColCounter + 1
            If Not IsDBNull(MyRsIT_IB("PendingQty").Value) Then DetailList(ColCounter) = curformat(MyRsIT_IB("PendingQty").Value, InventorySettings.QtyDecimal)
            ColCounter = ColCounter + 1
            lv_item = New ListViewItem(DetailList)
            ' A row turns red when its pending quantity is zero or below. A null PendingQty keeps
            ' the default colour.
            If Not IsDBNull(MyRsIT_IB("PendingQty").Value) Then
                If MyRsIT_IB("PendingQty").Value <= 0 Then
                    lv_item.ForeColor = Color.Red
                End If
            End If
            ' The Tag holds a semicolon-separated key: the literal
            ' "WorkOrderNoWiseStatementDetail", then vchcode, srno, v13 and v14, ending with a
            ' semicolon.
            lv_item.Tag = "WorkOrderNoWiseStatementDetail" & ";" & MyRsIT_IB("vchcode").Value & ";" & MyRsIT_IB("srno").Value & ";" & MyRsIT_IB("v13").Value & ";" & MyRsIT_IB("v14").Value & ";"

            MastList.Items.Add(lv_item)
            MyRsIT_IB.MoveNext()
        Loop
        MyRsIT_IB.Close()
        ' A completed load leaves the same flags and hidden progress bar as the early-return path
        ' at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
