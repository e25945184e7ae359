' Fills a ListView with the QC status of production vouchers (voucher type 6) dated within the
' report's date range, one row per tran2 line, and sets the report's header labels. It first
' checks the refresh and reload flags to decide whether to run at all. It then runs a count query
' and a detail query through QueryExecutor and walks the detail recordset row by row, updating
' PrgressBar and checking AppGlobals.reportAbort on each row. ReportFilters is read by position: 0
' the series label, 1 and 2 the date range, 3 the master1 column shown as item name, and 5 a Y/N
' approval switch.
Imports ADODB

Partial Public Class ReportTransactionList

    Public Sub LoadQCProductionList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim General As GALRAZO.MasterService = AppGlobals.MasterData
        Dim CompanySettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Const CompanyDateTypeNone As String = CompanyDateTypeAD
        Dim tmpcnt As Long
        Dim D1 As Double, D2 As Double, D3 As Double
        Dim StrArr(200) As String
        Dim NoOfEntries As Long
        Dim NoOfVch As Long

        Dim Str As String, j As Long
        Dim rs As Recordset
        Dim ListItm As ListViewItem
        Dim Qry As String
        Dim SeriesGrpCode As String = -1
        Dim Str_Mst As String

        ' When RefreshReport is checked and ReportReload is already true, the call only sets the
        ' shared flags and hides the bar. ReportReload is set true further down, so a first call
        ' with it false still builds the report.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' SeriesGrpCode stays -1 unless master1 holds a type-51 row whose code equals
        ' TagSeriesGroup, in which case it takes that row's p1.
        If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then

            rs = New Recordset
            rs.CursorLocation = CursorLocationEnum.adUseClient

            Qry = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySettings.GeneralDetails.TagSeriesGroup & " "
            rs = QueryExecutor.RunSqlQueryReturn(Qry, 1)
            If rs.RecordCount > 0 Then SeriesGrpCode = rs.Fields("p1").Value
        End If

        ReportReload = True

        LableHading.Text = "List of Production for QC"
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' D1 holds the previous row's vchcode. Starting it at this large value makes the first row
        ' differ from it, so that row prints its voucher header.
        D1 = "99999999999.99"
        D2 = "99999999999.99"
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        getLvWidths("QCProductionList", MastList)


        NoOfEntries = 0
        NoOfVch = 0
        Str = ""

        ' Counts distinct vouchers: those with type-1 tran2 lines in the date range, plus
        ' cancelled tran1 vouchers in the same range. UNION ALL keeps duplicates, so a cancelled
        ' voucher that also has such lines is counted twice.
        Str = " select count(vchcode) as entryno "
        Str = Str & "from(select vchcode from tran2 where trantype=" & 1 & " " & " and vchtype=" & 6 & " "
        ' With filter 5 set to "N", only vouchers whose tran1 row has v40 <> 0 or approvalstatus =
        ' 0 are kept. The same test is repeated in each query below.
        If ReportFilters.Item(5) = "N" Then
            Str = Str & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 6 & " )  "
        End If
        Str = Str & " and dated >= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(2)), 0, False) & " "
        Str = Str & "  group by vchcode "

        Str = Str & " union all "
        Str = Str & " select vchcode from tran1 where vchtype=" & 6 & " and cancelled<>0"
        If ReportFilters.Item(5) = "N" Then
            Str = Str & " and (v40 <> 0 or approvalstatus=0) "
        End If

        Str = Str & " and dated >= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(2)), 0, False) & " "
        Str = Str & "  group by vchcode ) as v  "

        If rs IsNot Nothing AndAlso rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
        rs = New Recordset
        rs = QueryExecutor.RunSqlQueryReturn(Str, 1)
        If rs.RecordCount > 0 Then
            NoOfEntries = rs.Fields("entryno").Value
        End If

        ' Each subselect adds one value per tran2 line. qcEnable is the series' b87 flag, and
        ' penDone is non-null once any VchQCItems row exists for the voucher.
        Str = " select SeriesCode ,dated ,vchcode , vchno ,v80,srno "
        Str = Str & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"

        Str = Str & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"

        ' The text of ReportFilters(3) is pasted into the SQL as the master1 column to read, so it
        ' must name a real column.
        Str = Str & " ,(select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as partyName"
        Str = Str & ",(select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus   , "
        Str = Str & " (select name from master1 where code in (tran2.mastercode2)) as MC"

        Str = Str & " from tran2 "
        Str = Str & " where trantype=" & 1 & " "
        Str = Str & " and vchtype=" & 6 & " "
        If ReportFilters.Item(5) = "N" Then
            Str = Str & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 6 & " )  "
        End If
        Str = Str & " and dated >= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlFormatter.FromDateFormat4SQL(CDate(ReportFilters.Item(2)), 0, False) & " "
        ' Sorting by date, then vchno, then vchcode keeps all lines of one voucher next to each
        ' other, which the D1 comparison in the loop relies on.
        Str = Str & "  order by dated,vchno,vchcode "
        If rs IsNot Nothing AndAlso rs.State = ObjectStateEnum.adStateOpen Then rs.Close()
        rs = New Recordset
        rs = QueryExecutor.RunSqlQueryReturn(Str, 1)

        Str_Mst = ""
        Call PleaseWait(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' The labels and row dates use Date2Str only when the company date type equals
        ' CompanyDateTypeAD. Otherwise they are formatted as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNone Then
            Lbl_Header5.Text = "From : " & Date2Str(ReportFilters.Item(1)) & " To : " & Date2Str(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        tmpcnt = 1
        While rs.EOF = False
            ' The loop also stops if reportAbort is already true when the method starts, so the
            ' caller must clear it first or the list stays empty.
            If AppGlobals.reportAbort = True Then
                rs.Close()
                Exit Sub
            End If
            ' tmpcnt is counted before it is incremented. With 50 rows, the first row shows 2% and
            ' the last shows 100%.
            PrgressBar.Value = CInt(CDbl(tmpcnt) / CDbl(rs.RecordCount) * 100)
            tmpcnt = tmpcnt + 1
            StrArr(0) = ""
            StrArr(1) = ""
            StrArr(2) = ""
            StrArr(3) = ""
            StrArr(4) = ""
            StrArr(5) = ""
            StrArr(6) = ""
            StrArr(7) = ""
            StrArr(8) = ""
            StrArr(9) = ""
            StrArr(10) = ""
            D3 = 0

            ' Only the first line of each voucher shows date, series and number. Later lines with
            ' the same vchcode leave those cells blank.
            If D1 <> rs.Fields("vchcode").Value Then
                NoOfVch = NoOfVch + 1
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeNone Then
                    StrArr(0) = Date2Str(rs.Fields("dated").Value)
                Else
                    StrArr(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                StrArr(1) = General.MasterCode2Name(rs.Fields("SeriesCode").Value)
                StrArr(2) = Trim(rs.Fields("vchno").Value)
            Else
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
            End If
            ' Lines with srno below 1000 are labelled as generated material, and the rest as
            ' consumed.
            If rs.Fields("srno").Value < 1000 Then StrArr(3) = "Generated MC" Else StrArr(3) = "Consumed MC"

            ' D3 walks the columns: index 4 is Item Name, 5 is Location (the mastercode2 name),
            ' and 6 is Status.
            D3 = 4
            If Not IsDBNull(rs.Fields("partyName").Value) Then StrArr(D3) = rs.Fields("partyName").Value 'item name

            j = D3 'marks index pos
            D3 = D3 + 1
            D1 = rs.Fields("vchcode").Value

            If Not IsDBNull(rs.Fields("MC").Value) Then StrArr(D3) = rs.Fields("MC").Value
            D3 = D3 + 1


            ' Series with b87 = 0 need no QC. Otherwise the status is Done if any VchQCItems row
            ' exists for the voucher, and Pending if none does.
            If rs.Fields("qcEnable").Value = 0 Then
                StrArr(D3) = "Not Required"

            ElseIf rs.Fields("qcEnable").Value <> 0 Then
                If Not IsDBNull(rs.Fields("penDone").Value) Then
                    StrArr(D3) = "Done"
                Else
                    StrArr(D3) = "Pending"
                End If

            End If

            ' The item is built from the whole 201-slot array, so it carries far more subitems
            ' than the seven columns that show.
            ListItm = New ListViewItem(StrArr)
            ' The Tag packs "vchcode;seriescode;6;qcEnable;" so handlers can recover the voucher
            ' without re-querying.
            ListItm.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & 6 & ";" & rs.Fields("qcEnable").Value & ";"
            ' With filter 5 set to "Y", lines of vouchers whose tran1 v40 is 0 are drawn in
            ' maroon.
            If ReportFilters.Item(5) = "Y" And rs.Fields("approvalstatus").Value = 0 Then
                ListItm.ForeColor = Color.Maroon

            End If
            MastList.Items.Add(ListItm)

            rs.MoveNext()
        End While
        rs.Close()

        ' Setting both flags true on completion matches the early-exit path at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
