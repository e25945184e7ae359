' Builds the Packing Register report in a ListView from packing vouchers (vchtype 35) in a date
' range, with columns chosen by the caller's filter flags. The method resets the list and headers,
' adds the fixed columns, adds up to twenty optional-field columns, builds one SQL query with one
' subquery per enabled optional field, and then walks the recordset to add one row per item line.
' Column order, query fields and the row array are all driven by the same flags (ReportFilters(2)
' to (4) and the OFC_Op flags), so they must stay in step. Footer totals for quantity and amount
' build up in Throw_Total_Footer at each column's index. AppGlobals.reportAbort stops the row loop
' and is set True on every exit.
Imports ADODB
Imports GALRAZO.GlobVariables
Partial Public Class MixReport
    ''' <summary>
    ''' Every parameter is ByRef. The caller sees ReportReload set True once a build starts, and
    ''' sees the column totals left in Throw_Total_Footer. ReportFilters is read by position: 0 and
    ''' 1 are the from and to dates, 2 and 3 are "Y" flags for the party and item columns, 4 is a
    ''' "Y" flag for optional-field columns, 5 switches approval handling, and 6 is a series name or
    ''' "--All Series--".
    ''' </summary>
    Public Sub LoadPackingRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Dates are shown through utf_Date only when the company date type equals this value. Any
        ' other type is shown as dd-MM-yyyy.
        Const DTTYPE_GREGORIAN As String = CompanyDateTypeAD
        Dim CurrVchSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim tmpCnt As Long
        Dim conc_master1 As String, conc_master2 As String
        ' OFC_OpN means optional field N is in the report. The flag adds a list column, adds the
        ' opfN subquery to the SQL and fills a row cell, so all three stay aligned.
        Dim OFC_Op1 As Boolean, OFC_Op2 As Boolean, OFC_Op3 As Boolean, OFC_Op4 As Boolean, OFC_Op5 As Boolean, OFC_Op6 As Boolean, OFC_Op7 As Boolean, OFC_Op8 As Boolean
        Dim OFC_Op9 As Boolean, OFC_Op10 As Boolean, OFC_Op11 As Boolean, OFC_Op12 As Boolean, OFC_Op13 As Boolean, OFC_Op14 As Boolean, OFC_Op15 As Boolean, OFC_Op16 As Boolean, OFC_Op17 As Boolean
        Dim OFC_Op18 As Boolean, OFC_Op19 As Boolean, OFC_Op20 As Boolean
        ' OptHeadN is the column caption for optional field N. It is only set when OFC_OpN is
        ' True.
        Dim OptHead1 As String, OptHead2 As String, OptHead3 As String, OptHead4 As String, OptHead5 As String, OptHead6 As String, OptHead7 As String, OptHead8 As String, OptHead9 As String, OptHead10 As String
        Dim OptHead11 As String, OptHead12 As String, OptHead13 As String, OptHead14 As String, OptHead15 As String, OptHead16 As String, OptHead17 As String, OptHead18 As String, OptHead19 As String, OptHead20 As String
        ' SRCount is the running cell index into rowVal for the current row. It also indexes the
        ' matching slot in Throw_Total_Footer.
        Dim SRCount As Double
        Dim FilterStr As String

        ' When refresh is ticked and a report was already loaded, nothing is rebuilt. The call
        ' only raises the abort and enter flags and hides the progress bar, the same as the common
        ' tail below.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marking the report as loaded here means the next call with refresh ticked takes the
            ' abort-only branch above.
            ReportReload = True
            LableHading.Text = "Packing Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' ReportHeaders receives the footer array before any totals are added. The totals
            ' below start from whatever it leaves in each slot.
            ReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            FilterStr = ""
            ' The branch filter becomes an extra "and seriescode in (...)" clause. "ONE" and
            ' "GROUP" differ only in the Boolean passed to ConvertBranchGroup2BranchSelection. Any
            ' other ReportBranchGroup value, or a branch of "ALL", adds no clause, so every series
            ' is included.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    FilterStr = FilterStr & " and seriescode in (" & ConvertBranchGroup2BranchSelection(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    FilterStr = FilterStr & " and seriescode in (" & ConvertBranchGroup2BranchSelection(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
            SRCount = 0
            ' Columns are added in the exact order in which rowVal is filled later: Date, Vch No.,
            ' optional Party, optional Item, Qty., Amt., Status, then the enabled optional fields.
            ' Changing one order without the other shifts every later cell.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Center)
            If ReportFilters(2) = "Y" Then
                MastList.Columns.Add("Party Name", 120, HorizontalAlignment.Left)
            End If
            If ReportFilters(3) = "Y" Then
                MastList.Columns.Add("Item Name", 120, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Status", 120, HorizontalAlignment.Left)
            ' Optional-field columns appear only when ReportFilters(4) is "Y". Otherwise every OFC
            ' flag stays False, so no opf subqueries or cells are produced.
            If ReportFilters(4) = "Y" Then
                ' With all series selected there is no single series configuration to read
                ' captions from. All twenty fields are enabled with generic headings "Op1" to
                ' "Op20".
                If ReportFilters(6) = "--All Series--" Then
                    OFC_Op1 = True
                    OFC_Op2 = True
                    OFC_Op3 = True
                    OFC_Op4 = True
                    OFC_Op5 = True
                    OFC_Op6 = True
                    OFC_Op7 = True
                    OFC_Op8 = True
                    OFC_Op9 = True
                    OFC_Op10 = True
                    OFC_Op11 = True
                    OFC_Op12 = True
                    OFC_Op13 = True
                    OFC_Op14 = True
                    OFC_Op15 = True
                    OFC_Op16 = True
                    OFC_Op17 = True
                    OFC_Op18 = True
                    OFC_Op19 = True
                    OFC_Op20 = True
                    OptHead1 = "Op1"
                    OptHead2 = "Op2"
                    OptHead3 = "Op3"
                    OptHead4 = "Op4"
                    OptHead5 = "Op5"
                    OptHead6 = "Op6"
                    OptHead7 = "Op7"
                    OptHead8 = "Op8"
                    OptHead9 = "Op9"
                    OptHead10 = "Op10"
                    OptHead11 = "Op11"
                    OptHead12 = "Op12"
                    OptHead13 = "Op13"
                    OptHead14 = "Op14"
                    OptHead15 = "Op15"
                    OptHead16 = "Op16"
                    OptHead17 = "Op17"
                    OptHead18 = "Op18"
                    OptHead19 = "Op19"
                    OptHead20 = "Op20"
                Else
                    ' For one named series, the name is turned into a series code through
                    ' MasterData, and that series' voucher configuration is loaded. Its OptFld
                    ' count decides how many optional fields are shown.
                    CurrVchSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(6)), 9), "OptionalWindow", 0)
                    ' OptFld = N enables fields 1 through N. For example, OptFld = 3 sets OFC_Op1
                    ' to OFC_Op3. Any value outside 1 to 20, including 0, matches no branch and
                    ' leaves all flags False, so no optional columns appear.
                    If CurrVchSeriesConfig.OptFld = 1 Then
                        OFC_Op1 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 2 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 3 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 4 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 5 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 6 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 7 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 8 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 9 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 10 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 11 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 12 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 13 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 14 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 15 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 16 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                        OFC_Op16 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 17 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                        OFC_Op16 = True
                        OFC_Op17 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 18 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                        OFC_Op16 = True
                        OFC_Op17 = True
                        OFC_Op18 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 19 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                        OFC_Op16 = True
                        OFC_Op17 = True
                        OFC_Op18 = True
                        OFC_Op19 = True
                    ElseIf CurrVchSeriesConfig.OptFld = 20 Then
                        OFC_Op1 = True
                        OFC_Op2 = True
                        OFC_Op3 = True
                        OFC_Op4 = True
                        OFC_Op5 = True
                        OFC_Op6 = True
                        OFC_Op7 = True
                        OFC_Op8 = True
                        OFC_Op9 = True
                        OFC_Op10 = True
                        OFC_Op11 = True
                        OFC_Op12 = True
                        OFC_Op13 = True
                        OFC_Op14 = True
                        OFC_Op15 = True
                        OFC_Op16 = True
                        OFC_Op17 = True
                        OFC_Op18 = True
                        OFC_Op19 = True
                        OFC_Op20 = True
                    End If
                    ' Captions come from the series configuration's zero-based
                    ' udtMasterOptionalFld array: field N uses element N-1. With OptFld = 3,
                    ' elements 0, 1 and 2 are read and no others are touched.
                    If OFC_Op1 = True Then OptHead1 = CurrVchSeriesConfig.udtMasterOptionalFld(0).Caption
                    If OFC_Op2 = True Then OptHead2 = CurrVchSeriesConfig.udtMasterOptionalFld(1).Caption
                    If OFC_Op3 = True Then OptHead3 = CurrVchSeriesConfig.udtMasterOptionalFld(2).Caption
                    If OFC_Op4 = True Then OptHead4 = CurrVchSeriesConfig.udtMasterOptionalFld(3).Caption
                    If OFC_Op5 = True Then OptHead5 = CurrVchSeriesConfig.udtMasterOptionalFld(4).Caption
                    If OFC_Op6 = True Then OptHead6 = CurrVchSeriesConfig.udtMasterOptionalFld(5).Caption
                    If OFC_Op7 = True Then OptHead7 = CurrVchSeriesConfig.udtMasterOptionalFld(6).Caption
                    If OFC_Op8 = True Then OptHead8 = CurrVchSeriesConfig.udtMasterOptionalFld(7).Caption
                    If OFC_Op9 = True Then OptHead9 = CurrVchSeriesConfig.udtMasterOptionalFld(8).Caption
                    If OFC_Op10 = True Then OptHead10 = CurrVchSeriesConfig.udtMasterOptionalFld(9).Caption
                    If OFC_Op11 = True Then OptHead11 = CurrVchSeriesConfig.udtMasterOptionalFld(10).Caption
                    If OFC_Op12 = True Then OptHead12 = CurrVchSeriesConfig.udtMasterOptionalFld(11).Caption
                    If OFC_Op13 = True Then OptHead13 = CurrVchSeriesConfig.udtMasterOptionalFld(12).Caption
                    If OFC_Op14 = True Then OptHead14 = CurrVchSeriesConfig.udtMasterOptionalFld(13).Caption
                    If OFC_Op15 = True Then OptHead15 = CurrVchSeriesConfig.udtMasterOptionalFld(14).Caption
                    If OFC_Op16 = True Then OptHead16 = CurrVchSeriesConfig.udtMasterOptionalFld(15).Caption
                    If OFC_Op17 = True Then OptHead17 = CurrVchSeriesConfig.udtMasterOptionalFld(16).Caption
                    If OFC_Op18 = True Then OptHead18 = CurrVchSeriesConfig.udtMasterOptionalFld(17).Caption
                    If OFC_Op19 = True Then OptHead19 = CurrVchSeriesConfig.udtMasterOptionalFld(18).Caption
                    If OFC_Op20 = True Then OptHead20 = CurrVchSeriesConfig.udtMasterOptionalFld(19).Caption
                End If
                ' Each enabled field gets a 100-wide left-aligned column after Status, in
                ' ascending field order, to match the order of the opfN cells in each row.
                If OFC_Op1 = True Then MastList.Columns.Add(OptHead1, 100, HorizontalAlignment.Left)
                If OFC_Op2 = True Then MastList.Columns.Add(OptHead2, 100, HorizontalAlignment.Left)
                If OFC_Op3 = True Then MastList.Columns.Add(OptHead3, 100, HorizontalAlignment.Left)
                If OFC_Op4 = True Then MastList.Columns.Add(OptHead4, 100, HorizontalAlignment.Left)
                If OFC_Op5 = True Then MastList.Columns.Add(OptHead5, 100, HorizontalAlignment.Left)
                If OFC_Op6 = True Then MastList.Columns.Add(OptHead6, 100, HorizontalAlignment.Left)
                If OFC_Op7 = True Then MastList.Columns.Add(OptHead7, 100, HorizontalAlignment.Left)
                If OFC_Op8 = True Then MastList.Columns.Add(OptHead8, 100, HorizontalAlignment.Left)
                If OFC_Op9 = True Then MastList.Columns.Add(OptHead9, 100, HorizontalAlignment.Left)
                If OFC_Op10 = True Then MastList.Columns.Add(OptHead10, 100, HorizontalAlignment.Left)
                If OFC_Op11 = True Then MastList.Columns.Add(OptHead11, 100, HorizontalAlignment.Left)
                If OFC_Op12 = True Then MastList.Columns.Add(OptHead12, 100, HorizontalAlignment.Left)
                If OFC_Op13 = True Then MastList.Columns.Add(OptHead13, 100, HorizontalAlignment.Left)
                If OFC_Op14 = True Then MastList.Columns.Add(OptHead14, 100, HorizontalAlignment.Left)
                If OFC_Op15 = True Then MastList.Columns.Add(OptHead15, 100, HorizontalAlignment.Left)
                If OFC_Op16 = True Then MastList.Columns.Add(OptHead16, 100, HorizontalAlignment.Left)
                If OFC_Op17 = True Then MastList.Columns.Add(OptHead17, 100, HorizontalAlignment.Left)
                If OFC_Op18 = True Then MastList.Columns.Add(OptHead18, 100, HorizontalAlignment.Left)
                If OFC_Op19 = True Then MastList.Columns.Add(OptHead19, 100, HorizontalAlignment.Left)
                If OFC_Op20 = True Then MastList.Columns.Add(OptHead20, 100, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' loadlistview gets the list only after its full column set is in place and before any
            ' rows are added.
            loadlistview("PackingRegister", MastList)
            Dim rsTmp As Recordset
            ' 27 slots fit the widest possible row: Date and Vch No. (2), Party and Item (2),
            ' Qty., Amt. and Status (3), and twenty optional fields (20).
            Dim rowVal(0 To 26) As String
            Dim ItmRow As ListViewItem
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The query returns one row per tran2 line. The correlated subqueries pull
            ' voucher-level data from tran1 (approval value v40, party via v1, pack status, linked
            ' external voucher) and names from master1 for the item and unit.
            conc_master1 = "select Dated,vchcode,vchtype,seriescode,vchno,"
            conc_master1 = conc_master1 & "(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval,"
            conc_master1 = conc_master1 & "(select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as PartyName,"
            conc_master1 = conc_master1 & "(select name from master1 where master1.code=tran2.mastercode1) as ItemName,v1 as quantity,"
            conc_master1 = conc_master1 & "(select name from master1 where master1.code=tran2.v4) as main_unit,"
            conc_master1 = conc_master1 & "(select vchno from tran1 where vchcode in (select ExternalVchCode from tran1 as t where t.vchcode=tran2.vchcode )) as vchno,"
            conc_master1 = conc_master1 & "(select vchtype from tran1 where vchcode in(select ExternalVchCode from tran1 as t where t.vchcode=tran2.vchcode)) as vchtype1,"
            conc_master1 = conc_master1 & "(select packstatus from tran1 where vchcode=tran2.vchcode) as packstatus,"
            ' amt is a voucher-level figure: the sum of v19 over the same voucher's tran2 rows
            ' with trantype 8 and vchtype 35. Every item line of a voucher therefore carries the
            ' same amt value.
            conc_master1 = conc_master1 & " (select sum(v19) from tran2 as t where  t.vchcode=tran2.vchcode and trantype=8 and vchtype=35 ) as amt,"
            conc_master1 = conc_master1 & "T24 as Packing_number,t25 as marka "

            ' An opfN subquery is added only when OFC_OpN is True. The loop reads Fields("opfN")
            ' under the same flag, so a field is never read unless it was selected.
            If OFC_Op1 = True Then
                conc_master1 = conc_master1 & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
            End If
            If OFC_Op2 = True Then
                conc_master1 = conc_master1 & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
            End If
            If OFC_Op3 = True Then
                conc_master1 = conc_master1 & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
            End If
            If OFC_Op4 = True Then
                conc_master1 = conc_master1 & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
            End If
            If OFC_Op5 = True Then
                conc_master1 = conc_master1 & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
            End If
            If OFC_Op6 = True Then
                conc_master1 = conc_master1 & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
            End If
            If OFC_Op7 = True Then
                conc_master1 = conc_master1 & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
            End If
            If OFC_Op8 = True Then
                conc_master1 = conc_master1 & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
            End If
            If OFC_Op9 = True Then
                conc_master1 = conc_master1 & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
            End If
            If OFC_Op10 = True Then
                conc_master1 = conc_master1 & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
            End If
            If OFC_Op11 = True Then
                conc_master1 = conc_master1 & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
            End If
            If OFC_Op12 = True Then
                conc_master1 = conc_master1 & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
            End If
            If OFC_Op13 = True Then
                conc_master1 = conc_master1 & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
            End If
            If OFC_Op14 = True Then
                conc_master1 = conc_master1 & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
            End If
            If OFC_Op15 = True Then
                conc_master1 = conc_master1 & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
            End If
            If OFC_Op16 = True Then
                conc_master1 = conc_master1 & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
            End If
            If OFC_Op17 = True Then
                conc_master1 = conc_master1 & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
            End If
            If OFC_Op18 = True Then
                conc_master1 = conc_master1 & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
            End If
            If OFC_Op19 = True Then
                conc_master1 = conc_master1 & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
            End If
            If OFC_Op20 = True Then
                conc_master1 = conc_master1 & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
            End If
            ' Only tran2 rows with trantype 1 or 1001 on packing vouchers (vchtype 35) are listed.
            conc_master1 = conc_master1 & " from tran2 where trantype in (1,1001)  and vchtype=35"

            ' Unless ReportFilters(5) is "Y", only vouchers whose tran1.v40 is non-zero are
            ' included. When it is "Y", all vouchers are fetched and the v40 = 0 ones are coloured
            ' in the loop instead.
            If ReportFilters(5) <> "Y" Then
                conc_master1 = conc_master1 & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
            End If
            ' Both date bounds are inclusive, and the branch filter built above is appended after
            ' them. Sorting by dated gives chronological rows.
            conc_master1 = conc_master1 & " and dated >= " & SqlDateString(CDate(ReportFilters(0)), 0, False) & _
                "  and dated <= " & SqlDateString(CDate(ReportFilters(1)), 0, False) & FilterStr
            conc_master1 = conc_master1 & " order by dated"
            rsTmp = New Recordset
            rsTmp = AppGlobals.QueryExecutor.RunSqlQueryReturn(conc_master1, 1)
            ' The header shows the requested range, not the dates actually found, so an empty
            ' result still shows the range.
            If AppGlobals.Comp_CompanyDateType = DTTYPE_GREGORIAN Then
                Lbl_Header5.Text = "From : " & utf_Date(ReportFilters(0)) & " To : " & utf_Date(ReportFilters(1))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' tmpCnt starts at 1 and is bumped before each row is built. With 50 records, the
            ' first row sets the bar to 2 and the last to 100.
            tmpCnt = 1
            ' Rows are added only while reportAbort is False. This method sets reportAbort True on
            ' every exit, so it must be False on entry for any row to be listed.
            While Not rsTmp.EOF
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                PrgressBar.Value = ((tmpCnt / rsTmp.RecordCount) * 100)
                tmpCnt = tmpCnt + 1
                ' rowVal is reused for every row, so all 27 slots are cleared first. A cell
                ' skipped in this row, such as a null optional field, then shows blank instead of
                ' the previous row's value.
                rowVal(0) = ""
                rowVal(1) = ""
                rowVal(2) = ""
                rowVal(3) = ""
                rowVal(4) = ""
                rowVal(5) = ""
                rowVal(6) = ""
                rowVal(7) = ""
                rowVal(8) = ""
                rowVal(9) = ""
                rowVal(10) = ""
                rowVal(11) = ""
                rowVal(12) = ""
                rowVal(13) = ""
                rowVal(14) = ""
                rowVal(15) = ""
                For clearIdx As Integer = 16 To 26
                    rowVal(clearIdx) = ""
                Next
                ' The cell index restarts at 0 for each row and advances once per column,
                ' following the same conditions used when the columns were added.
                SRCount = 0
                If AppGlobals.Comp_CompanyDateType = DTTYPE_GREGORIAN Then
                    rowVal(SRCount) = utf_Date(rsTmp.Fields("dated").Value)
                Else
                    rowVal(SRCount) = Format(rsTmp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                SRCount += 1
                ' Vch No. is the trimmed vchno field of the current record.
                rowVal(SRCount) = Trim(rsTmp.Fields("vchno").Value)
                SRCount += 1
                If ReportFilters(2) = "Y" Then
                    ' The party and item names come from the query and a null is shown blank. A voucher
                    ' with no matching master1 name gives a null here.
                    rowVal(SRCount) = If(IsDBNull(rsTmp.Fields("PartyName").Value), "", CStr(rsTmp.Fields("PartyName").Value))
                    SRCount += 1
                End If
                If ReportFilters(3) = "Y" Then
                    rowVal(SRCount) = If(IsDBNull(rsTmp.Fields("ItemName").Value), "", CStr(rsTmp.Fields("ItemName").Value))
                    SRCount += 1
                End If
                ' Quantity is formatted with the inventory quantity decimals. Its running total
                ' goes in the footer slot with the same index as the Qty. column. For example,
                ' with Party shown and Item hidden, that slot is Throw_Total_Footer(3).
                rowVal(SRCount) = utf_Amt(rsTmp.Fields("quantity").Value, AppGlobals.InventorySettings.QtyDecimal)
                ' A blank footer slot is seeded with 0 so that CDbl in the next line gets a
                ' number.
                If Len(Trim(Throw_Total_Footer(SRCount))) = 0 Then Throw_Total_Footer(SRCount) = 0
                ' The total is rounded to 2 decimals after each addition, so the footer shows the
                ' sum of rounded running totals.
                Throw_Total_Footer(SRCount) = Decimal_Round((CDbl(Throw_Total_Footer(SRCount)) + CDbl(rsTmp.Fields("quantity").Value)), 2)
                SRCount += 1
                ' Amt. is also formatted with the quantity decimal setting, and it builds up in
                ' the next footer slot, one to the right of Qty.
                rowVal(SRCount) = utf_Amt(rsTmp.Fields("amt").Value, AppGlobals.InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(SRCount))) = 0 Then Throw_Total_Footer(SRCount) = 0
                Throw_Total_Footer(SRCount) = Decimal_Round((CDbl(Throw_Total_Footer(SRCount)) + CDbl(rsTmp.Fields("amt").Value)), 2)
                SRCount += 1
                ' Pack status 0 shows "UnPacked" and 1 shows "Packed". Every other value shows
                ' "SemiPacked". Each branch advances the index once, so the optional cells start
                ' right after Status.
                If rsTmp.Fields("packstatus").Value = 0 Then
                    rowVal(SRCount) = "UnPacked"
                    SRCount = SRCount + 1
                ElseIf rsTmp.Fields("packstatus").Value = 1 Then
                    rowVal(SRCount) = "Packed"
                    SRCount = SRCount + 1
                Else
                    rowVal(SRCount) = "SemiPacked"
                    SRCount = SRCount + 1
                End If
                ' The index is advanced even when the field is null, leaving the cell blank. This
                ' keeps later optional cells under their own columns.
                If OFC_Op1 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf1").Value) Then
                        ' The stored opf value is shown through MasterData.MasterOptFldCode2Name
                        ' rather than shown as stored.
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf1").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op2 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf2").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf2").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op3 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf3").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf3").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op4 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf4").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf4").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op5 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf5").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf5").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op6 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf6").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf6").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op7 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf7").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf7").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op8 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf8").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf8").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op9 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf9").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf9").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op10 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf10").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf10").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op11 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf11").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf11").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op12 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf12").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf12").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op13 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf13").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf13").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op14 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf14").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf14").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op15 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf15").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf15").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op16 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf16").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf16").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op17 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf17").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf17").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op18 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf18").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf18").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op19 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf19").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf19").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                If OFC_Op20 = True Then
                    If Not IsDBNull(rsTmp.Fields("opf20").Value) Then
                        rowVal(SRCount) = AppGlobals.MasterData.MasterOptFldCode2Name(rsTmp.Fields("opf20").Value)
                    End If
                    SRCount = SRCount + 1
                End If
                ' With ReportFilters(5) = "Y", vouchers whose approval value is 0 are drawn in
                ' maroon and all others in the default colour. Without it, no such rows were
                ' fetched, so every row is plain.
                If ReportFilters(5) = "Y" Then
                    If rsTmp.Fields("vchaproval").Value = 0 Then
                        ItmRow = New ListViewItem(rowVal)
                        ' The tag holds "vchcode;vchtype;seriescode;" with a trailing semicolon,
                        ' and it is the same in all three branches.
                        ItmRow.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtype").Value & ";" & rsTmp.Fields("seriescode").Value & ";"
                        ItmRow.ForeColor = Color.Maroon
                        MastList.Items.Add(ItmRow)
                        ' MoveNext is called in every branch. Leaving it out of any branch would
                        ' repeat the same record until an abort.
                        rsTmp.MoveNext()
                    Else
                        ItmRow = New ListViewItem(rowVal)
                        ItmRow.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtype").Value & ";" & rsTmp.Fields("seriescode").Value & ";"
                        MastList.Items.Add(ItmRow)
                        rsTmp.MoveNext()
                    End If
                Else
                    ItmRow = New ListViewItem(rowVal)
                    ItmRow.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtype").Value & ";" & rsTmp.Fields("seriescode").Value & ";"
                    MastList.Items.Add(ItmRow)
                    rsTmp.MoveNext()
                End If
            End While
            ' The recordset is closed only when a build ran. In the refresh-abort branch none was
            ' opened.
            rsTmp.Close()
        End If

        ' Both paths end here. The enter and abort flags are raised and the progress bar is
        ' hidden, so a running build loop or the next call sees reportAbort as True unless it is
        ' cleared elsewhere.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
