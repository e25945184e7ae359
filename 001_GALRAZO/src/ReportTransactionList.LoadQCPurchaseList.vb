' Fills a ListView with purchase vouchers (voucher type 2) in a chosen series and date range,
' showing for each voucher whether quality checking is not required, done or pending, optionally
' with one row per item line. LoadQCPurchaseList reads its options by position from ReportFilters
' and builds one SQL query against either the line table tran2 or the voucher table tran1. It runs
' that query through QueryExecutor and walks the recordset once, building rows and a running
' quantity total in Throw_Total_Footer. It coordinates with its caller through the AppGlobals
' flags tmpentercnt and reportAbort and through the ByRef ReportReload flag.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 is a series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 3 and 4 are the master1 columns used for party and item names, 5 = "Y"
    ''' adds the material centre column, 6 = "Y" switches to item-wise rows, and 8 chooses between
    ''' the approval filter ("N") and colouring ("Y").
    ''' </summary>
    Public Sub LoadQCPurchaseList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim CompanyData As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim CompanyOptions As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const Comp_CompanyDateType_English As String = CompanyDateTypeAD
        Dim ProcRecordCnt As Long

        ' When the refresh box is ticked and a load has already happened, the method only raises
        ' the finish flags and hides the progress bar, so the existing list stays as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Starts as "-1", so if the tag series lookup finds no row the filter below becomes
        ' "seriescode in (-1)"; otherwise the stored p1 value is pasted unchanged inside the in
        ' (...) list.
        Dim TagSeriesGroup As String = -1
        Dim tmpQuery As String
        If CompanyData.GeneralDetails.EnableTagSeriesGroup Then
            Dim tmpReportRecordset As New ADODB.Recordset
            tmpReportRecordset.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            tmpQuery = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyData.GeneralDetails.TagSeriesGroup & " "
            tmpReportRecordset = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
            If tmpReportRecordset.RecordCount > 0 Then TagSeriesGroup = tmpReportRecordset.Fields("p1").Value

        End If

        ' Set before loading, so the next call with RefreshReport ticked takes the early exit
        ' above.
        ReportReload = True
        Dim Prevdated As Double
        Dim MastListITem As ListViewItem
        Dim ItemDetailQuery As String
        Dim ItemDetailRecordset As ADODB.Recordset
        Dim TmpMaxColCnt As Double
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        LableHading.Text = "List of Purchase for QC"

        ' Despite its name this holds the previous row's vchcode; the large start value differs
        ' from any real code, so the first row always prints its voucher details.
        Prevdated = "99999999999.99"

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Column order here must match the order in which TmpString is filled in the loop, because
        ' each row is built positionally.
        If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        EnumRegisteryValue("QCPurcList", MastList)
        ' Only slots 0 to 9 are cleared per row, which covers the at most nine columns added
        ' above.
        Dim TmpString(90) As String

        ' Item-wise mode reads one row per tran2 line (trantype=1) and pulls voucher-level values
        ' such as approval status and party through subqueries on tran1.
        If ReportFilters.Item(6) = "Y" Then
            ItemDetailQuery = " select SeriesCode,dated,vchtype,vchcode,vchno,srno, " & _
                                    "(select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
            ItemDetailQuery += ",(select " & QuoteColumnName(ReportFilters.Item(3)) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname"
            ItemDetailQuery += ",mastercode1,(select " & QuoteColumnName(ReportFilters.Item(4)) & " from master1 where code=tran2.mastercode1) as iname"
            ItemDetailQuery += ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            ItemDetailQuery += ",v4,(select name from master1 where code=tran2.v4) as Unit"
            ItemDetailQuery += ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            ItemDetailQuery += ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"
            ItemDetailQuery += ",v145  from tran2 where vchtype=" & 2 & " and trantype=1"
            ' With filter 8 = "N", vouchers are limited to those whose tran1 row matches the
            ' v40/approvalstatus condition; with "Y" all are kept and unapproved ones are coloured
            ' later.
            If ReportFilters.Item(8) = "N" Then ItemDetailQuery = ItemDetailQuery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 2 & " ) "

            If ReportFilters.Item(0) = "--All Series--" Then
                ' A named series is converted to its code; "--All Series--" only narrows to the
                ' tag series group when that option is enabled, and otherwise adds no series
                ' filter.
                If CompanyData.GeneralDetails.EnableTagSeriesGroup Then ItemDetailQuery = ItemDetailQuery & " and seriescode in (" & TagSeriesGroup & ") "
            Else
                ItemDetailQuery = ItemDetailQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
            End If
            ' Both date bounds are inclusive and go through DateSetting to match how dated is
            ' stored.
            ItemDetailQuery = ItemDetailQuery & " and dated >= " & DateSetting(CDate(ReportFilters.Item(1)), 0, False) & _
                                                "  and dated <= " & DateSetting(CDate(ReportFilters.Item(2)), 0, False) & " "

            ' Lines of one voucher share dated, vchno and vchcode, so this order keeps them
            ' adjacent, which the previous-vchcode test in the loop depends on.
            ItemDetailQuery = ItemDetailQuery & " order by dated,vchno,vchcode"
        Else
            ' Voucher-wise mode reads tran1 directly, and here mcname comes from the voucher's v2
            ' field using the same name column as the party.
            ItemDetailQuery = " select SeriesCode,dated,vchtype,vchcode,vchno , v40 as approvalstatus"
            ItemDetailQuery += ",(select " & QuoteColumnName(ReportFilters.Item(3)) & " from master1 where code =tran1.v1) as pname"
            ItemDetailQuery += ",(select " & QuoteColumnName(ReportFilters.Item(3)) & " from master1 where code =tran1.v2) as mcname"
            ItemDetailQuery += ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            ItemDetailQuery += ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"
            ItemDetailQuery += " from tran1 where vchtype=" & 2 & " "
            If ReportFilters.Item(8) = "N" Then ItemDetailQuery += " and (v40 <> 0 or approvalstatus=0) "
            If ReportFilters.Item(0) = "--All Series--" Then
                If CompanyData.GeneralDetails.EnableTagSeriesGroup Then ItemDetailQuery = ItemDetailQuery & " and seriescode in (" & TagSeriesGroup & ") "
            Else
                ItemDetailQuery = ItemDetailQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
            End If
            ItemDetailQuery = ItemDetailQuery & " and dated >= " & DateSetting(CDate(ReportFilters.Item(1)), 0, False) & _
                                                "  and dated <= " & DateSetting(CDate(ReportFilters.Item(2)), 0, False) & " "

            ItemDetailQuery = ItemDetailQuery & " order by dated,vchno,vchcode"
        End If


        ItemDetailRecordset = New ADODB.Recordset
        ItemDetailRecordset = QueryExecutor.RunSqlQueryReturn(ItemDetailQuery, 1)
        ' PrintReportHeader fills the header and footer labels first; Lbl_Header4 and Lbl_Header5
        ' are then overwritten with the series and period.
        Call PrintReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_English Then
            Lbl_Header5.Text = "From : " & BuildDate(CDate(ReportFilters.Item(1))) & " To : " & BuildDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        ProcRecordCnt = 1
        Do While Not ItemDetailRecordset.EOF
            If AppGlobals.reportAbort Then Exit Sub
            ' ProcRecordCnt starts at 1, so with 4 records the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (ProcRecordCnt / ItemDetailRecordset.RecordCount) * 100
            ProcRecordCnt = ProcRecordCnt + 1
            TmpString(0) = ""
            TmpString(1) = ""
            TmpString(2) = ""
            TmpString(3) = ""
            TmpString(4) = ""
            TmpString(5) = ""
            TmpString(6) = ""
            TmpString(7) = ""
            TmpString(8) = ""
            TmpString(9) = ""
            TmpMaxColCnt = 0
            ' First row of a voucher: date, series name, voucher number, party and optionally
            ' material centre are shown; later lines of the same voucher get blanks in those
            ' columns instead.
            If Prevdated <> ItemDetailRecordset.Fields("vchcode").Value Then
                If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_English Then
                    TmpString(TmpMaxColCnt) = BuildDate(CDate(ItemDetailRecordset.Fields("dated").Value))
                Else
                    TmpString(TmpMaxColCnt) = Format(ItemDetailRecordset.Fields("dated").Value, "dd-MM-yyyy")
                End If

                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = MasterData.MasterCode2Name(ItemDetailRecordset.Fields("SeriesCode").Value)
                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = Trim(ItemDetailRecordset.Fields("vchno").Value)
                TmpMaxColCnt = TmpMaxColCnt + 1

                If Not IsDBNull(ItemDetailRecordset.Fields("pname").Value) Then
                    TmpString(TmpMaxColCnt) = ItemDetailRecordset.Fields("pname").Value
                    TmpMaxColCnt = TmpMaxColCnt + 1
                Else
                    TmpString(TmpMaxColCnt) = ""
                    TmpMaxColCnt = TmpMaxColCnt + 1
                End If

                If ReportFilters.Item(5) = "Y" Then
                    If Not IsDBNull(ItemDetailRecordset.Fields("mcname").Value) Then TmpString(TmpMaxColCnt) = ItemDetailRecordset.Fields("mcname").Value
                    TmpMaxColCnt = TmpMaxColCnt + 1
                End If
            Else
                TmpString(TmpMaxColCnt) = ""
                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = ""
                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = ""
                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = ""
                TmpMaxColCnt = TmpMaxColCnt + 1
                If ReportFilters.Item(5) = "Y" Then
                    TmpString(TmpMaxColCnt) = " "
                    TmpMaxColCnt = TmpMaxColCnt + 1
                End If
            End If
            If ReportFilters.Item(6) = "Y" Then
                TmpString(TmpMaxColCnt) = ItemDetailRecordset.Fields("iname").Value
                TmpMaxColCnt = TmpMaxColCnt + 1
                ' The quantity's column index doubles as its slot in Throw_Total_Footer; with the
                ' material centre shown, Qty is column 6, so v145 values 2.5 and 3 leave
                ' Throw_Total_Footer(6) = "5.5".
                TmpString(TmpMaxColCnt) = CStr(FormatIndianNumbers(ItemDetailRecordset.Fields("v145").Value, CompanyOptions.QtyDecimal))
                ' An empty slot is seeded with 0 so CDbl does not fail on the first addition.
                If VB.Len(Trim(Throw_Total_Footer(TmpMaxColCnt))) = 0 Then
                    Throw_Total_Footer(TmpMaxColCnt) = CStr(0)
                End If
                Throw_Total_Footer(TmpMaxColCnt) = CStr(MathRoundLocal(CDbl(Throw_Total_Footer(TmpMaxColCnt)) + CDbl(ItemDetailRecordset.Fields("v145").Value), 2))
                TmpMaxColCnt = TmpMaxColCnt + 1
                TmpString(TmpMaxColCnt) = ItemDetailRecordset.Fields("Unit").Value
                TmpMaxColCnt = TmpMaxColCnt + 1
            End If
            ' Status is written only on a voucher's first row: qcEnable = 0 gives "Not Required";
            ' otherwise any VchQCItems row for the voucher gives "Done", and none gives "Pending".
            If Prevdated <> ItemDetailRecordset.Fields("vchcode").Value Then
                If ItemDetailRecordset.Fields("qcEnable").Value = 0 Then
                    TmpString(TmpMaxColCnt) = "Not Required"

                ElseIf ItemDetailRecordset.Fields("qcEnable").Value <> 0 Then
                    If Not IsDBNull(ItemDetailRecordset.Fields("penDone").Value) Then
                        TmpString(TmpMaxColCnt) = "Done"
                    Else
                        TmpString(TmpMaxColCnt) = "Pending"
                    End If
                End If
                TmpMaxColCnt = TmpMaxColCnt + 1
            End If
            ' Remembered after the status test, since both tests on this row must compare against
            ' the previous row's voucher.
            Prevdated = CDbl(ItemDetailRecordset.Fields("vchcode").Value)
            MastListITem = New ListViewItem(TmpString)

            ' The tag packs voucher code, series code, voucher type 2 and the QC flag, separated
            ' and ended by semicolons, for whatever later reads the selected row.
            MastListITem.Tag = ItemDetailRecordset.Fields("Vchcode").Value & ";" & ItemDetailRecordset.Fields("SeriesCode").Value & ";" & 2 & ";" & ItemDetailRecordset.Fields("qcEnable").Value & ";"
            ' Only when all vouchers are listed (filter 8 = "Y") are those with approval status 0
            ' shown in maroon.
            If ReportFilters.Item(8) = "Y" And ItemDetailRecordset.Fields("approvalstatus").Value = 0 Then
                MastListITem.ForeColor = Drawing.Color.Maroon
            End If
            MastList.Items.Add(MastListITem)
            ItemDetailRecordset.MoveNext()
        Loop

        ' The same finish steps as the early exit: raise both flags, hide the bar and let the UI
        ' repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
