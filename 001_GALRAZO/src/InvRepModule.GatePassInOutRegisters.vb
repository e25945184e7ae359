' Builds the gate pass out and gate pass in registers in a ListView. The out register reads tran1
' vouchers of type 29 and the in register reads type 28, each adding per-voucher sums and lookups
' from tran2 and master1. Both methods run the same steps: skip the load when refresh is checked
' and a load already ran, then set the heading and header labels and add columns according to the
' "Y" flags in ReportFilters. They then build the SQL from the party, series and date filters and
' add one row per voucher, adding Qty and Amount into Throw_Total_Footer. A cell's index is also
' the index of its footer total, so the fill code must write cells in the order the columns were
' added. ReportState.reportAbort is read on every row to stop early, and it is set True together
' with tmpentercnt on every exit, which also hides the progress bar.
Imports ADODB

Partial Public Class InvRepModule
    ''' <summary>
    ''' ReportFilters holds: 0 the party selection mode, 1 the group names, 2 the party name, 3 the
    ''' series name, 4 and 5 the from and to dates, and 6 the master1 column shown as party name.
    ''' Entries 7, 8 and 9 are the "Y" flags for Location, Amount and the two party document
    ''' columns. SelectedMaster(1) is placed inside an SQL "in ( )" list as it stands, so for
    ''' SELECTED it must be a comma-separated list of codes.
    ''' </summary>
    Public Sub loadGatePassOutRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TmpRecCnt As Long
        ' With refresh checked, a call after a load has already run only resets the abort state
        ' and the progress bar, and leaves the list and the footer totals as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before loading begins, so that the next call with refresh checked takes the
            ' branch above.
            ReportReload = True
            LableHading.Text = "Gate Pass Out Register"
            ' Columns are cleared as well as items because the column set depends on the flags and
            ' is rebuilt below.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            ' Called before Lbl_Header4 and Lbl_Header5 are set, so the series and date texts
            ' written below are the ones those two labels keep.
            Call CMP_HEADER(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            ' Header dates use ReportFormatDate when the company date type is DateTypeInterval and
            ' dd-MM-yyyy otherwise. Each row's date cell follows the same rule.
            If ReportState.Comp_CompanyDateType = DateTypeInterval Then
                Lbl_Header5.Text = "From : " & ReportFormatDate(ReportFilters(4)) & " To : " & ReportFormatDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            ' The column order fixes the cell order in the row loop and the footer index of each
            ' total. With Location and the party document columns both on, Qty is column 7, Unit 8
            ' and Amount 9. With both off, Qty is 4, Unit 5 and Amount 6.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 80, HorizontalAlignment.Left)
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Party Document No.", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Document Date", 150, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Item Description", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' Column_data is reused for every row. Slots 0 to 10 are blanked per row, which covers
            ' the widest layout of ten columns, indexes 0 to 9.
            Dim Column_data(50) As String, ListItm As ListViewItem, LoopCounter As Double = 0
            Call MastListData("GatePassOutRegister", MastList)
            ' Each result row is one voucher. Quantity and amount are summed over all of the
            ' voucher's tran2 lines, while unit and item description come from a single line
            ' picked by top 1.
            Dim SQuery As String = "select seriescode,dated,vchno,vchtype,vchcode,t1 as party_docno, dated as part_date,"
            ' ReportFilters(6) goes into the SQL as a column name of master1, not as a value, so
            ' it chooses which master field is shown as the party name.
            SQuery = SQuery & " (select " & ReportFilters(6) & " from master1 as m where m.code=tran1.v1) as party_name,"
            SQuery = SQuery & " (select name from master1 as m where m.code=tran1.v2) as location, "
            SQuery = SQuery & " (select sum(v1) from tran2 as t where t.vchcode=tran1.vchcode) as qty,"
            SQuery = SQuery & " (select name from master1 where code in(select  top 1  v4 from tran2 as t where t.vchcode=tran1.vchcode)) as unit,"
            SQuery = SQuery & " (select sum(v11) from tran2 as t where t.vchcode=tran1.vchcode) as amt,"
            SQuery = SQuery & " (select top 1 t1 from tran2 as t where t.vchcode=tran1.vchcode) as item_desc "
            ' Only voucher type 29 is read, and the series lookup below passes the same 29.
            SQuery = SQuery & " from tran1 where vchtype = " & 29 & ""
            ' The party filter applies to tran1.v1. ALL adds nothing, and a mode not listed here
            ' also adds nothing.
            If ReportFilters(0) = "ONE" Then
                ' The 2 passed here matches the mastertype=2 used in the GROUP branch.
                SQuery = SQuery & " and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
            ElseIf ReportFilters(0) = "ALL" Then
                SQuery = SQuery & " "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The helper's text is followed directly by -1 inside "in ( )", so the text must
                ' be empty or end with a comma. An empty result gives "parentgrp in (-1)".
                SQuery = SQuery & " and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertStringToModuleLevelAdv(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQuery = SQuery & " and v1 in (" & SelectedMaster(1) & ")"
            End If
            ' "--All Series--" adds no series condition.
            If ReportFilters(3) = "--All Series--" Then
                SQuery = SQuery & ""
            Else
                SQuery = SQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 29) & "  "
            End If
            ' Both date bounds are inclusive and are formatted by FormatDBDateTime before going
            ' into the SQL text.
            SQuery = SQuery & " and dated >= " & FormatDBDateTime(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(5)), 0, False) & "  "
            ' Rows come out by date, then by vchcode within a date.
            SQuery = SQuery & "  order by dated,vchcode"
            Dim RSTemp As New Recordset
            ' Starting the count at 1 makes the bar reach 100 on the last row. With 4 rows it
            ' shows 25, 50, 75 and 100.
            RSTemp = AppGlobals.RunSqlQueryReturn(SQuery, 1) : TmpRecCnt = 1
            Do While RSTemp.EOF = False
                ' An abort stops reading but keeps the rows already added, so the footer totals
                ' then cover only those rows.
                If ReportState.reportAbort = True Then Exit Do
                PrgressBar.Value = (TmpRecCnt / RSTemp.RecordCount) * 100 : TmpRecCnt = TmpRecCnt + 1
                Column_data(0) = "" : Column_data(1) = "" : Column_data(2) = "" : Column_data(3) = "" : Column_data(4) = "" : Column_data(5) = ""
                Column_data(6) = "" : Column_data(7) = "" : Column_data(8) = "" : Column_data(9) = "" : Column_data(10) = ""
                ' LoopCounter is the write position. Each cell advances it by one, and an optional
                ' cell advances it only when its column exists.
                LoopCounter = 0
                If ReportState.Comp_CompanyDateType = DateTypeInterval Then
                    Column_data(LoopCounter) = ReportFormatDate(RSTemp.Fields("dated").Value)
                Else
                    Column_data(LoopCounter) = Format(RSTemp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ' The voucher number is trimmed. Date and number always take slots 0 and 1.
                LoopCounter = LoopCounter + 1 : Column_data(LoopCounter) = Trim(RSTemp.Fields("vchno").Value) : LoopCounter = LoopCounter + 1
                If ReportFilters(7) = "Y" Then
                    ' Convert.ToString turns a null location into an empty string, so a voucher
                    ' without a location still gets its cell.
                    Column_data(LoopCounter) = Convert.ToString(RSTemp.Fields("location").Value) : LoopCounter = LoopCounter + 1
                End If
                Column_data(LoopCounter) = RSTemp.Fields("party_name").Value : LoopCounter = LoopCounter + 1
                If ReportFilters(9) = "Y" Then
                    ' The party document number and date take two cells only when ReportFilters(9)
                    ' is "Y", matching the two columns added above.
                    Column_data(LoopCounter) = RSTemp.Fields("party_docno").Value : LoopCounter = LoopCounter + 1
                    Column_data(LoopCounter) = RSTemp.Fields("part_date").Value : LoopCounter = LoopCounter + 1
                End If
                Column_data(LoopCounter) = RSTemp.Fields("item_desc").Value : LoopCounter = LoopCounter + 1
                Column_data(LoopCounter) = Fn_Decimal_Currency(RSTemp.Fields("qty").Value, InventorySettings.QtyDecimal)
                ' An empty footer slot is first seeded with 0 so that CDbl gets a number. Example:
                ' an empty slot and a qty of 12.5 give 12.5, and a next row with qty 3 gives 15.5.
                If Len(Trim(Throw_Total_Footer(LoopCounter))) = 0 Then Throw_Total_Footer(LoopCounter) = 0
                Throw_Total_Footer(LoopCounter) = ConvDec(CDbl(Throw_Total_Footer(LoopCounter)) + CDbl(RSTemp.Fields("qty").Value), 2)
                LoopCounter = LoopCounter + 1 : Column_data(LoopCounter) = RSTemp.Fields("unit").Value : LoopCounter = LoopCounter + 1
                If ReportFilters(8) = "Y" Then
                    ' The amount cell uses the company currency decimals, but the footer total is
                    ' kept with 2 places, like the quantity total.
                    Column_data(LoopCounter) = ConvDec(RSTemp.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(LoopCounter))) = 0 Then Throw_Total_Footer(LoopCounter) = 0
                    Throw_Total_Footer(LoopCounter) = ConvDec(CDbl(Throw_Total_Footer(LoopCounter)) + CDbl(RSTemp.Fields("amt").Value), 2) : LoopCounter = LoopCounter + 1
                End If
                ListItm = New ListViewItem(Column_data)
                ' The Tag is "vchcode;vchtype;seriescode;" with a trailing separator, so splitting
                ' it on ";" yields an empty fourth part.
                ListItm.Tag = RSTemp.Fields("Vchcode").Value & ";" & RSTemp.Fields("vchtype").Value & ";" & RSTemp.Fields("SeriesCode").Value & ";"
                MastList.Items.Add(ListItm)
                RSTemp.MoveNext()
            Loop
            ' Reached after a normal end or an abort, so the recordset is closed in both cases.
            RSTemp.Close()
        End If
        ' Reached on both branches. reportAbort is left True here, so the next load needs it
        ' cleared first, or its loop stops on the first row.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Follows the same steps as loadGatePassOutRegister, but for gate pass in vouchers of type 28
    ''' and with "GatePassRegister" as the MastListData key. ReportFilters and SelectedMaster have
    ''' the same layout as in the out register.
    ''' </summary>
    Public Sub loadGatePassRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TmpRecCnt As Long
        ' The same refresh shortcut as the out register: a repeat call with refresh checked keeps
        ' the current list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Gate Pass In Register"
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            Call CMP_HEADER(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            If ReportState.Comp_CompanyDateType = DateTypeInterval Then
                Lbl_Header5.Text = "From : " & ReportFormatDate(ReportFilters(4)) & " To : " & ReportFormatDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 80, HorizontalAlignment.Left)
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Party Document No.", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Document Date", 150, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Item Description", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' The same 51-slot row buffer and write position as the out register, blanked in slots
            ' 0 to 10 for each row.
            Dim Column_data(50) As String, ListItm As ListViewItem, LoopCounter As Double = 0
            Call MastListData("GatePassRegister", MastList)
            Dim SQuery As String = "select seriescode,dated,vchno,vchtype,vchcode,t1 as party_docno, dated as part_date,"
            SQuery = SQuery & " (select " & ReportFilters(6) & " from master1 as m where m.code=tran1.v1) as party_name,"
            SQuery = SQuery & " (select name from master1 as m where m.code=tran1.v2) as location, "
            SQuery = SQuery & " (select sum(v1) from tran2 as t where t.vchcode=tran1.vchcode) as qty,"
            SQuery = SQuery & " (select name from master1 where code in(select Top 1 v4 from tran2 as t where t.vchcode=tran1.vchcode)) as unit,"
            SQuery = SQuery & " (select sum(v11) from tran2 as t where t.vchcode=tran1.vchcode) as amt,"
            SQuery = SQuery & " (select Top 1 t1 from tran2 as t where t.vchcode=tran1.vchcode ) as item_desc "
            ' Type 28 here and in the series lookup below must stay equal, or a named series
            ' matches no vouchers.
            SQuery = SQuery & " from tran1 where vchtype = " & 28 & ""
            If ReportFilters(0) = "ONE" Then
                SQuery = SQuery & " and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
            ElseIf ReportFilters(0) = "ALL" Then
                SQuery = SQuery & " "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The same rule as the out register: the helper's text must be empty or end with a
                ' comma, because -1 follows it directly.
                SQuery = SQuery & " and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertStringToModuleLevelAdv(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                SQuery = SQuery & " and v1 in (" & SelectedMaster(1) & ")"
            End If
            If ReportFilters(3) = "--All Series--" Then
                SQuery = SQuery & ""
            Else
                SQuery = SQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 28) & "  "
            End If
            ' Inclusive date bounds, as in the out register.
            SQuery = SQuery & " and dated >= " & FormatDBDateTime(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDBDateTime(CDate(ReportFilters(5)), 0, False) & "  "
            SQuery = SQuery & "  order by dated,vchcode"
            Dim RSTemp As New Recordset
            RSTemp = AppGlobals.RunSqlQueryReturn(SQuery, 1) : TmpRecCnt = 1
            Do While RSTemp.EOF = False
                ' An abort keeps the rows added so far, and the totals then cover only those rows.
                If ReportState.reportAbort = True Then Exit Do
                PrgressBar.Value = (TmpRecCnt / RSTemp.RecordCount) * 100 : TmpRecCnt = TmpRecCnt + 1
                Column_data(0) = "" : Column_data(1) = "" : Column_data(2) = "" : Column_data(3) = "" : Column_data(4) = "" : Column_data(5) = ""
                Column_data(6) = "" : Column_data(7) = "" : Column_data(8) = "" : Column_data(9) = "" : Column_data(10) = ""
                LoopCounter = 0
                If ReportState.Comp_CompanyDateType = DateTypeInterval Then
                    Column_data(LoopCounter) = ReportFormatDate(RSTemp.Fields("dated").Value)
                Else
                    Column_data(LoopCounter) = Format(RSTemp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                LoopCounter = LoopCounter + 1 : Column_data(LoopCounter) = Trim(RSTemp.Fields("vchno").Value) : LoopCounter = LoopCounter + 1
                If ReportFilters(7) = "Y" Then
                    Column_data(LoopCounter) = Convert.ToString(RSTemp.Fields("location").Value) : LoopCounter = LoopCounter + 1
                End If
                Column_data(LoopCounter) = RSTemp.Fields("party_name").Value : LoopCounter = LoopCounter + 1
                If ReportFilters(9) = "Y" Then
                    Column_data(LoopCounter) = RSTemp.Fields("party_docno").Value : LoopCounter = LoopCounter + 1
                    Column_data(LoopCounter) = RSTemp.Fields("part_date").Value : LoopCounter = LoopCounter + 1
                End If
                Column_data(LoopCounter) = RSTemp.Fields("item_desc").Value : LoopCounter = LoopCounter + 1
                Column_data(LoopCounter) = Fn_Decimal_Currency(RSTemp.Fields("qty").Value, InventorySettings.QtyDecimal)
                ' The footer slot index equals the Qty column index, so the totals line up with
                ' their columns just as in the out register.
                If Len(Trim(Throw_Total_Footer(LoopCounter))) = 0 Then Throw_Total_Footer(LoopCounter) = 0
                Throw_Total_Footer(LoopCounter) = ConvDec(CDbl(Throw_Total_Footer(LoopCounter)) + CDbl(RSTemp.Fields("qty").Value), 2)
                LoopCounter = LoopCounter + 1 : Column_data(LoopCounter) = RSTemp.Fields("unit").Value : LoopCounter = LoopCounter + 1
                If ReportFilters(8) = "Y" Then
                    Column_data(LoopCounter) = ConvDec(RSTemp.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(LoopCounter))) = 0 Then Throw_Total_Footer(LoopCounter) = 0
                    ' The Amount total is kept only when the Amount column exists, in the slot
                    ' right after Unit.
                    Throw_Total_Footer(LoopCounter) = ConvDec(CDbl(Throw_Total_Footer(LoopCounter)) + CDbl(RSTemp.Fields("amt").Value), 2) : LoopCounter = LoopCounter + 1
                End If
                ListItm = New ListViewItem(Column_data)
                ' The same "vchcode;vchtype;seriescode;" Tag layout as the out register.
                ListItm.Tag = RSTemp.Fields("Vchcode").Value & ";" & RSTemp.Fields("vchtype").Value & ";" & RSTemp.Fields("SeriesCode").Value & ";"
                MastList.Items.Add(ListItm)
                RSTemp.MoveNext()
            Loop
            RSTemp.Close()
        End If
        ' Leaves reportAbort and tmpentercnt True and hides the bar on both the refresh path and
        ' the load path.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
