' Builds a pivoted pendency grid in a ListView for one job card, where each row is a tracking ID
' (with its parameter values if a parameter mode is chosen) and each product-group column shows
' Pending or Done. Data comes from a grouped query over vchitemref, goes through the temporary
' ReportData table where parameter codes become names, and comes back out sorted for the pivot.
' ReportFilters supplies the voucher code (index 0), the job card label (1) and the parameter mode
' (2). The mode string picks the grouping fields, the extra columns and the ColTitle slots, so
' those branches must stay in step. The ReportState flags and the progress bar are shared with the
' caller and are reset at Exit_Sub on each normal or early exit.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportReload is ByRef, so the caller sees it set to True after the first pass, and a later
    ''' call with RefreshReport ticked takes the early exit instead of rebuilding.
    ''' </summary>
    Public Sub loadProcessWisePendency_2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                                    ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim mExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim mMasterFunctions As GALRAZO.MasterService = AppGlobals.MasterData
        Dim Show_Progress As Long
        Dim LstList As ListViewItem
        ' When the refresh box is ticked and a load already ran, the call only raises the abort
        ' flag, which the second loop checks on every record, and then leaves without touching the
        ' grid.
        If RefreshReport.Checked And ReportReload Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo Exit_Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Process Wise Pendency"
        ' Items and columns are cleared before rebuilding because the column set depends on the
        ' parameter mode and on the current master list.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        load_MasterPage(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim mParaGroupByFieldsTmp As String = ""
        Dim mParaGroupByFieldsTmp2 As String = ""
        Dim mParaGroupByFieldsReportData As String = ""
        Dim mParaGroupByFieldsTmp3 As String = ""
        ' Each branch sets four matching pieces: the para columns grouped from vchitemref, their
        ' sort order, the ReportData fields F4–F8 that hold their names, and the leading list
        ' columns. If the mode matches none of the five strings, all four stay empty and no
        ' parameter column is added.
        If ReportFilters(2) = "All Parameter" Then
            mParaGroupByFieldsTmp = ",para1,para2,para3,para4,para5"
            mParaGroupByFieldsTmp2 = " order by para1,para2,para3,para4,para5,t1"
            mParaGroupByFieldsReportData = ",F4,F5,F6,F7,F8"
            mParaGroupByFieldsTmp3 = " order by F4,F5,F6,F7,F8,F1"
            MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Parameter 1" Then
            mParaGroupByFieldsTmp = ",para1"
            mParaGroupByFieldsTmp2 = " order by para1,t1"
            mParaGroupByFieldsReportData = ",F4"
            mParaGroupByFieldsTmp3 = " order by F4,F1"
            MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Parameter 2" Then
            mParaGroupByFieldsTmp = ",para2"
            mParaGroupByFieldsTmp2 = " order by para2,t1"
            mParaGroupByFieldsReportData = ",F5"
            mParaGroupByFieldsTmp3 = " order by F5,F1"
            MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Parameter 3" Then
            mParaGroupByFieldsTmp = ",para3"
            mParaGroupByFieldsTmp2 = " order by para3,t1"
            mParaGroupByFieldsReportData = ",F6"
            mParaGroupByFieldsTmp3 = " order by F6,F1"
            MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Parameter 4" Then
            mParaGroupByFieldsTmp = ",para4"
            mParaGroupByFieldsTmp2 = " order by para4,t1"
            mParaGroupByFieldsReportData = ",F7"
            mParaGroupByFieldsTmp3 = " order by F7,F1"
            MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(2) = "Parameter 5" Then
            mParaGroupByFieldsTmp = ",para5"
            mParaGroupByFieldsTmp2 = " order by para5,t1"
            mParaGroupByFieldsReportData = ",F8"
            mParaGroupByFieldsTmp3 = " order by F8,F1"
            MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)
        End If
        ' Tracking ID always follows the parameter columns, and the pivot below writes into the
        ' same positions, so the column order and the ColTitle indices must match.
        MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
        Dim v As String
        Dim MastRs As New ADODB.Recordset
        Dim v2 As String
        Dim TmpReportRs As New ADODB.Recordset
        Dim ProdCount As Integer = 0
        ' Adds one column per master1 entry of type 207, sorted by name; these headers are later
        ' matched by exact text against PName to place each status.
        v = " select name from master1 where mastertype=207 order by name"
        MastRs = mExecuteQuery.RunSqlQueryReturn(v, 1)
        While (MastRs.EOF = False)
            MastList.Columns.Add(MastRs.Fields("Name").Value, 100, HorizontalAlignment.Left)
            ProdCount = ProdCount + 1
            MastRs.MoveNext()
        End While
        ' ColTitle gets ProdCount + 8 slots because a VB array bound is the upper index. With 3
        ' product columns the bound is 10 (11 slots) while the grid has at most 3 + 6 = 9 columns,
        ' so the clearing loops that run to Columns.Count stay inside the array.
        ProdCount = ProdCount + 7
        Dim ColTitle(ProdCount) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The header shows filter 1, while the query below filters by Val of filter 0; Val turns a
        ' non-numeric value into 0.
        Lbl_Header4.Text = " Job Card No = '" & ReportFilters(1) & "'"
        Dim v3 As String
        ' The outer query sums per tracking ID, product group and selected parameters; the vbTab
        ' only acts as whitespace before from.
        v2 = "select t1,PName " & mParaGroupByFieldsTmp & ",sum(mQty) as Qty,sum(mAdjQty) as Aqty" & vbTab & "from ("
        v2 = v2 & "select refcode " & mParaGroupByFieldsTmp & ",t1"
        ' PName is the name of the parent group of the item in v4, found through two lookups in
        ' master1.
        v2 = v2 & ",(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=vchitemref.v4)) as PName"
        ' mQty and mAdjQty are correlated subtotals over every vchitemref row with the same
        ' refcode, method 1 and method 2 respectively, not only the current row.
        v2 = v2 & ",(select sum(vir.mainqty) from vchitemref as vir where vir.refcode=vchitemref.refcode and method=1 ) as mQty"
        v2 = v2 & ",(select sum(vir.mainqty) from vchitemref as vir where vir.refcode=vchitemref.refcode and method=2 ) as mAdjQty"
        v2 = v2 & " from vchitemref where vchtype=30 and method=1 and vchcode=" & Val(ReportFilters(0)) & " "
        v2 = v2 & " ) as  V "
        v2 = v2 & " group by t1,PName" & mParaGroupByFieldsTmp & " " & mParaGroupByFieldsTmp2 & ""
        MastRs = mExecuteQuery.RunSqlQueryReturn(v2, 1)
        v3 = ""
        ' ReportData is reached through the Tmp executor methods and is emptied first, so the
        ' second query aggregates only this run's rows.
        mExecuteQuery.RunTmpSqlQueryExecute("delete from ReportData", 1)
        Show_Progress = 1
        While Not MastRs.EOF
            ' Show_Progress starts at 1, so with 4 records the bar shows 25, 50, 75 and 100; the
            ' percentage uses RecordCount of the open recordset.
            PrgressBar.Value = CInt((Show_Progress / MastRs.RecordCount) * 100)
            Show_Progress = Show_Progress + 1

            ' Each insert fills all twenty fields: F1 tracking ID, F2 group name, F3 quantity,
            ' F4–F8 parameter names, F9 adjusted quantity and F10–F20 blank. Values are written as
            ' quoted text with single quotes doubled.
            v3 = " insert into ReportData ([F1],[F2],[F3],[F4],[F5],[F6],[F7],[F8],[F9],[F10],[F11],[F12],[F13],[F14],[F15],[F16],[F17],[F18],[F19],[F20]) values ( "
            v3 = v3 & "'" & Replace(MastRs.Fields("t1").Value & "", "'", "''") & "',"
            v3 = v3 & "'" & Replace(MastRs.Fields("PName").Value & "", "'", "''") & "',"
            v3 = v3 & "'" & CDbl(MastRs.Fields("Qty").Value) & "',"
            ' Only the selected parameter's slot gets a name from MasterParameterCode2Name, and
            ' the other slots get empty strings, so every field keeps its position in the value
            ' list.
            If ReportFilters(2) = "All Parameter" Then
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para1").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para2").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para3").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para4").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para5").Value & ""), "'", "''") & "',"
            ElseIf ReportFilters(2) = "Parameter 1" Then
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para1").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
            ElseIf ReportFilters(2) = "Parameter 2" Then
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para2").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
            ElseIf ReportFilters(2) = "Parameter 3" Then
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para3").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
            ElseIf ReportFilters(2) = "Parameter 4" Then
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para4").Value & ""), "'", "''") & "',"
                v3 = v3 & "'" & "" & "',"
            ElseIf ReportFilters(2) = "Parameter 5" Then
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & "" & "',"
                v3 = v3 & "'" & Replace(mMasterFunctions.MasterParameterCode2Name(MastRs.Fields("para5").Value & ""), "'", "''") & "',"
            End If
            ' A null adjusted sum, where a refcode has no method 2 row, is stored as 0, so it
            ' later reads as Pending.
            If IsDBNull(MastRs.Fields("Aqty").Value) = False Then
                v3 = v3 & "'" & CDbl(MastRs.Fields("Aqty").Value) & "',"
            Else
                v3 = v3 & "'" & CDbl(Val(0)) & "',"
            End If
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "',"
            v3 = v3 & "'" & "" & "')"

            mExecuteQuery.RunTmpSqlQueryExecute(v3, 1)
            MastRs.MoveNext()
        End While

        ' Regroups ReportData by tracking ID, group name and parameter names, so codes that map to
        ' the same name fall into one row. It orders by parameters and then tracking ID, so the
        ' records for each pivot key arrive as one consecutive run.
        v2 = "select f1,f2 " & mParaGroupByFieldsReportData & ",sum(f3) as Qty ,sum(f9) as AQty from reportdata group by f1,f2" & mParaGroupByFieldsReportData & " " & mParaGroupByFieldsTmp3 & ""
        Dim RowFlag As Integer = 0
        Dim jj As Integer = 0
        Dim ParaStr As String = ""
        ' Sentinel marking that no key has been seen yet, which is true only for the first record.
        Dim ParaStrTmp As String = "-99999999"
        Show_Progress = 1
        MastRs = mExecuteQuery.RunTmpSqlQueryReturn(v2, 1)
        While Not MastRs.EOF
            ' Abort is checked only in this loop, and the jump skips adding the row being built.
            ' This method never clears the flag itself, so a run that starts with it raised shows
            ' no rows.
            If ReportState.reportAbort Then GoTo Exit_Sub
            PrgressBar.Value = CInt((Show_Progress / MastRs.RecordCount) * 100)
            Show_Progress = Show_Progress + 1

            ' On the first record every slot is set to an empty string before any row is built.
            If ParaStrTmp = "-99999999" Then
                For i As Integer = 0 To MastList.Columns.Count
                    ColTitle(i) = ""
                Next
            End If

            If ReportFilters(2) = "All Parameter" Then
                ' The pivot key joins the tracking ID and the shown parameter names with Æ; a
                ' change in it means the previous grid row is complete.
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F4").Value & "Æ" & MastRs.Fields("F5").Value & "Æ" & MastRs.Fields("F6").Value & "Æ" & MastRs.Fields("F7").Value & "Æ" & MastRs.Fields("F8").Value & "Æ"
            ElseIf ReportFilters(2) = "Parameter 1" Then
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F4").Value & "Æ"
            ElseIf ReportFilters(2) = "Parameter 2" Then
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F5").Value & "Æ"
            ElseIf ReportFilters(2) = "Parameter 3" Then
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F6").Value & "Æ"
            ElseIf ReportFilters(2) = "Parameter 4" Then
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F7").Value & "Æ"
            ElseIf ReportFilters(2) = "Parameter 5" Then
                ParaStr = MastRs.Fields("F1").Value & "Æ" & MastRs.Fields("F8").Value & "Æ"
            End If

            ' On a key change, the item built from the previous record, which holds all statuses
            ' gathered for that key, is added, and the slots are cleared for the next key.
            If ParaStrTmp <> ParaStr And ParaStrTmp <> "-99999999" Then
                MastList.Items.Add(LstList)
                RowFlag = 0
                For i As Integer = 0 To MastList.Columns.Count
                    ColTitle(i) = ""
                Next
            End If
            ParaStrTmp = ParaStr
            jj = 0
            ' Parameter values go into the leading slots in the same order as their columns,
            ' followed by the tracking ID, so jj ends as the index of the first product column.
            If ReportFilters(2) = "All Parameter" Then
                If IsDBNull(MastRs.Fields("F4").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F4").Value)
                jj = jj + 1
                If IsDBNull(MastRs.Fields("F5").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F5").Value)
                jj = jj + 1
                If IsDBNull(MastRs.Fields("F6").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F6").Value)
                jj = jj + 1
                If IsDBNull(MastRs.Fields("F7").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F7").Value)
                jj = jj + 1
                If IsDBNull(MastRs.Fields("F8").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F8").Value)
                jj = jj + 1
            ElseIf ReportFilters(2) = "Parameter 1" Then
                If IsDBNull(MastRs.Fields("F4").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F4").Value)
                jj = jj + 1
            ElseIf ReportFilters(2) = "Parameter 2" Then
                If IsDBNull(MastRs.Fields("F5").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F5").Value)
                jj = jj + 1
            ElseIf ReportFilters(2) = "Parameter 3" Then
                If IsDBNull(MastRs.Fields("F6").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F6").Value)
                jj = jj + 1
            ElseIf ReportFilters(2) = "Parameter 4" Then
                If IsDBNull(MastRs.Fields("F7").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F7").Value)
                jj = jj + 1
            ElseIf ReportFilters(2) = "Parameter 5" Then
                If IsDBNull(MastRs.Fields("F8").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F8").Value)
                jj = jj + 1
            End If
            If IsDBNull(MastRs.Fields("F1").Value) = False Then ColTitle(jj) = CStr(MastRs.Fields("F1").Value)
            jj = jj + 1
            Dim MadeIn As Integer
            MadeIn = jj
            ' Scans the product columns for the one whose header equals F2; if none matches, the
            ' record adds no status. For example, records (T1, A, AQty 0), (T1, B, AQty 5) and
            ' (T2, A, 0) give row T1 with A Pending and B Done, then row T2 with A Pending.
            For i As Integer = MadeIn To MastList.Columns.Count - 1
                If MastList.Columns(i).Text = MastRs.Fields("F2").Value Then
                    Dim tmpmainQty As Double = Val(0)
                    If IsDBNull(MastRs.Fields("AQty").Value) = False Then tmpmainQty = CDbl(MastRs.Fields("AQty").Value)
                    ' Any nonzero adjusted quantity, positive or negative, counts as Done.
                    If tmpmainQty = 0 Then
                        ColTitle(i) = "Pending"
                    Else
                        ColTitle(i) = "Done"
                    End If
                End If
            Next

            ' A new item is built from the accumulated slots on every record, so the last item for
            ' a key carries every status of that key.
            LstList = New ListViewItem(ColTitle)
            RowFlag = 1
            MastRs.MoveNext()
        End While
        ' The last key never sees a change, so its item is added here; RowFlag stays 0 when the
        ' query returned no rows.
        If RowFlag = 1 Then
            MastList.Items.Add(LstList)
        End If
' Normal completion and both jumps land here, leaving the flags raised and the bar hidden.
Exit_Sub:
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
