' Fills a ListView with a report of open work-order vouchers. It sets up the columns, queries
' tran1 for voucher type 30 in series 1490 within the date range in ReportFilters, and adds one
' row per voucher in date and voucher-number order. Active vouchers get full rows, and each row's
' Tag carries the voucher identity and filters for a detail report. Cancelled vouchers appear only
' as Chocolate-colored "Cancelled" rows when filter 10 is "Y". The Bom quantity total builds up in
' Throw_Total_Footer. Setting ReportReload to True makes the next call return early while
' RefreshReport is checked.
Imports ADODB

Partial Public Class ReportTransactionList
    Public Sub loadWorkOrderListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim InvParameters As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const ConvertedDateType As String = CompanyDateTypeAD
        Dim rptLine As Long

        ' When the refresh box is checked and a report was already loaded, the method skips the
        ' requery. It only hides the progress bar and sets the shared flags, so the current list
        ' stays on screen.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If


        ' The String is assigned -1, so it holds "-1". That changes only when tag series groups
        ' are enabled and the master1 lookup returns a row.
        Dim tagseriesgroupCode As String = -1
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim RecTagGroup As Recordset = New Recordset
            RecTagGroup.CursorLocation = CursorLocationEnum.adUseClient
            Dim StTagGroup As String = "select top 1 p1 from master1 " & _
                " where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            RecTagGroup = QueryExecutor.RunSqlQueryReturn(StTagGroup, 1)
            If RecTagGroup.RecordCount > 0 Then
                tagseriesgroupCode = RecTagGroup.Fields("p1").Value
            End If
        End If
        ' Set here, before any rows are built, so the early-exit check at the top applies on the
        ' next call.
        ReportReload = True

        LableHading.Text = "List of Work Order Vouchers Open"
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        MastList.Columns.Add("Sr. No.", 50, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("W.O No", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item To Be Produce", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Process Bom", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Bom Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Bom Unit", 150, HorizontalAlignment.Left)
        ' The Party column exists only when filter 4 is "Y". The row code checks the same flag, so
        ' the cells stay aligned with the columns.
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Party", 250, HorizontalAlignment.Left)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        CreateColumns("WorkOrderListOpen", MastList)

        ' Only indices 0 to 19 are cleared for each row. Every cell that is written must therefore
        ' fall within that range, or values from the previous row would carry over.
        Dim Header_Array(300) As String
        Dim mCount As Long = 0
        Dim lDate As Long = 0


        Dim stQuery As String
        stQuery = "select SeriesCode ,dated,vchtype,vchcode,vchno,cancelled,(select name from master1 where code=tran1.v1) as party,"
        ' ReportFilters(3) and ReportFilters(2) are inserted as master1 column names. They choose
        ' which field is shown for the BOM and for the item it produces; the item is found through
        ' the BOM master's v1.
        stQuery = stQuery & "(select " & ReportFilters(3) & " from master1 where code=tran1.v35) as ProcessBom,v36,(select name from master1 where code=tran1.v37) as Unit,"
        stQuery = stQuery & "(select m." & ReportFilters(2) & " from master1 as m where m.code in (select v1 from master1 where code=tran1.v35)) as ItmToProduce"
        stQuery = stQuery & " from tran1 where vchtype=" & 30


        ' ReportFilters(0) and ReportFilters(1) are inclusive from and to dates.
        stQuery = stQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & " "
        stQuery = stQuery & " and seriescode = 1490  "

        stQuery = stQuery & "order by dated,vchno"

        Dim RsWork As Recordset
        Dim RsTransact1 As New Recordset
        Dim RsTransact2 As New Recordset
        Dim LineNo As Double = 0
        Dim mPrevvchtype As String = ""
        Dim MastListitem As ListViewItem
        Dim InvParameterSetting As ConfigurationInfo.udtInvParameterSetting

        RsWork = New Recordset
        RsWork = QueryExecutor.RunSqlQueryReturn(stQuery, 1)


        Call ClearLabelsField(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header uses the company's converted calendar when it is configured, and dd-MM-yyyy
        ' otherwise, matching how each row's date is formatted.
        If AppGlobals.Comp_CompanyDateType = ConvertedDateType Then
            Lbl_Header5.Text = "From : " & ConvertDate(CDate(ReportFilters(0))) & " To : " & ConvertDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' rptLine starts at 1 and is incremented after use, so the last record reaches 100. For
        ' example, 4 records give 25, 50, 75, 100. An empty recordset never enters the loop, so
        ' the division never sees zero.
        rptLine = 1
        Dim localCount As Integer = 1
        Do While RsWork.EOF = False
            ' Another part of the program can set the shared abort flag to stop the build. This
            ' exit returns at once, skipping the clean-up at the end of the method.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            PrgressBar.Value = rptLine / RsWork.RecordCount * 100
            rptLine = rptLine + 1
            Header_Array(0) = ""
            Header_Array(1) = ""
            Header_Array(2) = ""
            Header_Array(3) = ""
            Header_Array(4) = ""
            Header_Array(5) = ""
            Header_Array(6) = ""
            Header_Array(7) = ""
            Header_Array(8) = ""
            Header_Array(9) = ""
            Header_Array(10) = ""
            Header_Array(11) = ""
            Header_Array(12) = ""
            Header_Array(13) = ""
            Header_Array(14) = ""
            Header_Array(15) = ""
            Header_Array(16) = ""
            Header_Array(17) = ""
            Header_Array(18) = ""
            Header_Array(19) = ""


            ' A cancelled value of 0 marks an active voucher. LineNo walks the cells in the same
            ' order the columns were added.
            If RsWork.Fields("cancelled").Value = 0 Then
                LineNo = 0
                Header_Array(LineNo) = localCount
                LineNo = LineNo + 1
                If AppGlobals.Comp_CompanyDateType = ConvertedDateType Then
                    Header_Array(LineNo) = ConvertDate(CDate(RsWork.Fields("dated").Value))
                Else
                    Header_Array(LineNo) = Format(RsWork.Fields("dated").Value, "dd-MM-yyyy")
                End If
                LineNo = LineNo + 1
                Header_Array(LineNo) = Trim(RsWork.Fields("vchno").Value)
                LineNo = LineNo + 1
                If Not IsDBNull(RsWork.Fields("ItmToProduce").Value) Then Header_Array(LineNo) = RsWork.Fields("ItmToProduce").Value
                LineNo = LineNo + 1
                If Not IsDBNull(RsWork.Fields("ProcessBom").Value) Then Header_Array(LineNo) = RsWork.Fields("ProcessBom").Value
                LineNo = LineNo + 1
                ' The Location column is always left blank.
                Header_Array(LineNo) = ""
                LineNo = LineNo + 1
                Header_Array(LineNo) = FormatIndianNumbers(RsWork.Fields("v36").Value, InvParameters.QtyDecimal)
                ' The footer slot at the quantity index (6) is seeded with 0 when empty, and then
                ' v36 is added and rounded to 2 decimals. For example, "10.5" plus 2.25 gives
                ' 12.75. The cell itself is formatted with InvParameters.QtyDecimal instead.
                If Len(Trim(Throw_Total_Footer(LineNo))) = 0 Then
                    Throw_Total_Footer(LineNo) = 0
                End If
                Throw_Total_Footer(LineNo) = RoundNumbers(CDbl(Throw_Total_Footer(LineNo)) + CDbl(RsWork.Fields("v36").Value), 2)
                LineNo = LineNo + 1
                If Not IsDBNull(RsWork.Fields("Unit").Value) Then Header_Array(LineNo) = RsWork.Fields("Unit").Value
                LineNo = LineNo + 1
                If ReportFilters(4) = "Y" Then
                    If Not IsDBNull(RsWork.Fields("party").Value) Then Header_Array(LineNo) = RsWork.Fields("party").Value
                    LineNo = LineNo + 1
                End If

                MastListitem = New ListViewItem(Header_Array)
                ' The Tag is "WorkOrderListDetail;vchcode;SeriesCode;vchno;" followed by filters 2
                ' through 9, each ending in ";", for use by the detail view.
                MastListitem.Tag = "WorkOrderListDetail;" & RsWork.Fields("vchcode").Value & ";" & RsWork.Fields("SeriesCode").Value & ";" & Trim(RsWork.Fields("vchno").Value) & ";"
                MastListitem.Tag = MastListitem.Tag & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";"
                MastList.Items.Add(MastListitem)
                ' localCount advances only when a row is actually added, so the serial numbers
                ' have no gaps.
                localCount = localCount + 1
            Else
                ' Cancelled vouchers are shown only when filter 10 is "Y". Such a row uses up a
                ' serial number but has no Tag and adds nothing to the quantity total.
                If ReportFilters(10) = "Y" Then
                    Header_Array(0) = localCount
                    If AppGlobals.Comp_CompanyDateType = ConvertedDateType Then
                        Header_Array(1) = ConvertDate(CDate(RsWork.Fields("dated").Value))
                    Else
                        Header_Array(1) = Format(RsWork.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Header_Array(2) = Trim(RsWork.Fields("vchno").Value)
                    Header_Array(3) = "Cancelled"
                    Header_Array(4) = ""
                    Header_Array(5) = ""
                    Header_Array(6) = ""
                    Header_Array(7) = ""
                    Header_Array(8) = ""
                    Header_Array(9) = ""
                    Header_Array(10) = ""
                    Header_Array(11) = ""
                    Header_Array(12) = ""
                    Header_Array(13) = ""
                    Header_Array(14) = ""
                    Header_Array(15) = ""
                    Header_Array(16) = ""
                    Header_Array(17) = ""
                    Header_Array(18) = ""
                    Header_Array(19) = ""
                    MastListitem = New ListViewItem(Header_Array)
                    MastListitem.ForeColor = Color.Chocolate
                    MastList.Items.Add(MastListitem)
                    localCount = localCount + 1
                End If
            End If
            RsWork.MoveNext()
        Loop


        ' A completed build ends in the same state as the early exit: both shared flags are True
        ' and the progress bar is hidden. DoEvents lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
