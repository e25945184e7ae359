' Builds a gate pass statement in a ListView from ADODB recordsets. It reads report options from
' ReportFilters, builds the columns, runs one grouped SQL query over VchItemRef_GatePass and turns
' each returned record into a row, optionally followed by one row per adjusting voucher. The
' column layout, the per-row cell index tmpCount2 and the Throw_Total_Footer slots all advance in
' the same order, so a column added or dropped in one place must be mirrored in the others.
' Progress, abort and reload state are shared with the caller through the ByRef ProgressBar and
' ReportReload and the AppGlobals flags reportAbort and tmpentercnt.
#Region "Imports"
Imports ADODB
#End Region

Partial Public Class AdvInvRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account mode (ONE, ALL, GROUP, SELECTED or
    ''' CATEGORY), 1 the account group name, 2 the account or category name, 3 the series name, 4
    ''' and 5 the from and to dates, and 6 a master1 column placed into the SQL as the item caption.
    ''' Entries 7, 8, 9 and 10 are Y/N switches for the material centre column, the price and amount
    ''' columns, the adjustment detail rows and the parameter columns. Entries 4 and 5 must convert
    ''' with CDate, because the SQL always converts them that way.
    ''' </summary>
    Public Sub loadGatePassStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim CurrentParameterGroup As ConfigurationInfo.udtInvParameterSetting
        Dim ReportProgressCount As Long
        ' One flag per parameter slot; only the first SrNo flags are set below, and each flag
        ' gates both a header column and the matching cell in every row.
        Dim para1EnableFlag As Boolean, para2EnableFlag As Boolean, para3EnableFlag As Boolean, para4EnableFlag As Boolean, para5EnableFlag As Boolean, para6EnableFlag As Boolean, para7EnableFlag As Boolean, para8EnableFlag As Boolean, para9EnableFlag As Boolean, para10EnableFlag As Boolean, para11EnableFlag As Boolean, para12EnableFlag As Boolean

        ' ReportReload is ByRef, so the first run sets the caller's flag to True. A later call
        ' while RefreshReport is checked then skips the build entirely, raises the abort flags and
        ' jumps to the shared cleanup at ReportEnd, leaving the current list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        Else
            ReportReload = True
        End If
        LableHading.Text = "Gate Pass Statement"
        ' Both rows and columns are removed because the column set depends on this run's filters
        ' and parameter group.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The footer array is handed over here before any total is added; the loop later treats
        ' any blank footer slot as zero before summing into it.
        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' -1 is kept for ALL, SELECTED and CATEGORY, and it is also the fallback when the chosen
        ' group has no parameter configuration.
        Dim ParameterGroup As Long = -1

        ' ONE mode resolves the name in entry 2 with master type 6 and then maps that code to its
        ' parameter group code. GROUP mode uses the master type 5 code of the group name in entry
        ' 1 directly.
        If ReportFilters(0) = "ONE" Then
            ParameterGroup = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
        Else
            If ReportFilters(0) = "GROUP" Then ParameterGroup = MasterData.MasterName2Code(ReportFilters(1), 5, 0)
        End If
        Dim tmpGrpConfig As MasterConfig.udtMasterItemGrp = ItemGroupConfigSrv.LoadItemGrpMaster(ParameterGroup)
        ' When the group's ParameterConfigType is No, the group code is dropped, so
        ' LoadConfigParameter is asked for the -1 setting instead.
        If tmpGrpConfig.ParameterConfigType = MasterConfig.enmMasterItemGrp.No Then ParameterGroup = -1
        CurrentParameterGroup = ParameterConfigSrv.LoadConfigParameter(ParameterGroup)
        ' SrNo is the count of parameter slots in use. For example, SrNo = 3 sets para1 to para3
        ' and later adds the P1, P2 and P3 columns. Any SrNo outside 1 to 12, including 0, leaves
        ' every flag False, and no parameter column appears.
        If CurrentParameterGroup.SrNo = 1 Then
            para1EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 2 Then
            para1EnableFlag = True : para2EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 3 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 4 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 5 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True : para5EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 6 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 7 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 8 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
            para8EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 9 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
            para8EnableFlag = True : para9EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 10 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
            para8EnableFlag = True : para9EnableFlag = True
            para10EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 11 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
            para8EnableFlag = True : para9EnableFlag = True
            para10EnableFlag = True : para11EnableFlag = True
        ElseIf CurrentParameterGroup.SrNo = 12 Then
            para1EnableFlag = True : para2EnableFlag = True
            para3EnableFlag = True : para4EnableFlag = True
            para5EnableFlag = True : para6EnableFlag = True : para7EnableFlag = True
            para8EnableFlag = True : para9EnableFlag = True
            para10EnableFlag = True : para11EnableFlag = True
            para12EnableFlag = True
        End If
        ' From here on, the column order binds the whole method: row cells, blank padding in
        ' adjustment rows and footer slots are all written by the same running index in exactly
        ' this order.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(10) = "Y" Then
            ' Each parameter header shows its slot number followed by that slot's caption from the
            ' loaded parameter group in brackets.
            If para1EnableFlag = True Then MastList.Columns.Add("P1(" + CurrentParameterGroup.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
            If para2EnableFlag = True Then MastList.Columns.Add("P2(" + CurrentParameterGroup.ParaCaption2 + ")", 100, HorizontalAlignment.Left)
            If para3EnableFlag = True Then MastList.Columns.Add("P3(" + CurrentParameterGroup.ParaCaption3 + ")", 100, HorizontalAlignment.Left)
            If para4EnableFlag = True Then MastList.Columns.Add("P4(" + CurrentParameterGroup.ParaCaption4 + ")", 100, HorizontalAlignment.Left)
            If para5EnableFlag = True Then MastList.Columns.Add("P5(" + CurrentParameterGroup.ParaCaption5 + ")", 100, HorizontalAlignment.Left)
            If para6EnableFlag = True Then MastList.Columns.Add("P6(" + CurrentParameterGroup.ParaCaption6 + ")", 100, HorizontalAlignment.Left)
            If para7EnableFlag = True Then MastList.Columns.Add("P7(" + CurrentParameterGroup.ParaCaption7 + ")", 100, HorizontalAlignment.Left)
            If para8EnableFlag = True Then MastList.Columns.Add("P8(" + CurrentParameterGroup.ParaCaption8 + ")", 100, HorizontalAlignment.Left)
            If para9EnableFlag = True Then MastList.Columns.Add("P9(" + CurrentParameterGroup.ParaCaption9 + ")", 100, HorizontalAlignment.Left)
            If para10EnableFlag = True Then MastList.Columns.Add("P10(" + CurrentParameterGroup.ParaCaption10 + ")", 100, HorizontalAlignment.Left)
            If para11EnableFlag = True Then MastList.Columns.Add("P11(" + CurrentParameterGroup.ParaCaption11 + ")", 100, HorizontalAlignment.Left)
            If para12EnableFlag = True Then MastList.Columns.Add("P12(" + CurrentParameterGroup.ParaCaption12 + ")", 100, HorizontalAlignment.Left)
        End If
        ' These four columns are always present. The three quantities are right aligned and get
        ' footer totals; Unit does not.
        MastList.Columns.Add("Gate Pass Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' These four trailing columns stay empty on main rows and are filled only by the
        ' adjustment rows, so they must remain the last columns.
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called after every column exists, so it sees the final column set for this combination
        ' of filters.
        ApplyColumnSettings("GetPassStatement", MastList)
        ' A row buffer of 101 cells is reused for every row. ListViewItem takes the whole array,
        ' so cells past the last column are carried but not shown in Details view.
        Dim tmpItemDetail(100) As String
        Dim tmpprvSangh As Long = -1
        Dim tmpadjdate As String = "", tmpadjvchno As String = "", tmpadjvchtype As String = "", tmpadjqty As Double = 0, tmpadjamt As Double = 0, tmpadjadjamt As Double = 0
        Dim tmpPara1 As String = "", tmpPara2 As String = "", tmpPara3 As String = "", tmpPara4 As String = "", tmpPara5 As String = "", tmpPara6 As String = "", tmpPara7 As String = "", tmpPara8 As String = "", tmpPara9 As String = "", tmpPara10 As String = "", tmpPara11 As String = "", tmpPara12 As String = ""
        Dim tmpCount2 As Integer = 0
        ' Only the account line depends on the mode; an unrecognised mode leaves Lbl_Header2 as
        ' ResetReportLabels left it.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        Else
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            Else
                If ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                Else
                    If ReportFilters(0) = "SELECTED" Then
                        Lbl_Header2.Text = "Account Name   : Selected"
                    Else
                        If ReportFilters(0) = "CATEGORY" Then
                            Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                        End If
                    End If
                End If
            End If
        End If
        ' Entry 3 is shown as given, including the --All Series-- value that turns off the series
        ' condition below.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
        ' The company date setting affects only the header text; the SQL always converts entries 4
        ' and 5 with CDate and BuildDate.
        If AppGlobals.Comp_CompanyDateType = CustomDateType Then
            Lbl_Header5.Text = "From : " & FormatCustomDate(ReportFilters(4)) & " To : " & FormatCustomDate(ReportFilters(5))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If
        Dim tmpArrayRecords As Recordset
        ' The inner query selects gate pass entries (rectype 14, method 1) dated within the range
        ' and attaches correlated subtotals per item and refcode. The outer select wraps the
        ' grouped result so that it can be ordered.
        Dim SqlStr As String = " select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12,"
        SqlStr = SqlStr & " (select seriescode from tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as series,"
        SqlStr = SqlStr & " (select name from master1 as m where m.code=VchItemRef_GatePass.partycode) as pname,"
        SqlStr = SqlStr & " (select t10 from master1 where code=VchItemRef_GatePass.partycode and mastertype=2) as GstNo,"
        SqlStr = SqlStr & " (select t18 from master1 where code=VchItemRef_GatePass.partycode and mastertype=2) as MobileNo,"
        ' Entry 6 is inserted as a column name, not a value, so it chooses which master1 column
        ' becomes the item text in Iname.
        SqlStr = SqlStr & " (select " & ReportFilters(6) & " from master1 as m where m.code=VchItemRef_GatePass.itemcode and m.mastertype=6)as Iname,"
        SqlStr = SqlStr & " (select name from master1 as m where m.code=VchItemRef_GatePass.mccode and m.mastertype=11)as mcname, "
        ' challnqty sums Mainqty over method 1, vchtype 9 rows with the same item and refcode
        ' inside the date range.
        SqlStr = SqlStr & " (select sum(Mainqty) from VchItemRef_GatePass as ip where ip.vchtype in(9) and ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode and ip.vchtype<>0   "
        SqlStr = SqlStr & " and ip.refcode=VchItemRef_GatePass.refcode and ip.method=1  and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & "  ) as challnqty, "
        ' adjqty sums Mainqty over method 2 rows with the same item and refcode in the range, for
        ' any non-zero vchtype.
        SqlStr = SqlStr & " (select sum(Mainqty) from VchItemRef_GatePass as ip where ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode and ip.vchtype<>0   "
        SqlStr = SqlStr & " and ip.refcode=VchItemRef_GatePass.refcode and ip.method=2  and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & "  ) as adjqty, "
        ' pendingqty sums every rectype 14 row with the same item and refcode in the range,
        ' whatever its method or vchtype, so it is the plain sum of gate pass and adjustment
        ' quantities as stored.
        SqlStr = SqlStr & " (select sum(Mainqty) from VchItemRef_GatePass as ip where  ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode  and ip.refcode=VchItemRef_GatePass.refcode "
        SqlStr = SqlStr & " and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & " ) as pendingqty,"

        ' unit is the name of the master whose code is held in the item's v1 field.
        SqlStr = SqlStr & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=VchItemRef_GatePass.itemcode and m.mastertype=6))as unit ,"
        SqlStr = SqlStr & " (select sum(amount) from VchItemRef_GatePass as ip where ip.vchtype=0  and ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode   "
        SqlStr = SqlStr & " and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & " ) as opamt ,"
        SqlStr = SqlStr & " (select sum(amount) from VchItemRef_GatePass as ip where ip.vchtype in(9) and ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode and ip.vchtype<>0  "
        SqlStr = SqlStr & " and ip.refcode=VchItemRef_GatePass.refcode   and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & " ) as amt ,"
        ' clamt sums the amounts of method 1 rows for the item and refcode across all vchtypes; it
        ' feeds both the Amount column and the computed Price.
        SqlStr = SqlStr & " (select sum(amount)  from VchItemRef_GatePass as ip where  ip.rectype in(14) and ip.itemcode=VchItemRef_GatePass.itemcode and ip.method=1"
        SqlStr = SqlStr & " and ip.refcode=VchItemRef_GatePass.refcode  and ip.dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & "  ) as clamt "
        ' Every date bound comes from the same BuildDate call on entries 4 and 5, so main rows and
        ' their subtotals cover the same range.
        SqlStr = SqlStr & " from VchItemRef_GatePass where rectype in(14) and method=1  and dated>=" & BuildDate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & BuildDate(CDate(ReportFilters(5)), 0, False) & "  "
        If ReportFilters(0) = "ALL" Then
            SqlStr = SqlStr & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' -1 is appended after the returned group codes, so the IN list always holds at least
            ' one entry even when no codes come back.
            SqlStr = SqlStr & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & BuildAccountGroupCodes(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            ' Single quotes in the account name are doubled before the name is matched against
            ' either name or alias.
            SqlStr = SqlStr & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedAccount is inserted as is, so it must already hold a
            ' comma-separated list of party codes. CATEGORY has no branch here and, like ALL, adds
            ' no party condition.
            SqlStr = SqlStr & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
        End If
        If ReportFilters(3) = "--All Series--" Then
            SqlStr = SqlStr & ""
        Else
            ' The series code comes from MasterSeriesName2Code with type 11 and limits rows to
            ' vouchers of that series in tran1.
            SqlStr = SqlStr & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
        End If
        ' Grouping on every selected key column folds identical gate pass lines into one row. The
        ' outer order sorts rows by date, then by voucher code, type, number and refcode.
        SqlStr = SqlStr & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12) as v order by dated,vchcode,vchtype,vchno,refcode"
        tmpArrayRecords = New Recordset
        tmpArrayRecords = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        ' The counter starts at 1, so the first row already shows progress: with 4 records the bar
        ' steps through 25, 50, 75 and 100. An empty result never enters the loop, so RecordCount
        ' is not divided into here when it is zero.
        ReportProgressCount = 1
        Do While tmpArrayRecords.EOF = False
            ' reportAbort is checked before each record. ReportEnd sets it True and this method
            ' never sets it False, so the caller must clear it before a run, or the loop ends at
            ' once.
            If AppGlobals.reportAbort = True Then Exit Do
            PrgressBar.Value = (ReportProgressCount / tmpArrayRecords.RecordCount) * 100
            ReportProgressCount = ReportProgressCount + 1
            ' All cells and parameter holders are cleared for each record, so a null field leaves
            ' its cell empty rather than showing the previous row's value.
            For tmpIdx As Integer = 0 To UBound(tmpItemDetail) : tmpItemDetail(tmpIdx) = "" : Next
            tmpPara1 = "" : tmpPara2 = "" : tmpPara3 = "" : tmpPara4 = "" : tmpPara5 = "" : tmpPara6 = "" : tmpPara7 = "" : tmpPara8 = "" : tmpPara9 = "" : tmpPara10 = "" : tmpPara11 = "" : tmpPara12 = ""
            tmpadjqty = 0
            tmpCount2 = 0
            ' A null adjqty stays 0. That still produces a 0 adjustment cell and gives the row the
            ' plain voucher tag below.
            If IsDBNull(tmpArrayRecords.Fields("adjqty").Value) = False Then tmpadjqty = tmpArrayRecords.Fields("adjqty").Value
            ' tmpCount2 advances even when a field is null, keeping each value under its own
            ' column.
            tmpItemDetail(tmpCount2) = Format(tmpArrayRecords.Fields("dated").Value, "dd-MM-yyyy") : tmpCount2 = tmpCount2 + 1
            If IsDBNull(tmpArrayRecords.Fields("refno").Value) = False Then tmpItemDetail(tmpCount2) = Trim(tmpArrayRecords.Fields("refno").Value)
            tmpCount2 = tmpCount2 + 1
            If IsDBNull(tmpArrayRecords.Fields("pname").Value) = False Then tmpItemDetail(tmpCount2) = tmpArrayRecords.Fields("pname").Value
            tmpCount2 = tmpCount2 + 1
            If IsDBNull(tmpArrayRecords.Fields("Iname").Value) = False Then tmpItemDetail(tmpCount2) = tmpArrayRecords.Fields("Iname").Value
            tmpCount2 = tmpCount2 + 1
            ' The material centre cell exists only when entry 7 is Y; skipping the increment
            ' otherwise keeps later cells aligned with the shorter column set.
            If ReportFilters(7) = "Y" Then
                If IsDBNull(tmpArrayRecords.Fields("mcname").Value) = False Then tmpItemDetail(tmpCount2) = tmpArrayRecords.Fields("mcname").Value
                tmpCount2 = tmpCount2 + 1
            End If
            If ReportFilters(10) = "Y" Then
                ' Each enabled parameter cell shows the name that MasterParameterCode2Name gives
                ' for the stored code.
                If para1EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para1").Value) = False Then tmpPara1 = tmpArrayRecords.Fields("para1").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para1").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("para1").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para2EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para2").Value) = False Then tmpPara2 = tmpArrayRecords.Fields("Para2").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para2").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para2").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para3EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para3").Value) = False Then tmpPara3 = tmpArrayRecords.Fields("Para3").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para3").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para3").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para4EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para4").Value) = False Then tmpPara4 = tmpArrayRecords.Fields("Para4").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para4").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para4").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para5EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para5").Value) = False Then tmpPara5 = tmpArrayRecords.Fields("Para5").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para5").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para5").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para6EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para6").Value) = False Then tmpPara6 = tmpArrayRecords.Fields("Para6").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para6").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para6").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para7EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para7").Value) = False Then tmpPara7 = tmpArrayRecords.Fields("Para7").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para7").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para7").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para8EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para8").Value) = False Then tmpPara8 = tmpArrayRecords.Fields("Para8").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para8").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para8").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para9EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para9").Value) = False Then tmpPara9 = tmpArrayRecords.Fields("Para9").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para9").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para9").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para10EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para10").Value) = False Then tmpPara10 = tmpArrayRecords.Fields("Para10").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para10").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para10").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para11EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para11").Value) = False Then tmpPara11 = tmpArrayRecords.Fields("Para11").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para11").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para11").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
                If para12EnableFlag = True Then
                    If IsDBNull(tmpArrayRecords.Fields("Para12").Value) = False Then tmpPara12 = tmpArrayRecords.Fields("Para12").Value
                    If IsDBNull(tmpArrayRecords.Fields("Para12").Value) = False Then tmpItemDetail(tmpCount2) = MasterData.MasterParameterCode2Name(tmpArrayRecords.Fields("Para12").Value)
                    tmpCount2 = tmpCount2 + 1
                End If
            End If
            ' Footer slots share the column index, so this total lands under Gate Pass Qty.; for
            ' example, rows of 10 and 5.5 leave 15.5 in that slot.
            If IsDBNull(tmpArrayRecords.Fields("challnqty").Value) = False Then
                tmpItemDetail(tmpCount2) = FormatRound(tmpArrayRecords.Fields("challnqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
                Throw_Total_Footer(tmpCount2) = FormatRound(CDbl(Throw_Total_Footer(tmpCount2)) + CDbl(tmpArrayRecords.Fields("challnqty").Value), 2)
            End If
            tmpCount2 = tmpCount2 + 1
            ' The adjustment quantity is shown with its sign flipped: a stored -4 appears as 4 and
            ' is added to the footer as 4.
            tmpItemDetail(tmpCount2) = FormatRound(tmpadjqty * -1, 2)
            If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
            Throw_Total_Footer(tmpCount2) = FormatRound((Throw_Total_Footer(tmpCount2)) + (tmpadjqty * -1), 2)
            tmpCount2 = tmpCount2 + 1
            ' A null pendingqty leaves the cell blank and the footer untouched, but the index
            ' still moves on.
            If IsDBNull(tmpArrayRecords.Fields("pendingqty").Value) = False Then
                tmpItemDetail(tmpCount2) = FormatRound(tmpArrayRecords.Fields("pendingqty").Value, 2)
                If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
                Throw_Total_Footer(tmpCount2) = FormatRound(CDbl(Throw_Total_Footer(tmpCount2)) + CDbl(tmpArrayRecords.Fields("pendingqty").Value), 2)
            End If
            tmpCount2 = tmpCount2 + 1
            If IsDBNull(tmpArrayRecords.Fields("unit").Value) = False Then tmpItemDetail(tmpCount2) = tmpArrayRecords.Fields("unit").Value
            tmpCount2 = tmpCount2 + 1
            If ReportFilters(8) = "Y" Then
                ' Price is clamt divided by challnqty, set only when both exist and challnqty is
                ' non-zero, and it is neither rounded nor totalled: clamt 250 over challnqty 8
                ' gives 31.25.
                If IsDBNull(tmpArrayRecords.Fields("clamt").Value) = False AndAlso IsDBNull(tmpArrayRecords.Fields("challnqty").Value) = False AndAlso CDbl(tmpArrayRecords.Fields("challnqty").Value) <> 0 Then tmpItemDetail(tmpCount2) = (tmpArrayRecords.Fields("clamt").Value / tmpArrayRecords.Fields("challnqty").Value)
                tmpCount2 = tmpCount2 + 1
                ' The Amount cell and its footer use clamt rounded to 2 places; a null clamt
                ' leaves both unchanged.
                If IsDBNull(tmpArrayRecords.Fields("clamt").Value) = False Then
                    tmpItemDetail(tmpCount2) = FormatRound(tmpArrayRecords.Fields("clamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
                    Throw_Total_Footer(tmpCount2) = FormatRound(CDbl(Throw_Total_Footer(tmpCount2)) + CDbl(tmpArrayRecords.Fields("clamt").Value), 2)
                End If
                tmpCount2 = tmpCount2 + 1
            End If
            Dim itm As New ListViewItem(tmpItemDetail)
            ' The tag is a semicolon-separated list. Rows with a non-zero adjustment get a
            ' SaleChallandet or SaleChallanParadet record built from the party, material centre,
            ' filters and refcode. Other rows get vchcode;vchtype;series. Any entry 10 value other
            ' than N selects the Paradet form, which appends the twelve raw para codes.
            If ReportFilters(10) = "N" Then
                If tmpadjqty <> 0 Then itm.Tag = "SaleChallandet" & ";" & tmpArrayRecords.Fields("pname").Value & ";" & "Y" & ";" & tmpArrayRecords.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & tmpArrayRecords.Fields("Iname").Value & ";" & ReportFilters(8) & ";" & tmpArrayRecords.Fields("refcode").Value & ";" Else itm.Tag = tmpArrayRecords.Fields("vchcode").Value & ";" & tmpArrayRecords.Fields("vchtype").Value & ";" & tmpArrayRecords.Fields("series").Value & ";"
            Else
                If tmpadjqty <> 0 Then itm.Tag = "SaleChallanParadet" & ";" & tmpArrayRecords.Fields("pname").Value & ";" & "Y" & ";" & tmpArrayRecords.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & tmpArrayRecords.Fields("iname").Value & ";" & ReportFilters(8) & ";" & tmpArrayRecords.Fields("refcode").Value & ";" & tmpArrayRecords.Fields("para1").Value & ";" & tmpArrayRecords.Fields("para2").Value & ";" & tmpArrayRecords.Fields("para3").Value & ";" & tmpArrayRecords.Fields("para4").Value & ";" & tmpArrayRecords.Fields("para5").Value & ";" & tmpArrayRecords.Fields("para6").Value & ";" & tmpArrayRecords.Fields("para7").Value & ";" & tmpArrayRecords.Fields("para8").Value & ";" & tmpArrayRecords.Fields("para9").Value & ";" & tmpArrayRecords.Fields("para10").Value & ";" & tmpArrayRecords.Fields("para11").Value & ";" & tmpArrayRecords.Fields("para12").Value & ";" Else itm.Tag = tmpArrayRecords.Fields("vchcode").Value & ";" & tmpArrayRecords.Fields("vchtype").Value & ";" & tmpArrayRecords.Fields("series").Value & ";"
            End If
            MastList.Items.Add(itm)

            ' Adjusting vouchers are read from VchItemRef_GatePass (method 2, rectype 14) by refcode
            ' only, with no date or item condition. Each one becomes its own row under the main row.
            If ReportFilters(9) = "Y" Then
                ' One extra query runs per main row, keyed only on that row's refcode.
                Dim tmpArrayRecAdjust As New Recordset
                Dim sqlstradjust As String = ""
                sqlstradjust = "     select vchno as adjvchno,vchcode as adjvchcode,vchtype as adjvchtype,dated as adjdated,mainqty as adjqty,amount as adjamt,(select seriescode from tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as series from VchItemRef_GatePass where method=2 and rectype=14 and refcode=" & tmpArrayRecords.Fields("refcode").Value & ""
                tmpArrayRecAdjust = QueryExecutor.RunSqlQueryReturn(sqlstradjust, 1)
                Do While tmpArrayRecAdjust.EOF = False
                    ' An abort inside the adjustment loop jumps straight to cleanup, skipping the
                    ' remaining adjustments and main records.
                    If AppGlobals.reportAbort = True Then GoTo ReportEnd
                    tmpItemDetail(0) = "" : tmpItemDetail(1) = "" : tmpItemDetail(2) = "" : tmpItemDetail(3) = "" : tmpItemDetail(4) = "" : tmpItemDetail(5) = "" : tmpItemDetail(6) = "" : tmpItemDetail(7) = "" : tmpItemDetail(8) = "" : tmpItemDetail(9) = "" : tmpItemDetail(10) = "" : tmpItemDetail(11) = "" : tmpItemDetail(12) = "" : tmpItemDetail(13) = "" : tmpItemDetail(14) = "" : tmpItemDetail(15) = "" : tmpItemDetail(16) = "" : tmpItemDetail(17) = "" : tmpItemDetail(18) = "" : tmpItemDetail(19) = "" : tmpItemDetail(20) = "" : tmpItemDetail(21) = ""
                    tmpCount2 = 0
                    ' tmpadjqty is reused here for each adjusting voucher; the main row's tag was
                    ' already built from the earlier value.
                    tmpadjdate = "" : tmpadjvchno = "" : tmpadjvchtype = "" : tmpadjqty = 0 : tmpadjamt = 0
                    If IsDBNull(tmpArrayRecAdjust.Fields("adjdated").Value) = False Then tmpadjdate = tmpArrayRecAdjust.Fields("adjdated").Value
                    If IsDBNull(tmpArrayRecAdjust.Fields("adjvchno").Value) = False Then tmpadjvchno = tmpArrayRecAdjust.Fields("adjvchno").Value
                    If IsDBNull(tmpArrayRecAdjust.Fields("adjvchtype").Value) = False Then tmpadjvchtype = tmpArrayRecAdjust.Fields("adjvchtype").Value
                    If IsDBNull(tmpArrayRecAdjust.Fields("adjqty").Value) = False Then tmpadjqty = FormatRound(tmpArrayRecAdjust.Fields("adjqty").Value, 2)
                    If IsDBNull(tmpArrayRecAdjust.Fields("adjamt").Value) = False Then tmpadjamt = tmpArrayRecAdjust.Fields("adjamt").Value
                    ' The blank padding repeats the column build step by step: the four fixed
                    ' columns, material centre, enabled parameters, the three quantities and unit,
                    ' then price and amount. This places the adjustment values in the last four
                    ' columns.
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    If ReportFilters(7) = "Y" Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    If ReportFilters(10) = "Y" Then
                        If para1EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para2EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para3EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para4EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para5EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para6EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para7EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para8EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para9EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para10EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para11EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        If para12EnableFlag = True Then tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    End If
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    If ReportFilters(8) = "Y" Then
                        tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                        tmpItemDetail(tmpCount2) = "" : tmpCount2 = tmpCount2 + 1
                    End If
                    ' The adjusting date is written as the field converts to text, not through the
                    ' dd-MM-yyyy format used on main rows.
                    tmpItemDetail(tmpCount2) = tmpadjdate : tmpCount2 = tmpCount2 + 1
                    ' The Adj. By cell joins the trimmed voucher number and the short name of its
                    ' voucher type with a slash.
                    tmpItemDetail(tmpCount2) = Trim(tmpadjvchno) & "/" & MasterData.Vchtype2ShortName(tmpadjvchtype) : tmpCount2 = tmpCount2 + 1
                    ' The quantity and amount are negated as on the main row and summed into the
                    ' footer slots of the Adj. Qty and Adj. Amt. columns.
                    tmpItemDetail(tmpCount2) = FormatRound(tmpadjqty * -1, 2)
                    If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
                    Throw_Total_Footer(tmpCount2) = FormatRound((Throw_Total_Footer(tmpCount2)) + (tmpadjqty * -1), 2)
                    tmpCount2 = tmpCount2 + 1
                    tmpItemDetail(tmpCount2) = FormatRound((tmpadjamt * -1), 2)
                    If Len(Trim(Throw_Total_Footer(tmpCount2))) = 0 Then Throw_Total_Footer(tmpCount2) = 0
                    Throw_Total_Footer(tmpCount2) = FormatRound((Throw_Total_Footer(tmpCount2)) + (tmpadjamt * -1), 2)
                    tmpCount2 = tmpCount2 + 1
                    Dim itm2 As New ListViewItem(tmpItemDetail)
                    MastList.Items.Add(itm2)
                    ' Every adjustment row is tagged with its own voucher as
                    ' adjvchcode;adjvchtype;series.
                    itm2.Tag = tmpArrayRecAdjust.Fields("adjvchcode").Value & ";" & tmpArrayRecAdjust.Fields("adjvchtype").Value & ";" & tmpArrayRecAdjust.Fields("series").Value & ";"
                    tmpArrayRecAdjust.MoveNext()
                Loop
            End If
            tmpArrayRecords.MoveNext()
        Loop
' Reached after the last record, on abort and from the early reload exit; in each case it leaves
' both flags True and hides the progress bar.
ReportEnd:
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process the hidden progress bar before control returns to the
        ' caller.
        Application.DoEvents()
    End Sub

End Class
