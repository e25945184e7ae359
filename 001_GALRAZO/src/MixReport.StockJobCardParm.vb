' Fills a ListView with a work-order report: one row per voucher, item and para1 value found on
' vchtype 30 voucher lines in a date range, with quantities spread across one column per para3
' value and a row total. StockJobCardParm first turns the ReportFilters choices into a group code
' and loads the parameter configuration for it. It then builds the column headers from that
' configuration and a tran1 query filtered by date, item and MC. For each voucher it finds the
' items on the last parameterized line, and for each para1 value it runs per-size sum queries
' twice: once to test for a nonzero quantity, then again to fill the cells and the running column
' totals in Throw_Total_Footer. The shared flags tmpentercnt and reportAbort and the ByRef
' ReportReload link one run to the next, and QuoteSqlText doubles quote characters in the para1
' and para3 values spliced into quoted SQL literals.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.SQLite
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item scope (ALL, GROUP, ONE, SELECTED or
    ''' CATEGORY), 1 the item group name, 2 the item or category name, 3 the MC scope, 4 the MC
    ''' group name, 5 the MC name, and 6 and 7 the from and to dates. Throw_Total_Footer is indexed
    ''' by column and must have a slot up to the Total Qty. column, because totals are added into it
    ''' in place.
    ''' </summary>
    Public Sub StockJobCardParm(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                               ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                               ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Only EnableJobWorkOut_JobTranfQty is read from these settings, and it only picks which
        ' voucher types go into ExcludeVchtype.
        Dim udtInvJobworkOutDet As ConfigurationInfo.udtInvJobworkOut = AppGlobals.InventorySettings.udtInvJobworkOutDet
        Dim ItemParaConfig As ConfigurationInfo.udtInvParameterSetting

        Dim Sq1, Sq2, Where_Itemstr, Opob_Fld, Sel_Fld, WhereMc As String
        Dim OpQty, Qty, Amount, OpAmount As Double
        Dim ItemGrpRecPart As MasterConfig.udtMasterItemGrp
        Dim RateTyp As Integer
        Dim ParmCode As Long
        Dim Sq As String
        Dim Cnt As Long
        Dim SelectValue As String
        Dim LedgCnt As Long
        Dim Lst_Totals() As String
        Dim Lst As ListViewItem
        Dim FromDate, TDate, MacFilter, ExcludeVchtype As String
        Dim FcTagSum As Double
        Dim TotAmountNet As Double
        Dim FcVchCodeTrail As Long
        Dim FcTrailFudge As Double
        Dim DupVchCode As Long
        Dim ProdLoop As Integer
        Dim RsParmDet As ADODB.Recordset
        Dim Sq4 As String
        Dim RsParmDetr As ADODB.Recordset
        Dim SqParmDet As String

        Dim Rs_Tran2 As Recordset
        Dim SQ3 As String
        Dim itemStock As String
        Dim Rs_Parm1 As Recordset
        Dim Rs_Parm2 As Recordset
        Dim Rs_Parm3 As Recordset
        Dim Rs_Parm4 As Recordset
        Dim Rs_Parm5 As Recordset
        Dim Rs_Tran1 As Recordset
        Dim Rs_Master2 As Recordset
        Dim ItemName As String
        Dim Rs_Tran12 As Recordset
        Dim tmpUnit As String
        Dim sq6 As String
        Dim RsTrain1 As ADODB.Recordset
        Dim Rs_Comarea As ADODB.Recordset
        Dim VchCode As Long
        Dim RsMaster1 As ADODB.Recordset
        Dim RsTrain2 As ADODB.Recordset
        Dim RsMaster11 As ADODB.Recordset
        Dim RsMaster12 As ADODB.Recordset
        Dim ProcessCode As String
        Dim JobVchCode As Long
        Dim McCodeParmnt As String
        Dim RsParmnetr As ADODB.Recordset
        Dim SqParmnetr As String
        Dim RsTrain3 As ADODB.Recordset
        Dim SqTrain3 As String
        Dim RsParmParas As ADODB.Recordset
        Dim Rsparmpara1 As ADODB.Recordset
        Dim WhereMcParmPara As String
        Dim WhereMcqty As String
        Dim FcTot_Body_Tot(,) As Double
        Dim ListColCount As Integer
        ' When RefreshReport is checked and ReportReload is already True, nothing is rebuilt. The
        ' method only sets the same finishing flags as its end and returns, so the list keeps its
        ' current rows.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before the rebuild starts, so the guard above stops the next call that arrives with
        ' RefreshReport checked.
        ReportReload = True
        LableHading.Text = "Item Generated(Work Order)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ClearRptHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            ExcludeVchtype = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            ExcludeVchtype = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        Dim GrpCode As Long
        ' A value of -1 means no group. It is the value spliced into the predefineparameter
        ' queries when no group applies.
        GrpCode = -1
        ' ONE passes the item name in ReportFilters(2) through ms.MasterName2Code and then
        ' ms.MasterCode2ParGrpCode. GROUP passes ReportFilters(1) through ms.MasterName2Code with
        ' GroupType.ParameterGroup.
        If ReportFilters(0) = "ONE" Then
            GrpCode = ms.MasterCode2ParGrpCode(ms.MasterName2Code(ReportFilters(2), GroupType.Item))
        ElseIf ReportFilters(0) = "GROUP" Then
            GrpCode = ms.MasterName2Code(ReportFilters(1), GroupType.ParameterGroup)
        End If

        ' These scopes never match the branches above, so GrpCode is already -1 here; this line
        ' only states it outright.
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
            GrpCode = -1
        End If
        ' Only ParameterConfigType is read from the loaded group. An itemwise group drops back to
        ' -1, so the configuration loaded next and all later predefineparameter lookups use -1.
        ItemGrpRecPart = LoadItemGrpMaster(GrpCode)

        If ItemGrpRecPart.ParameterConfigType = ParameterConfigurationType.Itemwise Then
            GrpCode = -1
        End If
        ' ItemParaConfig drives both the headers and the data pass. SrNo picks the column layout,
        ' Predefine1 = 1 switches the value list to predefineparameter names for GrpCode, and
        ' ParaCaption1 to ParaCaption5 label the columns.
        ItemParaConfig = LoadConfigParameter(GrpCode)

        ' The four fixed columns match data positions 0 to 3, which are filled with the date, the
        ' work order number, the item name and the process name.
        MastList.Columns.Add("Date", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("W/O No", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("style", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)
        RsParmParas = New Recordset
        ' loopV counts the value columns added by whichever layout branch runs. The row buffer
        ' size is derived from it below.
        Dim loopV As Long
        loopV = 0
        Dim sq1para As String
        sq1para = ""
        ' SrNo 1 adds no text columns, only one right-aligned Caption1 column per value name.
        If ItemParaConfig.SrNo = 1 Then
            sq1para = ""
            If ItemParaConfig.Predefine1 = 1 Then
                Sq = "select name as pname from predefineparameter where ItemGrpCode =" & GrpCode & " and parametersrno=1 group by name order by name"

            Else
                Sq = "select distinct para1 as pname from itemparameterdetails order by para1"
            End If
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption1 & "(" & RsParmParas.Fields("pname").Value & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 2 Then
            ' SrNo 2 adds one Caption2 text column, then one Caption1 column per value from the
            ' chosen list.
            sq1para = ",para2"
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            If ItemParaConfig.Predefine1 = 1 Then
                Sq = "select name as pname from predefineparameter where ItemGrpCode =" & GrpCode & " and parametersrno=2 group by name order by name"

            Else
                Sq = "select distinct para1 as pname from itemparameterdetails order by para1"
            End If

            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption1 & "(" & RsParmParas.Fields("pname").Value & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 2 Then
            sq1para = ",para1"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            Sq = "select distinct para2 from itemparameterdetails  order by para2"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption2 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop

        ElseIf ItemParaConfig.SrNo = 3 Then
            ' SrNo 3 is the only layout the data pass fills. Caption1 and Caption2 hold the para1
            ' and para2 names, then one Caption3 column follows per para3 value. Cells are placed
            ' by position, so this list must give the same values in the same order as the two
            ' para3 queries in the data pass.
            sq1para = ",para2,para3"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            If ItemParaConfig.Predefine1 = 1 Then
                ' Ordered by alias, as in both data-pass queries, so the header order and the cell
                ' order agree.
                Sq = "select name as pname from predefineparameter where ItemGrpCode =" & GrpCode & " and parametersrno=3 order by alias"

            Else
                Sq = "select distinct para3 as pname from itemparameterdetails order by para3 "
            End If
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption3 & "(" & RsParmParas.Fields("pname").Value & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 3 Then

        ElseIf ItemParaConfig.SrNo = 4 Then
            ' SrNo 4 adds text columns for Caption2 to Caption4, then one Caption1 column per
            ' distinct para1 code, labelled with the ms.MasterParameterCode2Name result for that
            ' code.
            sq1para = ",para2,para3,para4"
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            Sq = "select distinct para1 from itemparameterdetails order by para1"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption1 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop

        ElseIf ItemParaConfig.SrNo = 4 Then
            sq1para = ",para1,para3,para4"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            Sq = "select distinct para2 from itemparameterdetails order by para2"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption2 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 4 Then
            sq1para = ",para1,para2,para4"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            Sq = "select distinct para3 from itemparameterdetails order by para3"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption3 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 4 Then
            sq1para = ",para1,para2,para3"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            Sq = "select distinct para4 from itemparameterdetails order by para4"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption4 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 5 Then
            sq1para = ",para2,para3,para4,para5"
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption5, 100, HorizontalAlignment.Left)
            Sq = "select distinct para1 from itemparameterdetails order by para1"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption1 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 5 Then
            sq1para = ",para1,para3,para4,para5"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption5, 100, HorizontalAlignment.Left)
            Sq = "select distinct para2 from itemparameterdetails order by para2"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption2 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 5 Then
            sq1para = ",para1,para2,para4,para5"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption5, 100, HorizontalAlignment.Left)
            Sq = "select distinct para3 from itemparameterdetails order by para3"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption3 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 5 Then
            sq1para = ",para1,para2,para3,para5"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption5, 100, HorizontalAlignment.Left)
            Sq = "select distinct para4 from itemparameterdetails order by para4"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption4 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        ElseIf ItemParaConfig.SrNo = 5 Then
            sq1para = ",para1,para2,para3,para4"
            MastList.Columns.Add(ItemParaConfig.ParaCaption1, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption2, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption3, 100, HorizontalAlignment.Left)
            MastList.Columns.Add(ItemParaConfig.ParaCaption4, 100, HorizontalAlignment.Left)
            Sq = "select distinct para5 from itemparameterdetails order by para5"
            RsParmParas = RunSqlQueryReturn(Sq, 1)
            Do While Not RsParmParas.EOF
                loopV = loopV + 1
                MastList.Columns.Add(ItemParaConfig.ParaCaption5 & "(" & ms.MasterParameterCode2Name(RsParmParas.Fields("para5").Value) & ")", 100, HorizontalAlignment.Right)
                RsParmParas.MoveNext()
            Loop
        End If

        ' This closing column receives each row's sum of its size cells, so it sits right after
        ' the last value column.
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        ' ReDim bounds are inclusive, so the buffer gets loopV + 11 slots, more than any layout's
        ' column count. For example, SrNo 3 with 8 sizes has 4 + 2 + 8 + 1 = 15 columns, indices 0
        ' to 14, against a buffer of 0 to 18.
        LedgCnt = loopV + 10

        ReDim Lst_Totals(LedgCnt)
        ' The header shows only the start date ReportFilters(6). It goes through AD2BS when the
        ' company uses BS dates, and is formatted as dd-MM-yyyy otherwise.
        If Comp_CompanyDateType = DateType.BS Then
            Lbl_Header2.Text = "Report Date As On : " & AD2BS(ReportFilters(6))
        Else
            Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        ' Every scope other than ALL and GROUP, including CATEGORY and SELECTED, shows
        ' ReportFilters(2) under the Item Name label.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        Else
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

        End If

        ' The same rule applies to MCs: every scope other than ALL and GROUP shows
        ' ReportFilters(5).
        If ReportFilters(3) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
        Else
            Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
        End If
        Dim mc1para, mc1paraw As String
        If ReportFilters(3) <> "ALL" Then
            mc1para = ",mastercode1"
            mc1paraw = " and ip.mastercode1=itemparameterdetails.mastercode1"
        Else
            mc1para = ""
            mc1paraw = ""
        End If

        RsMaster11 = New Recordset
        RsParmDetr = New Recordset
        ' A tran1 voucher is kept when any of its Vchitemref lines of vchtype 30 in the range
        ' meets the item and MC conditions appended below. The subquery's closing parenthesis is
        ' added only after all of them.
        Sq4 = "select * from tran1 where vchcode in (select distinct vchcode from Vchitemref where vchtype in (30) "

        ' Both bounds are inclusive, and both dates go through FormatDateForQuery before being
        ' spliced in.
        Sq4 = Sq4 & "  and dated >= " & FormatDateForQuery(ReportFilters(6)) & "  and dated <= " & FormatDateForQuery(ReportFilters(7)) & "  "

        If ReportFilters(0) = "ALL" Then
            Sq4 = Sq4 & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The -1 is appended straight after the ItemGroupCodes result, so a non-empty result
            ' must end with a comma; for example, "4,9," becomes "in (4,9,-1)".
            Sq4 = Sq4 & " and  itemcode in (select code from master1 where parentgrp in (" & ItemGroupCodes(ReportFilters(1)) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            Sq4 = Sq4 & " and itemcode = " & ms.MasterName2Code(ReportFilters(2), GroupType.Item) & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem and TempSelectedMC are spliced into the IN lists as they stand, so
            ' they must already be comma-separated codes.
            Sq4 = Sq4 & " and itemcode in ( " & TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Sq4 = Sq4 & " and itemcode in(select mastercode from mastercategory where catecode in (" & ms.MasterName2Code(ReportFilters(2), GroupType.Category) & "))"
        End If
        ' SqParmDet carries the same MC condition on its own, to be appended to the later
        ' Vchitemref queries. It is left empty only for ALL, and that is what the Len(SqParmDet) =
        ' 0 tests below check.
        If ReportFilters(3) = "ALL" Then
            Sq4 = Sq4 & ""
            SqParmDet = ""
        ElseIf ReportFilters(3) = "GROUP" Then
            Sq4 = Sq4 & " and McCode in (select code from master1 where mastertype=11 and parentgrp in (" & mg(ReportFilters(4)) & "-1))"
            ' The mg result gets -1 appended the same way as the item group list above.
            SqParmDet = " and McCode in (select code from master1 where mastertype=11 and parentgrp in (" & mg(ReportFilters(4)) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            Sq4 = Sq4 & " and McCode = " & ms.MasterName2Code(ReportFilters(5), GroupType.MachineGroup) & ""
            SqParmDet = " and McCode = " & ms.MasterName2Code(ReportFilters(5), GroupType.MachineGroup) & ""
        ElseIf ReportFilters(3) = "SELECTED" Then
            Sq4 = Sq4 & " and  McCode in (" & TempSelectedMC & ")"
            SqParmDet = "and  McCode in (" & TempSelectedMC & ")"
        End If
        ' Closes the IN subquery. Sorting by vchno and then dated sets the order of the report
        ' rows.
        Sq4 = Sq4 & " ) order by vchno,dated"

        Dim lastrow As Integer
        lastrow = 0
        Dim RsParmDetrqty As ADODB.Recordset
        Dim RsMaster1s As ADODB.Recordset
        Dim RsParmDet22 As ADODB.Recordset
        Dim RsParmParas2 As ADODB.Recordset
        Dim RsParmParas2a As ADODB.Recordset
        Dim Para3Val As String
        RsParmDet = New Recordset
        RsMaster1 = New Recordset
        RsParmDetrqty = New Recordset
        RsParmParas = New Recordset
        RsParmDet22 = New Recordset
        RsParmParas2a = New Recordset

        ' This is the only query run once per report; every later query runs per voucher, item,
        ' para1 value or size.
        RsParmDet = RunSqlQueryReturn(Sq4, 1)
        Dim McCode As Long
        McCode = -1
        Dim FcTotTotalQty As Long
        Dim FcPrevGrandTotalQty, FcTotTotalNo, FcTotTotalAmt, FcPrevGrandTotalNo, FcPrevGrandTotalAmt As Double
        FcPrevGrandTotalQty = 0
        ' ProgressCounter starts at 1 and is used before it is incremented, so with 4 vouchers the
        ' bar shows 25, 50, 75 and then 100.
        ProgressCounter = 1
        FcPrevGrandTotalNo = 0
        FcPrevGrandTotalAmt = 0
        Dim grandtoatcnt As Boolean
        grandtoatcnt = False
        Dim sqParmPara As String
        While Not RsParmDet.EOF
            ' The flag is checked once per voucher, so it ends the run only after the current
            ' voucher's rows are added.
            If reportAbort = True Then
                Exit While
            End If
            PrgressBar.Value = (ProgressCounter / RsParmDet.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ' The inner query takes the highest itemsrno among this voucher's lines that have a
            ' non-empty Para1. The master1 rows whose code matches an item on that line are then
            ' listed by name.
            SelectValue = "select * from master1 where code in (select distinct itemcode from  Vchitemref where itemsrno in  (select Top 1 itemsrno from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and len(Para1) > 0 order by itemsrno desc) and vchcode  = " & RsParmDet.Fields("vchcode").Value & ") order by name"

            RsMaster1 = RunSqlQueryReturn(SelectValue, 1)
            While Not RsMaster1.EOF
                Dim colct As Integer
                ' The count is read per item, and slots 0 to that count inclusive are cleared,
                ' which stays within the buffer. Skipped size slots are never written, so clearing
                ' keeps them blank instead of holding an earlier row's value.
                colct = MastList.Columns.Count
                Dim pp As Integer
                For pp = 0 To colct
                    Lst_Totals(pp) = ""
                Next

                grandtoatcnt = False
                Cnt = 0
                ' Each distinct para1 on this voucher and item is a candidate row. No MC condition
                ' is applied to this list.
                sqParmPara = "select distinct para1 from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " "
                RsParmParas = RunSqlQueryReturn(sqParmPara, 1)
                Do While Not RsParmParas.EOF
                    McCodeParmnt = ""
                    JobVchCode = 0


                    ' Takes the voucher's itemparameterdetails row with the highest itemsrno; its
                    ' vchcode, vchdate, vchno and processcode feed the row. With no such row
                    ' JobVchCode stays 0, and the para1 value produces no row.
                    SqParmnetr = "select Top 1 * from itemparameterdetails where vchcode = " & RsParmDet.Fields("vchcode").Value & " order by  itemsrno desc "
                    RsParmDetr = RunSqlQueryReturn(SqParmnetr, 1)
                    ' If no row is found, RsParmDetr may still hold the previous row, but it is
                    ' not read because JobVchCode stays 0.
                    If RsParmDetr.RecordCount <> 0 Then


                        ' The row was selected by this voucher's code, so JobVchCode equals it;
                        ' the trimmed text converts implicitly to Long.
                        JobVchCode = Trim(RsParmDetr.Fields("vchcode").Value)
                        McCodeParmnt = RsParmDetr.Fields("processcode").Value
                    End If

                    ' Both sums start at zero for each para1 value: TotAmountNet for the test
                    ' pass, FcTagSum for the row total.
                    FcTagSum = 0
                    TotAmountNet = 0

                    ' The first pass only sums. For any SrNo other than 3, TotAmountNet stays 0,
                    ' so only SrNo 3 produces rows.
                    If ItemParaConfig.SrNo = 1 Then
                    ElseIf ItemParaConfig.SrNo = 3 Then
                        If ItemParaConfig.Predefine1 = 1 Then
                            Sq = "select name as para3 from predefineparameter where ItemGrpCode =" & GrpCode & " and parametersrno=3 order by alias"

                        Else
                            Sq = "select distinct para3 from itemparameterdetails order by para3 "
                        End If
                        ' Predefined names are aliased as para3 so the field lookups below work
                        ' for both value sources.
                        RsParmParas2 = RunSqlQueryReturn(Sq, 1)
                        Do While Not RsParmParas2.EOF
                            OpQty = 0
                            ' Sizes whose name resolves to empty are passed over in both passes,
                            ' so they neither count toward the total nor get a quantity.
                            If Len(ms.MasterParameterCode2Name(RsParmParas2.Fields("para3").Value)) <> 0 Then
                                ' A predefined size is listed by name and stored as its code; any
                                ' other is listed as stored.
                                If ItemParaConfig.Predefine1 = 1 Then
                                    Para3Val = "@#@#@#" & ms.MasterParaName2Code(RsParmParas2.Fields("para3").Value, 3, , GrpCode)
                                Else
                                    Para3Val = RsParmParas2.Fields("para3").Value
                                End If
                                ' The MC condition is appended only when an MC filter is set.
                                If Len(SqParmDet) = 0 Then
                                    ' Sums the positive mainqty on this voucher's lines for the
                                    ' item, para3 and para1. The sum is limited to the itemsrno
                                    ' given by the inner Top 1 query on the same conditions.
                                    itemStock = "select sum(mainqty) a1 from Vchitemref where itemsrno in  (select Top 1 itemsrno from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' ) and vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' and mainqty > 0  "

                                Else
                                    itemStock = "select sum(mainqty) a1 from Vchitemref where itemsrno in  (select Top 1 itemsrno from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' ) and vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' and mainqty > 0   " & SqParmDet & "  "
                                End If

                                RsMaster11 = RunSqlQueryReturn(itemStock, 1)

                                ' A sum over no matching lines is NULL, which leaves OpQty at 0.
                                If Not IsDBNull(RsMaster11.Fields("a1").Value) Then OpQty = RsMaster11.Fields("a1").Value
                                TotAmountNet = TotAmountNet + OpQty
                            End If
                            RsParmParas2.MoveNext()
                        Loop
                    End If


                    ' A row is written only when some size has a quantity and an
                    ' itemparameterdetails row was found.
                    If Not TotAmountNet = 0 Then
                        If JobVchCode <> 0 Then
                            If Comp_CompanyDateType = DateType.BS Then
                                ' The date comes from the itemparameterdetails row, not from
                                ' tran1.
                                Lst_Totals(Cnt) = AD2BS(RsParmDetr.Fields("vchdate").Value)
                            Else
                                Lst_Totals(Cnt) = Format(RsParmDetr.Fields("vchdate").Value, "dd-MM-yyyy")
                            End If

                            Cnt = Cnt + 1
                            Dim StrParmDet As String
                            ' The tran1 lookup only decides whether the work order number is
                            ' shown; the number itself comes from the itemparameterdetails row.
                            StrParmDet = "select * from tran1 where vchcode  = " & JobVchCode & " "
                            RsParmDetrqty = RunSqlQueryReturn(StrParmDet, 1)
                            If RsParmDetrqty.RecordCount <> 0 Then

                                Lst_Totals(Cnt) = Trim(RsParmDetr.Fields("vchno").Value)
                                Cnt = Cnt + 1
                            Else
                                Lst_Totals(Cnt) = ""
                                Cnt = Cnt + 1
                            End If
                            ' The "style" column holds the item's master1 name.
                            Lst_Totals(Cnt) = RsMaster1.Fields("Name").Value
                            Cnt = Cnt + 1
                            ' The process cell stays blank when processcode is empty.
                            If Len(McCodeParmnt) > 0 Then
                                Lst_Totals(Cnt) = ms.MasterCode2Name(McCodeParmnt)
                            Else
                                Lst_Totals(Cnt) = ""
                            End If

                            Cnt = Cnt + 1

                            'parameter1
                            Lst_Totals(Cnt) = ms.MasterParameterCode2Name(RsParmParas.Fields("para1").Value)
                            Cnt = Cnt + 1


                            ' Only the first distinct para2 the query returns is shown, so a para1
                            ' value with several para2 values still gives a single row.
                            If Len(SqParmDet) = 0 Then
                                Sq = "select distinct para2 from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' "
                            Else
                                Sq = "select distinct para2 from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' " & SqParmDet & " "
                            End If
                            RsParmParas2a = RunSqlQueryReturn(Sq, 1)
                            ' A blank para2 still advances Cnt, so the size cells always start at
                            ' index 6.
                            If RsParmParas2a.RecordCount <> 0 Then


                                Lst_Totals(Cnt) = ms.MasterParameterCode2Name(RsParmParas2a.Fields("para2").Value)

                                Cnt = Cnt + 1
                            Else
                                Lst_Totals(Cnt) = ""
                                Cnt = Cnt + 1
                            End If
                            FcPrevGrandTotalQty = 0
                            FcPrevGrandTotalNo = 0
                            FcPrevGrandTotalAmt = 0
                            ' The second pass repeats the first pass's queries, so the same OpQty
                            ' values reach the cells. Footer totals are written only here, so
                            ' candidate rows that failed the test add nothing.
                            If ItemParaConfig.SrNo = 1 Then
                            ElseIf ItemParaConfig.SrNo = 3 Then
                                If ItemParaConfig.Predefine1 = 1 Then
                                    Sq = "select name as para3 from predefineparameter where ItemGrpCode =" & GrpCode & " and parametersrno=3 order by alias"

                                Else
                                    Sq = "select distinct para3 from itemparameterdetails order by para3 "
                                End If
                                ' This list must match the header's para3 columns one for one,
                                ' because each value, even a skipped one, takes one slot.
                                RsParmParas2 = RunSqlQueryReturn(Sq, 1)
                                Do While Not RsParmParas2.EOF
                                    OpQty = 0
                                    If Len(ms.MasterParameterCode2Name(RsParmParas2.Fields("para3").Value)) <> 0 Then
                                        If ItemParaConfig.Predefine1 = 1 Then
                                            Para3Val = "@#@#@#" & ms.MasterParaName2Code(RsParmParas2.Fields("para3").Value, 3, , GrpCode)
                                        Else
                                            Para3Val = RsParmParas2.Fields("para3").Value
                                        End If
                                        If Len(SqParmDet) = 0 Then
                                            itemStock = "select sum(mainqty) a1 from Vchitemref where itemsrno in  (select Top 1 itemsrno from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' ) and vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' and mainqty > 0  "

                                        Else
                                            itemStock = "select sum(mainqty) a1 from Vchitemref where itemsrno in  (select Top 1 itemsrno from Vchitemref where vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' ) and vchcode  = " & RsParmDet.Fields("vchcode").Value & " and itemcode = " & RsMaster1.Fields("code").Value & " and para3 = '" & QuoteSqlText(Para3Val) & "' and Para1 = '" & QuoteSqlText(RsParmParas.Fields("para1").Value) & "' and mainqty > 0   " & SqParmDet & "  "
                                        End If
                                        ' This query matches the one in the first pass, so the
                                        ' sizes whose sums made TotAmountNet nonzero fill cells
                                        ' here.
                                        RsMaster11 = RunSqlQueryReturn(itemStock, 1)
                                        If Not IsDBNull(RsMaster11.Fields("a1").Value) Then OpQty = RsMaster11.Fields("a1").Value


                                        ' Size cells start right after the para1 and para2 cells,
                                        ' at index 6. This follows the header order: four fixed
                                        ' columns, Caption1, Caption2, then the para3 value
                                        ' columns. A para3 value whose name is empty keeps its cell
                                        ' blank, and Cnt still advances past it.
                                        Lst_Totals(Cnt) = OpQty
                                        ' The slot is blank for the first row that reaches it, and
                                        ' 0 is put in first so the addition below has a number.
                                        If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                            Throw_Total_Footer(Cnt) = 0
                                        End If
                                        ' Footer totals are kept as strings rounded to two places,
                                        ' and each addition converts the text back to a number:
                                        ' "12.00" plus 3 gives "15.00".
                                        Throw_Total_Footer(Cnt) = FormatNumber(Throw_Total_Footer(Cnt) + OpQty, 2)

                                        ' FcTagSum gathers only the sizes with a non-empty name,
                                        ' matching the cells that were written.
                                        FcTagSum = FcTagSum + OpQty

                                        Cnt = Cnt + 1
                                    Else
                                        ' A skipped size still takes its column slot, so later
                                        ' sizes stay under their own headers.
                                        Cnt = Cnt + 1
                                    End If
                                    RsParmParas2.MoveNext()
                                Loop
                            End If

                            ' The total lands right after the last size slot; with 8 sizes that is
                            ' index 6 + 8 = 14, the Total Qty. column.
                            Lst_Totals(Cnt) = FcTagSum
                            ' The total column has its own footer total, seeded and added the same
                            ' way as the size columns.
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = FormatNumber(Throw_Total_Footer(Cnt) + FcTagSum, 2)
                            FcTagSum = 0
                            ' Cnt returns to 0 so the next para1 row starts again at the Date
                            ' column.
                            Cnt = 0
                            ' The item is built from the whole buffer, which has more slots than
                            ' there are columns.
                            Lst = New ListViewItem(Lst_Totals)
                            ' The tag holds the tran1 voucher's code, type and series, each
                            ' followed by a semicolon, for example "105;30;2;".
                            Lst.Tag = RsParmDet.Fields("Vchcode").Value & ";" & RsParmDet.Fields("vchtype").Value & ";" & RsParmDet.Fields("SeriesCode").Value & ";"
                            MastList.Items.Add(Lst)
                        End If
                    End If
                    ' The next para1 value reuses the same buffer, and every slot written above is
                    ' written again for it.
                    RsParmParas.MoveNext()
                Loop
                RsMaster1.MoveNext()
            End While
            RsParmDet.MoveNext()
        End While
        ' These are the same flags the early exit sets, and reportAbort is left True when the
        ' method returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal; for example,
    ''' 5'6 becomes 5''6. The value goes through Convert.ToString first, so any object can be
    ''' passed.
    ''' </summary>
    Private Function QuoteSqlText(ByVal Value As Object) As String
        Return Replace(Convert.ToString(Value), "'", "''")
    End Function

End Class
