' Builds a job-work adjustment statement in a ListView for one reference code. Each matching
' delivery row (method 1) is listed first, followed by its adjustment rows (method 2) in a
' different colour, with a running pending quantity. Two report filters decide which optional
' columns exist: ReportFilters(14) adds a tracking column and ReportFilters(7) adds price and
' amount columns. Both the header code and the row-filling code test the same flags in the same
' order, so each cell lands under the right header. The region at the end gives many private names
' to the shared AppGlobals services and settings, and adds thin wrappers over formatting, date and
' label-clearing helpers.
Imports ADODB
Partial Public Class MixReport2
#Region "JobWorkInParaStatement Report"
    ''' <summary>
    ''' ReportFilters indexes used: 0 party name, 1 item name, 2 process name, 3 and 4 from/to
    ''' dates, 7 price flag, 8 reference code, 9 to 13 parameter codes, 14 tracking flag.
    ''' ReportReload is ByRef, and the method sets it to True on a build so that the caller's next
    ''' call can act as a stop.
    ''' </summary>
    Public Sub loadJobWorkInParaStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim itemcount As Integer
        ' A call made while RefreshReport is checked and a build has already run does not rebuild.
        ' It only raises the abort flags and hides the progress bar. Otherwise the report is
        ' cleared and rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.ReportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            Dim c As Integer
            LableHading.Text = "Job Work Out Statements - Adjustment Details"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call loadReportHeadersInous(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Vch Type", 100, HorizontalAlignment.Center)
            ' The same ReportFilters(14) test appears again in both row loops. If it changes here,
            ' it must change there too, or every later cell shifts one column.
            If ReportFilters(14) = "Y" Then MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            ' Price and Amount share one flag, so the row code always writes either both cells or
            ' neither.
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            ' Remarks is always the last column. Delivery rows leave it empty and adjustment rows
            ' fill it from the remarks field.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' This holds the raw reference-code filter until the job id lookup below replaces it.
            Lbl_Header2.Text = "Job Id : " & ReportFilters(8)
            If AppGlobals.Comp_CompanyDateType = DayDateType Then
                Lbl_Header3.Text = "From : " & FormatDayDate(CDate(ReportFilters(3))) & " To : " & FormatDayDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Process : " & ReportFilters(2)
            Dim ParaStr1 As String = ""
            ' Each non-empty parameter filter adds one equality test to ParaStr1 and one label
            ' segment. Single quotes are doubled so the value stays inside the SQL literal. For
            ' example, A'B becomes " and Para1 = 'A''B'".
            If Len(Trim(ReportFilters(9))) > 0 Then
                Lbl_Header5.Text = " ; Param1 : " & MasterData.MasterParameterCode2Name(ReportFilters(9))
                ParaStr1 = ParaStr1 & " and Para1 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(10))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param2 : " & MasterData.MasterParameterCode2Name(ReportFilters(10))
                ParaStr1 = ParaStr1 & " and Para2 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(11))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param3 : " & MasterData.MasterParameterCode2Name(ReportFilters(11))
                ParaStr1 = ParaStr1 & " and Para3 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(12))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param4 : " & MasterData.MasterParameterCode2Name(ReportFilters(12))
                ParaStr1 = ParaStr1 & " and Para4 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(13))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param5 : " & MasterData.MasterParameterCode2Name(ReportFilters(13))
                ParaStr1 = ParaStr1 & " and Para5 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "'"
            End If

            ' This one array of 41 strings is reused for every row. Each row uses at most 13
            ' cells, and cells beyond the column count are not displayed.
            Dim StrarWrd(40) As String

            Dim lvi As ListViewItem
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim RsTmp As New ADODB.Recordset
            Dim RsTmp2 As New ADODB.Recordset

            Dim ShortQry As String = ""
            Dim ShortQry2 As String = ""
            ' This looks up the job id for the reference code. With top 1 the loop runs at most
            ' once, and if nothing matches, the header keeps the filter value.
            ShortQry2 = "select top 1  refcode,jobid from vchjobdetails"
            ShortQry2 = ShortQry2 & " where refcode=" & Val(ReportFilters(8))
            ShortQry2 = ShortQry2 & " and rectype in (803) "
            ShortQry2 = ShortQry2 & " and method=1 "
            RsTmp = QueryExecutor.RunSqlQueryReturn(ShortQry2, 1)
            While RsTmp.EOF = False
                Lbl_Header2.Text = "Job Id : " & RsTmp.Fields("jobid").Value
                RsTmp.MoveNext()
            End While

            ' Main query: delivery rows of voucher type 4 with method 1 and rectype 803 for this
            ' reference code. Subqueries resolve the series code and the item, party and unit
            ' names. Val makes a non-numeric reference filter compare as 0.
            ShortQry2 = "select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid"
            ShortQry2 = ShortQry2 & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
            ShortQry2 = ShortQry2 & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            ShortQry2 = ShortQry2 & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
            ShortQry2 = ShortQry2 & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ShortQry2 = ShortQry2 & " ,V3,v15"
            ShortQry2 = ShortQry2 & " from vchjobdetails where vchtype=4 and method=1 "
            ShortQry2 = ShortQry2 & " and dated>= " & FormatDate(CDate(ReportFilters(3)), 0, False) & " and dated<= " & FormatDate(CDate(ReportFilters(4)), 0, False)
            ShortQry2 = ShortQry2 & " and refcode=" & Val(ReportFilters(8))
            ShortQry2 = ShortQry2 & " and rectype in (803)  "
            ' Party, item and process filters arrive as names and are turned into codes before
            ' they are compared.
            ShortQry2 = ShortQry2 & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            ShortQry2 = ShortQry2 & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            ShortQry2 = ShortQry2 & " and processid=" & MasterData.MasterName2Code(ReportFilters(2), 206, 0)
            ShortQry2 = ShortQry2 & " " & ParaStr1
            ShortQry2 = ShortQry2 & " order by dated,vchno,vchcode,refcode"
            RsTmp = QueryExecutor.RunSqlQueryReturn(ShortQry2, 1)
            itemcount = 1
            Dim itmindex As Integer = 0
            Dim itmqty As Double = 0
            ' The loop stops early whenever AppGlobals.ReportAbort is True.
            While RsTmp.EOF = False
                If AppGlobals.ReportAbort = True Then Exit While
                ' Because itemcount starts at 1, the bar reaches 100 on the last row. With 4 rows
                ' it shows 25, 50, 75 and 100.
                PrgressBar.Value = CInt((itemcount / RsTmp.RecordCount) * 100)
                itemcount = itemcount + 1
                ' Clearing stops text from the previous row from showing in cells this row skips,
                ' such as a null tracking id or party name.
                For c = 0 To 39
                    StrarWrd(c) = ""
                Next


                itmindex = 0
                ' itmqty restarts for each delivery, so the running pending quantity never carries
                ' over from one delivery to the next.
                itmqty = 0
                If AppGlobals.Comp_CompanyDateType = DayDateType Then
                    StrarWrd(itmindex) = FormatDayDate(CDate(RsTmp.Fields("dated").Value))
                Else
                    StrarWrd(itmindex) = Format(RsTmp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                itmindex = itmindex + 1
                ' The cell shows the voucher number and the short voucher-type name, separated by
                ' " ; ".
                StrarWrd(itmindex) = Trim(RsTmp.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(CLng(RsTmp.Fields("vchtype").Value))
                itmindex = itmindex + 1
                If ReportFilters(14) = "Y" Then
                    If Not IsDBNull(RsTmp.Fields("trackingid").Value) Then StrarWrd(itmindex) = RsTmp.Fields("trackingid").Value
                    itmindex = itmindex + 1
                End If
                If Not IsDBNull(RsTmp.Fields("PartyName").Value) Then StrarWrd(itmindex) = RsTmp.Fields("PartyName").Value
                itmindex = itmindex + 1
                If Not IsDBNull(RsTmp.Fields("ItemName").Value) Then StrarWrd(itmindex) = RsTmp.Fields("ItemName").Value
                itmindex = itmindex + 1

                If Not IsDBNull(RsTmp.Fields("UnitName").Value) Then StrarWrd(itmindex) = RsTmp.Fields("UnitName").Value
                itmindex = itmindex + 1

                StrarWrd(itmindex) = FormatNum(RsTmp.Fields("V3").Value, 2)
                ' The delivery quantity V3 seeds the running pending quantity that the adjustment
                ' rows below reduce.
                itmqty = RsTmp.Fields("V3").Value
                itmindex = itmindex + 1

                ' The Cleared, Wastage and Pending cells stay blank on the delivery row.
                StrarWrd(itmindex) = ""
                itmindex = itmindex + 1
                StrarWrd(itmindex) = ""
                itmindex = itmindex + 1
                StrarWrd(itmindex) = ""
                itmindex = itmindex + 1

                If ReportFilters(7) = "Y" Then
                    ' Rate is amount divided by quantity, with a zero quantity giving 0. For
                    ' example, v15 = 500 and V3 = 10 give 50.00.
                    If RsTmp.Fields("V3").Value <> 0 Then
                        StrarWrd(itmindex) = FormatNum(RsTmp.Fields("v15").Value / RsTmp.Fields("V3").Value, 2) 'rate
                        itmindex = itmindex + 1
                    Else
                        StrarWrd(itmindex) = FormatNum(0, 2) 'rate
                        itmindex = itmindex + 1
                    End If
                    StrarWrd(itmindex) = FormatNum(RsTmp.Fields("v15").Value, 2) 'amount
                    itmindex = itmindex + 1
                End If
                StrarWrd(itmindex) = ""
                itmindex = itmindex + 1

                lvi = New ListViewItem(StrarWrd)
                ' The tag holds vchcode;vchtype;scode; with a trailing semicolon. Both row kinds
                ' use the same format.
                lvi.Tag = RsTmp.Fields("vchcode").Value & ";" & RsTmp.Fields("vchtype").Value & ";" & RsTmp.Fields("scode").Value & ";"
                MastList.Items.Add(lvi)

                ' Adjustment rows are linked to the current delivery only by its refcode and
                ' rectype 803. The date, party, item, process and parameter filters are not
                ' applied here.
                ShortQry = "select refcode,vchcode,vchtype,vchno,dated,jobid,remarks,trackingid"
                ShortQry = ShortQry & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
                ShortQry = ShortQry & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
                ShortQry = ShortQry & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
                ShortQry = ShortQry & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
                ShortQry = ShortQry & " ,V3,v15,v17"
                ShortQry = ShortQry & " from vchjobdetails where method=2 and refcode=" & RsTmp.Fields("refcode").Value & ""
                ShortQry = ShortQry & "  and rectype in (803)  "
                ShortQry = ShortQry & " order by dated,vchno,vchcode,refcode"
                RsTmp2 = QueryExecutor.RunSqlQueryReturn(ShortQry, 1)

                While RsTmp2.EOF = False
                    For c = 0 To 39
                        StrarWrd(c) = ""
                    Next

                    itmindex = 0
                    If AppGlobals.Comp_CompanyDateType = DayDateType Then
                        StrarWrd(itmindex) = FormatDayDate(CDate(RsTmp2.Fields("dated").Value))
                    Else
                        StrarWrd(itmindex) = Format(RsTmp2.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    itmindex = itmindex + 1
                    StrarWrd(itmindex) = Trim(RsTmp2.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(CLng(RsTmp2.Fields("vchtype").Value))
                    itmindex = itmindex + 1
                    If ReportFilters(14) = "Y" Then
                        If Not IsDBNull(RsTmp2.Fields("trackingid").Value) Then StrarWrd(itmindex) = RsTmp2.Fields("trackingid").Value
                        itmindex = itmindex + 1
                    End If
                    If Not IsDBNull(RsTmp2.Fields("PartyName").Value) Then StrarWrd(itmindex) = RsTmp2.Fields("PartyName").Value
                    itmindex = itmindex + 1
                    If Not IsDBNull(RsTmp2.Fields("ItemName").Value) Then StrarWrd(itmindex) = RsTmp2.Fields("ItemName").Value
                    itmindex = itmindex + 1
                    If Not IsDBNull(RsTmp2.Fields("UnitName").Value) Then StrarWrd(itmindex) = RsTmp2.Fields("UnitName").Value
                    itmindex = itmindex + 1

                    ' The Delivery Qty cell stays blank on adjustment rows.
                    StrarWrd(itmindex) = ""
                    itmindex = itmindex + 1

                    ' Cleared is shown as the negated V3. A stored V3 of -4 shows as 4.00.
                    StrarWrd(itmindex) = FormatNum(RsTmp2.Fields("V3").Value * (-1), 2)
                    itmindex = itmindex + 1

                    StrarWrd(itmindex) = FormatNum(RsTmp2.Fields("V17").Value * (1), 2)
                    itmindex = itmindex + 1

                    ' Pending = previous pending + V3 - V17. With a delivery of 10, then an
                    ' adjustment with V3 = -4 and V17 = 1, the pending cell shows 5.00, and the
                    ' next adjustment starts from 5.
                    itmqty = itmqty + CDbl(RsTmp2.Fields("V3").Value) + (RsTmp2.Fields("V17").Value * (-1))
                    StrarWrd(itmindex) = FormatNum(itmqty, 2)
                    itmindex = itmindex + 1

                    If ReportFilters(7) = "Y" Then
                        ' When pending reaches zero, rate and amount are blanked, but both cells
                        ' are still filled so Remarks stays in its column. Otherwise rate is -(v15
                        ' / V3). For example, v15 = 200 and V3 = -4 give 50.00.
                        If itmqty <> 0 Then
                            If RsTmp2.Fields("V3").Value <> 0 Then
                                StrarWrd(itmindex) = FormatNum((RsTmp2.Fields("v15").Value / RsTmp2.Fields("V3").Value) * (-1), 2) 'rate
                                itmindex = itmindex + 1
                            Else
                                StrarWrd(itmindex) = FormatNum(0, 2) 'rate
                                itmindex = itmindex + 1
                            End If
                            StrarWrd(itmindex) = FormatNum(RsTmp2.Fields("v15").Value, 2) 'amount
                            itmindex = itmindex + 1
                        Else
                            StrarWrd(itmindex) = "" 'rate
                            itmindex = itmindex + 1
                            StrarWrd(itmindex) = "" 'amount
                            itmindex = itmindex + 1
                        End If
                    End If
                    If Not IsDBNull(RsTmp2.Fields("remarks").Value) Then StrarWrd(itmindex) = RsTmp2.Fields("remarks").Value
                    itmindex = itmindex + 1
                    lvi = New ListViewItem(StrarWrd)
                    ' The colour is the only visual mark that separates adjustment rows from
                    ' delivery rows.
                    lvi.ForeColor = Color.Chocolate
                    lvi.Tag = RsTmp2.Fields("vchcode").Value & ";" & RsTmp2.Fields("vchtype").Value & ";" & RsTmp2.Fields("scode").Value & ";"
                    MastList.Items.Add(lvi)
                    RsTmp2.MoveNext()
                End While
                RsTmp.MoveNext()
            End While
        End If
        ' This runs after both the build path and the stop path, so the flags end True and the
        ' progress bar ends hidden either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.ReportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
#End Region

#Region "Names the report files of MixReport2 reach shared things by"
    ' Each hands on to the one instance, helper or setting that does the work: AppGlobals'
    ' MasterData, MasterSettings, QueryExecutor and ClearReportLabels, NumberToWords.FormatAmount,
    ' SqlFormatter's FormatDateLiteral and BSDate.
    Private ReadOnly MastSer As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Every one of these fields refers to the same AppGlobals.MasterData object, so they are
    ''' interchangeable.
    ''' </summary>
    Private ReadOnly Master1S As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly msmaster As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly gobjMasterService As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly AppMasterService As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly MasterObj As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly Dtpm As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly masterfly As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly clsmst As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly cMaster As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly Cn_Master As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly MasterNo_Temp As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly Master1Helper As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' These names all refer to AppGlobals.MasterSettings.
    ''' </summary>
    Private ReadOnly Master1Con As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterC As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mconfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterPref As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly master1 As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mastconfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly AppMasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly gobjMasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' These names all refer to AppGlobals.QueryExecutor, the object that this report's
    ''' RunSqlQueryReturn calls go through.
    ''' </summary>
    Private ReadOnly RsSql As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly Cn_Execute As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly clsqry As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly REP_QUERY As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly AppExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gobjConAdo As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' All three constants hold the same value, CompanyDateTypeAD.
    ''' </summary>
    Private Const FinDateType As String = CompanyDateTypeAD
    Private Const CommerceDateType As String = CompanyDateTypeAD
    Private Const viewdatetype As String = CompanyDateTypeAD
    ''' <summary>
    ''' The amount and decimals are passed unchanged to FormatAmount. Note that decimals is typed
    ''' Double.
    ''' </summary>
    Private Function g(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToBS(ByVal value As Date) As String
        Return BSDate(value)
    End Function
    ''' <summary>
    ''' Calls FormatDateLiteral with its default style and time options. FromDate and Get_Date below
    ''' pass them on explicitly.
    ''' </summary>
    Private Function datesep(ByVal value As Date) As String
        Return FormatDateLiteral(value)
    End Function
    Private Function FromDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Get_Date(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Passes the group name and flag straight to GetSubGroupCodes and returns its string.
    ''' </summary>
    Private Function myChildList(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' This and the next three subs all hand their argument array to ClearReportLabels.
    ''' </summary>
    Private Sub cleardata(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearheaderlables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearlbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setReportHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' The enum defines a single member, None, with the value 0.
    ''' </summary>
    Private Enum item_rightborder
        None = 0
    End Enum
    ''' <summary>
    ''' Only the list and the cells are passed on to FillListValues.
    ''' </summary>
    Private Sub AddListItemArray(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
#End Region
End Class
