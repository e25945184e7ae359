' Builds the "Weighing Bridge In Statement" in a ListView from weighbridge reference records that
' match a party, a reference code and an inclusive date range. Two queries run in turn. The first
' adds type-43 entries and puts their quantity in the Net Qty column. The second appends the other
' entries and puts their quantity in the Adj. Qty column. Each column's running total is kept in
' the shared footer array, and the module flags tmpentercnt and reportAbort are set on every exit.
Imports ADODB
Partial Public Class AdvInvRepModule

    Public Sub loadWeighBridgeInlist_OnEnter(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim count As Long
        ' A refresh request on a report that is already loaded skips the rebuild and only runs the
        ' closing steps at extractInList. Otherwise ReportReload is set to True, so the next call
        ' made with RefreshReport checked takes this early exit.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
            GoTo extractInList
        Else
            ReportReload = True
        End If

        LableHading.Text = "Weighing Bridge In Statement"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        SetHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The header's date range follows the company date setting, using the same two formats
        ' that the rows use below.
        If Comp_CompanyDateType = ENGLISH Then
            Lbl_Header5.Text = "From : " & Convert_AC_Date(ReportFilters(0)) & " To : " & Convert_AC_Date(ReportFilters(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' The order in which these columns are added sets the Tmprow indexes below: 0 date, 1
        ' number, 2 type, 3 party, 4 item, 5 net quantity, 6 adjusted quantity, 7 unit.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Detail", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Net Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj. Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)


        SortListview("WeighBridgeInlist_OnEnter", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim Tmprow(20) As String
        Dim LstItem As ListViewItem
        Dim SqlStr As String
        Dim ColCnt As Double
        Dim oRs As ADODB.Recordset

        ColCnt = 0
        ' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the party
        ' code, 3 is the reference code. Both date bounds are inclusive, and rows come back in
        ' date order.
        SqlStr = "            select dated,vchno,vchtype,vchcode, partycode, refcode "
        SqlStr = SqlStr & " , (select name from master1 as m where m.code=VchWeighBridgeRef.Partycode) as party_name "
        SqlStr = SqlStr & " , (select name from master1 as m where m.code=VchWeighBridgeRef.itemcode) as item_name "
        SqlStr = SqlStr & " , (select v1 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode ) as netqty "
        SqlStr = SqlStr & " , (select name from master1 where code in(select v4 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode )) as unit "
        SqlStr = SqlStr & " , (select seriescode from tran1 as t where t.vchcode=VchWeighBridgeRef.vchcode) as seriescode "
        SqlStr = SqlStr & "   from VchWeighBridgeRef where  method=1 and vchtype= " & 43 & " and partycode = " & Val(ReportFilters(2)) & " and refcode= " & Val(ReportFilters(3))
        SqlStr = SqlStr & "   and dated >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  "
        SqlStr = SqlStr & "   order by dated "
        oRs = New ADODB.Recordset
        oRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

        count = 1
        ' Each row is checked against reportAbort, so setting that flag elsewhere stops the fill.
        ' The rows already added stay in the list.
        Do While Not oRs.EOF
            If reportAbort Then GoTo extractInList

            ' Clearing the slots stops a NULL field from carrying the previous row's value into
            ' this row.
            Tmprow(0) = "" : Tmprow(1) = "" : Tmprow(2) = "" : Tmprow(3) = "" : Tmprow(4) = "" : Tmprow(5) = "" : Tmprow(6) = "" : Tmprow(7) = "" : Tmprow(8) = "" : Tmprow(9) = "" : Tmprow(10) = ""

            ColCnt = 0
            If Comp_CompanyDateType = ENGLISH Then
                Tmprow(ColCnt) = Convert_AC_Date(oRs.Fields("dated").Value)
            Else
                Tmprow(ColCnt) = Format(oRs.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ColCnt += 1 '1
            Tmprow(ColCnt) = Trim(oRs.Fields("vchno").Value)
            ColCnt += 1 '2
            If Not IsDBNull(oRs.Fields("vchtype").Value) Then Tmprow(ColCnt) = Vchtype2ShortName(oRs.Fields("vchtype").Value)
            ColCnt += 1 '3
            If Not IsDBNull(oRs.Fields("party_name").Value) Then Tmprow(ColCnt) = oRs.Fields("party_name").Value
            ColCnt += 1 '4
            If Not IsDBNull(oRs.Fields("item_name").Value) Then Tmprow(ColCnt) = oRs.Fields("item_name").Value
            ColCnt += 1 '5
            ' Only column 5 gets a quantity for these rows, so their totals build up in
            ' Throw_Total_Footer(5).
            If Not IsDBNull(oRs.Fields("netqty").Value) Then Tmprow(ColCnt) = ValueFormattedForReports(oRs.Fields("netqty").Value, VouchersCalc.QtyDecimal)
            ' A blank footer cell is seeded with 0 so that the CDbl below can parse it.
            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                Throw_Total_Footer(ColCnt) = 0
            End If
            ' The total is rounded to 2 places after each addition. For example, a blank cell plus
            ' "12.500" gives 12.5, and then adding "3.25" gives 15.75.
            If Len(Trim(Tmprow(ColCnt))) > 0 Then Throw_Total_Footer(ColCnt) = Rounding(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(Tmprow(ColCnt)), 2)

            ColCnt += 1 '6
            ' Adj. Qty stays empty for these rows, which keeps the two quantity sources in
            ' separate columns.
            Tmprow(ColCnt) = ""
            ColCnt += 1 '7
            If Not IsDBNull(oRs.Fields("unit").Value) Then Tmprow(ColCnt) = oRs.Fields("unit").Value
            ColCnt += 1 '8

            LstItem = New ListViewItem(Tmprow)
            ' The tag holds voucher code, voucher type and series code, each followed by a
            ' semicolon, for example "1024;43;7;".
            LstItem.Tag = oRs.Fields("Vchcode").Value & ";" & oRs.Fields("vchtype").Value & ";" & oRs.Fields("SeriesCode").Value & ";"

            MastList.Items.Add(LstItem)
            oRs.MoveNext()
        Loop

        'append weighbridge module entries
        SqlStr = "            select dated,vchno,vchtype,vchcode, partycode, refcode "
        SqlStr = SqlStr & " , (select name from master1 as m where m.code=VchWeighBridgeRef.Partycode) as party_name "
        SqlStr = SqlStr & vbTab & ", (select name from master1 as m where m.code=VchWeighBridgeRef.itemcode) as item_name "
        SqlStr = SqlStr & " , (select v1 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode and trantype =1 ) as qty "
        SqlStr = SqlStr & " , (select name from master1 where code in(select v4 from tran2 as t where t.vchcode=VchWeighBridgeRef.vchcode and trantype =1)) as unit "
        SqlStr = SqlStr & " , (select seriescode from tran1 as t where t.vchcode=VchWeighBridgeRef.vchcode) as seriescode "
        SqlStr = SqlStr & "   from VchWeighBridgeRef where method=2 and not vchtype= " & 43 & " and partycode = " & Val(ReportFilters(2)) & " and refcode= " & Val(ReportFilters(3))
        SqlStr = SqlStr & "   and dated >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  "
        SqlStr = SqlStr & "   order by dated "
        oRs = New ADODB.Recordset
        oRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        ' These rows are appended after every row from the first query, so the whole list is not
        ' in date order.
        Do While Not oRs.EOF
            ' Exit Do reaches the same closing steps as the first loop's GoTo, because
            ' extractInList directly follows this loop.
            If reportAbort Then Exit Do
            Tmprow(0) = "" : Tmprow(1) = "" : Tmprow(2) = "" : Tmprow(3) = "" : Tmprow(4) = "" : Tmprow(5) = "" : Tmprow(6) = "" : Tmprow(7) = "" : Tmprow(8) = "" : Tmprow(9) = "" : Tmprow(10) = ""

            ColCnt = 0
            If Comp_CompanyDateType = ENGLISH Then
                If Not IsDBNull(oRs.Fields("dated").Value) Then Tmprow(ColCnt) = Convert_AC_Date(oRs.Fields("dated").Value)
            Else
                ' Unlike the first loop, a NULL date leaves the cell blank and is not passed to
                ' the formatter.
                If Not IsDBNull(oRs.Fields("dated").Value) Then Tmprow(ColCnt) = Format(oRs.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ColCnt += 1 '1
            If Not IsDBNull(oRs.Fields("vchno").Value) Then Tmprow(ColCnt) = Trim(oRs.Fields("vchno").Value)
            ColCnt += 1 '2
            If Not IsDBNull(oRs.Fields("vchtype").Value) Then Tmprow(ColCnt) = Vchtype2ShortName(oRs.Fields("vchtype").Value)
            ColCnt += 1 '3
            If Not IsDBNull(oRs.Fields("party_name").Value) Then Tmprow(ColCnt) = oRs.Fields("party_name").Value
            ColCnt += 1 '4
            If Not IsDBNull(oRs.Fields("item_name").Value) Then Tmprow(ColCnt) = oRs.Fields("item_name").Value
            ColCnt += 1 '5
            ' Net Qty is left blank here, and the quantity goes to column 6 instead.
            Tmprow(ColCnt) = ""
            ColCnt += 1 '6
            If Not IsDBNull(oRs.Fields("qty").Value) Then Tmprow(ColCnt) = ValueFormattedForReports(oRs.Fields("qty").Value, VouchersCalc.QtyDecimal)
            ' The same seed-then-add rule as column 5 builds the Adj. Qty total in
            ' Throw_Total_Footer(6).
            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
            If Len(Trim(Tmprow(ColCnt))) > 0 Then Throw_Total_Footer(ColCnt) = Rounding(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(Tmprow(ColCnt)), 2)

            ColCnt += 1 '7
            If Not IsDBNull(oRs.Fields("unit").Value) Then Tmprow(ColCnt) = oRs.Fields("unit").Value
            ColCnt += 1 '8

            LstItem = New ListViewItem(Tmprow)
            LstItem.Tag = oRs.Fields("Vchcode").Value & ";" & oRs.Fields("vchtype").Value & ";" & oRs.Fields("SeriesCode").Value & ";"

            MastList.Items.Add(LstItem)
            oRs.MoveNext()
        Loop

' A completed build, an abort and the refresh shortcut all end here.
extractInList:
        ' Both flags are set to True on every exit, and the progress bar is hidden. DoEvents then
        ' lets the form repaint before control returns.
        tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub



End Class
