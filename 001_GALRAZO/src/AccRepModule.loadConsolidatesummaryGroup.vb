' Builds the group-wise consolidated summary report into a ListView. It selects groups from
' master1 according to the filters, and also accounts when a master type is passed. For each
' record it computes opening, debit, credit and closing balances for the chosen period and adds a
' row when any of them is non-zero. Header labels come from the filter list, per-column running
' totals go into Throw_Total_Footer, and each row's Tag holds the parameters for a drill-down
' report. The shared reportAbort and tmpentercnt flags let a repeated refresh stop a run in
' progress.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the period mode, 1/3 are the month bounds, 2/4 are
    ''' the date bounds, 5/6 choose the group scope, 8/10 are used when newmastertype is set, and 9
    ''' controls the parent column or movement filtering.
    ''' </summary>
    Public Sub loadConsolidatesummaryGroup(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean, Optional ByVal newmastertype As String = "")
        ' When Refresh is ticked and a load has already been flagged, this call sets reportAbort
        ' and exits instead of loading. The loop below checks reportAbort, so a second call stops
        ' the first.
        If RefreshReport.Checked = True And ReportReload = True Then ' Report Variable set in tmp var
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        Dim tmpcnt As Long
        Dim arrReportData() As String, Qr As String
        Dim OpeningBal As Double, CurrentCrBal As Double, ClsoeBal As Double, CurrentDrBal As Double
        Dim i As Integer, FromDate As Date, ToDate As Date
        Dim listViewItem As ListViewItem
        LableHading.Text = "Consolidate Summary (Group Wise)"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        SetFooterHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim MasterDet As New ADODB.Recordset
        ' A non-empty newmastertype switches to a mixed listing of groups and accounts, so an
        ' extra Type column is needed.
        If Len(Trim(newmastertype)) > 0 Then
            MastList.Columns.Add("Account/Group Name", 310, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Group Name", 310, HorizontalAlignment.Left)
        End If

        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Parent Group", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
        listviewcolumn(MastList)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        LedColCollectionObject("ClosingTrialDetailed", MastList)
        ' Seven slots cover the widest row: name, type, parent, and the four balance columns.
        ReDim arrReportData(6)
        ' Qr first holds only the mastertype condition, which is spliced into the full SQL below.
        ' In (1,2) admits accounts as well as groups.
        Qr = " = 1 "
        If Len(Trim(newmastertype)) > 0 Then Qr = "  in (1,2) "
        If ReportFilters(0) = "Date-Wise" Then
            If Comp_CompanyDateType = Indian Then
                Lbl_Header5.Text = "From : " & CalenderDateToString(CDate(ReportFilters(2))) & " To : " & CalenderDateToString(CDate(ReportFilters(4)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
        Else
            Lbl_Header5.Text = "Month From : " & ReportFilters(1) & " To : " & ReportFilters(3)
        End If

        If Len(Trim(newmastertype)) > 0 Then
            Lbl_Header4.Text = "Group : " & ReportFilters(8)
        Else
            If ReportFilters(5) = "GROUP" Then
                Lbl_Header4.Text = "Group : " & ReportFilters(6)
            Else
                Lbl_Header4.Text = "Group : " & ReportFilters(5)
            End If
        End If

        If Len(Trim(newmastertype)) > 0 Then
            Qr = " select code,parentgrp,mastertype, name,(select name from master1 where code = m1.parentgrp) as parentName from master1 as m1 where mastertype " & Qr & " and parentgrp = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 1, 0) & "  order by mastertype,name"
        Else
            ' There are three scopes: top-level groups (parentgrp=0), direct children of the group
            ' named in filter 6, or every group.
            If ReportFilters(5) = "Only Primary Group" Then
                Qr = " select code,parentgrp,mastertype, name,(select name from master1 where code = m1.parentgrp) as parentName from master1  as m1  where mastertype=1 and parentgrp=0 order by name"
            ElseIf ReportFilters(5) = "GROUP" Then
                Qr = " select code,parentgrp,mastertype, name,(select name from master1 where code = m1.parentgrp) as parentName from master1  as m1  where mastertype=1  and parentgrp = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(6), 1, 0) & " order by name"
            Else
                Qr = " select code,parentgrp,mastertype, name,(select name from master1 where code = m1.parentgrp) as parentName from master1  as m1  where mastertype=1  order by name"
            End If
        End If

        MasterDet = AppGlobals.QueryExecutor.RunSqlQueryReturn(Qr, 1)
        tmpcnt = 1
        ' In month mode, FromDate is the day after the converted start month. ToDate is the
        ' converted end month, moved back one day outside the Indian date type.
        If ReportFilters(0) = "Date-Wise" Then
            FromDate = CDate(ReportFilters(2)) : ToDate = CDate(ReportFilters(4))
        Else
            If Comp_CompanyDateType = Indian Then
                FromDate = DateAdd(DateInterval.Day, 1, CalenderStringToDate(AccInd_Format(ReportFilters(1)))) : ToDate = CalenderStringToDate(ReportIndStringtoDateFormat(ReportFilters(3)))
            Else
                FromDate = DateAdd(DateInterval.Day, 1, AccInt_Format(ReportFilters(1))) : ToDate = DateAdd(DateInterval.Day, -1, ReportStringtoDateFormat(ReportFilters(3)))
            End If
        End If
        ' ReturnBal's size is irrelevant, because Split replaces the array on each row.
        Dim ReturnBal() As String : ReDim ReturnBal(10) : CurrentDrBal = 0 : CurrentCrBal = 0 : OpeningBal = 0 : ClsoeBal = 0 : i = 0 : MastList.BeginUpdate()
        Do While Not MasterDet.EOF
            ' The abort path releases the list update and closes the recordset before leaving, so
            ' the ListView is not left frozen.
            If reportAbort = True Then MastList.EndUpdate() : PrgressBar.Visible = False : MasterDet.Close() : Exit Sub
            ' tmpcnt starts at 1, so with 4 records the bar reads 25, 50, 75 and 100.
            PrgressBar.Value = (tmpcnt / MasterDet.RecordCount) * 100
            tmpcnt = tmpcnt + 1

            ' These slots are cleared so that a row whose parent name is null leaves its parent
            ' cell blank rather than keeping the previous row's value.
            arrReportData(0) = ""
            arrReportData(1) = ""
            arrReportData(2) = ""
            arrReportData(3) = ""
            arrReportData(4) = ""

            i = 0 : CurrentDrBal = 0 : CurrentCrBal = 0 : OpeningBal = 0 : ClsoeBal = 0
            ' Groups and accounts use different balance routines. Both return a ";"-separated
            ' string ordered closing, opening, credit, debit.
            If MasterDet.Fields("mastertype").value = 1 Then
                ReturnBal = Split(CalculateGroupLedgerBalance(MasterDet.Fields("code").value, ToDate, MasterDet.Fields("parentgrp").value, True, FromDate), ";")
            Else
                ReturnBal = Split(CalculateAccountLedgerBalance(MasterDet.Fields("code").value, ToDate, MasterDet.Fields("parentgrp").value, True, FromDate), ";")
            End If
            ClsoeBal = CDbl(ReturnBal(0)) : OpeningBal = CDbl(ReturnBal(1)) : CurrentCrBal = CDbl(ReturnBal(2)) : CurrentDrBal = CDbl(ReturnBal(3))

            ' Rows with no balance and no movement are skipped, and GoTo Nxt still advances the
            ' recordset.
            If OpeningBal = 0 AndAlso CurrentDrBal = 0 AndAlso CurrentCrBal = 0 AndAlso ClsoeBal = 0 Then GoTo Nxt
            ' With "MOVED ONLY", rows that had no debit or credit in the period are dropped even
            ' if they carry a balance.
            If ReportFilters(9) = "MOVED ONLY" AndAlso CurrentDrBal = 0 AndAlso CurrentCrBal = 0 Then GoTo Nxt
            ' i is the next column index, so the cells follow the columns that were added for this
            ' run.
            arrReportData(i) = MasterDet.Fields("name").value : i = i + 1
            If Len(Trim(newmastertype)) > 0 Then
                If MasterDet.Fields("mastertype").value = 1 Then
                    arrReportData(i) = "Grp" : i = i + 1
                Else
                    arrReportData(i) = "Acc" : i = i + 1
                End If
            End If
            If ReportFilters(9) = "Y" Then
                If IsDBNull(MasterDet.Fields("parentName").value) = False Then
                    arrReportData(i) = MasterDet.Fields("parentName").value
                End If : i = i + 1
            End If
            ' Throw_Total_Footer is indexed by the same column position, and a blank entry starts
            ' at 0. For example, with no Type or Parent column, the opening total is at 1 and the
            ' closing total at 4. Opening and closing are formatted through Label11, while debit
            ' and credit use plain decimal formatting.
            arrReportData(i) = ChangeNumericFormat(OpeningBal, Label11) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = NewNewFormat(CDbl(Throw_Total_Footer(i)) + CDbl(OpeningBal), Comp_CurrencyDecimalplace) : i = i + 1
            arrReportData(i) = NewNewFormat(CurrentDrBal, Comp_CurrencyDecimalplace) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = NewNewFormat(CDbl(Throw_Total_Footer(i)) + CDbl(CurrentDrBal), Comp_CurrencyDecimalplace) : i = i + 1
            arrReportData(i) = NewNewFormat(CurrentCrBal, Comp_CurrencyDecimalplace) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = NewNewFormat(CDbl(Throw_Total_Footer(i)) + CDbl(CurrentCrBal), Comp_CurrencyDecimalplace) : i = i + 1
            arrReportData(i) = ChangeNumericFormat(ClsoeBal, Label11) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
            Throw_Total_Footer(i) = NewNewFormat(CDbl(Throw_Total_Footer(i)) + CDbl(ClsoeBal), Comp_CurrencyDecimalplace) : i = i + 1
            OurAdd(MastList, arrReportData, 0, 1, 1, 1, MasterDet.Fields("code").Value)
            listViewItem = New ListViewItem(arrReportData)
            ' A group row's Tag is "ConsolidatesummaryGroup1;" followed by every filter value and
            ' then the group name, each ending in ";". Reusing i here is fine because it is reset
            ' on the next row.
            If MasterDet.Fields("mastertype").value = 1 Then
                If Len(Trim(newmastertype)) > 0 Then listViewItem.ForeColor = System.Drawing.Color.Blue
                listViewItem.Tag = "ConsolidatesummaryGroup1" + ";"
                For i = 0 To ReportFilters.Count - 1
                    listViewItem.Tag = listViewItem.Tag & ReportFilters(i) & ";"
                Next
                listViewItem.Tag = listViewItem.Tag & MasterDet.Fields("name").value & ";"
            Else
                ' An account row's Tag starts with "Rep5026;", then the account name, the period
                ' dates and a fixed set of options.
                listViewItem.Tag = "Rep5026" + ";" & MasterDet.Fields("Name").value & ";" & FromDate & ";" & ToDate & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"

            End If
            MastList.Items.Add(listViewItem)
Nxt:        MasterDet.MoveNext()
        Loop
        MasterDet.Close()
        MastList.EndUpdate()
        ' The footer totals are recomputed from the finished list and replace the totals
        ' accumulated during the loop.
        Throw_Total_Footer = CaclListViewTotal(MastList, Throw_Total_Footer)
        ' On completion the same flags are set as on abort, and the progress bar is hidden.
        tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
