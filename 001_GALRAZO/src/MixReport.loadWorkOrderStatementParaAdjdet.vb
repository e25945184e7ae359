' Builds a work order statement with adjustment details for one item into a ListView: first a row
' for each matching work order line, then, beneath it, the adjustment lines that share its
' reference code. The column headings come from two sources: the item group's parameter
' configuration, which can supply up to five named parameters, and the unit mode chosen in the
' report filters. The row code then writes its cells in exactly the same column order. Every
' numeric cell is also added into Throw_Total_Footer at the same index, so the caller's footer
' totals line up with the columns. The AppGlobals flags reportAbort and tmpentercnt, together with
' the ReportReload and RefreshReport pair, decide whether a call rebuilds the list or returns at
' once.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' Fills MastList from ReportFilters, whose slots are read as follows: 0 the item name, 1 and 8
    ''' values matched against v4 and v5, 2 and 3 the start and end of the date range, 4 the master1
    ''' column selected as iname, 5 the unit mode (All, Both, Main, Alternate or Sub), 6 'Due' to
    ''' filter on duedate instead of dated, 7 the voucher number, 9 'Y' to add a tracking column,
    ''' and 10 the reference code. The header labels and the footer array are passed in so header
    ''' text and running totals can be written back to the caller.
    ''' </summary>
    Public Sub loadWorkOrderStatementParaAdjdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how dates are shown. When they
        ' match, ConvertDateFormat is used; otherwise the date is formatted as plain dd-MM-yyyy.
        ' The same test is used for the header range and for each row's date, so the header and
        ' the rows always use the same style.
        Const TITWODATE As String = CompanyDateTypeAD
        ' Every query in this method goes through dbUpdate.RunSqlQueryReturn with option 1: the
        ' parameter lookup, the main-line query and one adjustment query for each main row.
        Dim dbUpdate As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' mdlGeneral supplies the AltUnit and SubUnit switches. They only matter in the 'Both'
        ' unit mode, where they decide which unit groups get header columns, SQL fragments and row
        ' cells.
        Dim mdlGeneral As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim mdlMaster As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        ' mdlMasterService turns the item name into its code (MasterName2Code with 6, 0), vchtype
        ' values into short names, and parameter codes into display names. The item code is looked
        ' up again in each place it is needed rather than being stored once.
        Dim mdlMasterService As GALRAZO.MasterService = AppGlobals.MasterData
        ' Counts rows of the main recordset for the progress bar. It starts at 1, so the first row
        ' already shows a nonzero share of the total.
        Dim mintRecordNo As Long
        ' Both values true means a report is already loaded and a refresh has been requested. In
        ' that case the call only sets the global flags, hides the progress bar and jumps to
        ' ReportDone, leaving the current rows and columns untouched. Example: a first call with
        ' ReportReload False builds the list and sets the flag to True. A second call with the box
        ' still checked then exits here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages, so the hidden progress bar is
            ' repainted before the jump.
            Application.DoEvents()
            GoTo ReportDone
        Else
            ' Marking the report as loaded here is what makes the next call with RefreshReport
            ' checked take the early exit above.
            ReportReload = True
        End If
        ' x is the running column index shared by the cell array and Throw_Total_Footer. Each row
        ' resets it to 0, and each branch has to advance it once per header column. If a branch
        ' skips or adds a step, every later cell and footer total shifts into the wrong column.
        Dim x As Integer
        LableHading.Text = "Work Order Statement Adjustment Details with Parameters"
        ' Both the items and the columns are cleared, because the column set changes with the unit
        ' mode, the parameter count and the tracking flag from one run to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels and the footer totals array are handed to HeaderReportHelp
        ' before any quantities are added into the array below.
        HeaderReportHelp(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        HeaderReportHelp(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim udtMaster As MasterConfig.udtMasterItemGrp
        ' The item's code goes to MasterCode2ParGrpCode, and the resulting parent group code goes
        ' to LoadItemGrpMaster. The ParameterConfigType of the loaded group decides which
        ' parameterconfig query runs next.
        udtMaster = mdlMaster.LoadItemGrpMaster(mdlMasterService.MasterCode2ParGrpCode(mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0)))
        Dim SQuery As String
        ' With ParameterConfigType 0, the query asks for item group code -1. Otherwise it asks for
        ' the parentgrp of the item's master1 row. Either way, each result row supplies
        ' numberofparameter and the p1 to p5 captions used for the headings.
        If udtMaster.ParameterConfigType = 0 Then
            SQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            SQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & ")"
        End If
        Dim RsParaCount As Recordset = New ADODB.Recordset
        RsParaCount = dbUpdate.RunSqlQueryReturn(SQuery, 1)
        ' All column setup and row filling happen inside this loop, so nothing beyond the cleared
        ' list is built when the parameterconfig query returns no rows. Each returned row appends
        ' a complete set of columns without clearing the earlier ones, so the layout described
        ' below assumes a single row.
        Do While RsParaCount.EOF = False
            ' These are the fixed leading columns. Their order must match the order in which the
            ' cells are written at the start of every main and adjustment row.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The tracking column is optional. When slot 9 is 'Y', every later column moves one
            ' place to the right, and both row builders repeat the same test so their cells move
            ' with it.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' Adds one heading per configured parameter, captioned with the matching p field in
            ' brackets. Example: numberofparameter 2 with p1 'Size' and p2 'Colour' gives the
            ' headings 'P1(Size)' and 'P2(Colour)'. A count outside 1 to 5 adds no parameter
            ' columns, which matches the range check in the row code.
            If RsParaCount.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & RsParaCount.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf RsParaCount.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & RsParaCount.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & RsParaCount.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf RsParaCount.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & RsParaCount.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & RsParaCount.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & RsParaCount.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf RsParaCount.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & RsParaCount.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & RsParaCount.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & RsParaCount.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & RsParaCount.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf RsParaCount.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & RsParaCount.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & RsParaCount.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & RsParaCount.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & RsParaCount.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & RsParaCount.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' Unit mode 'All' shows three groups of five columns for the main, alternate and sub
            ' units, in that order. Each group holds the unit name, Generated, Consumed, Adj. and
            ' Pending. That makes fifteen unit columns after the fixed and parameter ones.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Both" Then
                ' In 'Both' mode, AltUnit adds a Main group and an Alt. group, and SubUnit adds a
                ' separate Main group and a Sub. group. With both switches on, the main unit
                ' appears twice, giving four groups and twenty columns.
                If mdlGeneral.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                End If
                If mdlGeneral.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Main, Alternate and Sub modes share a single five-column group headed just
                ' 'Unit'. Which quantity fills it is decided by the SQL fragments built below, not
                ' here.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If

            ' Saved widths are applied under the key shown, after all columns exist. Called before
            ' the columns are added, it would have no columns to size.
            LoadColumnWidths("WorkOrderStatementParadet", MastList)

            ' Fills the header with the date range from slots 2 and 3, using the same date style
            ' that the rows use.
            If AppGlobals.Comp_CompanyDateType = TITWODATE Then
                Lbl_Header2.Text = "Date From : " & ConvertDateFormat(ReportFilters(2)) & " To : " & ConvertDateFormat(ReportFilters(3))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' Shows the item name exactly as it was passed in slot 0.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            Dim SQL As String
            Dim SQL1, SQL2, SQL3, SQL4, SQL5, SQL6 As String
            ' 'Due' in slot 6 switches every date filter from dated to duedate. SQL filters the
            ' main lines (Method 1) by voucher number, reference code, item, rectype 41, t3 not
            ' '1', the date range, v4, v5 and v6 of 1 or 2. SQL1 applies the same item, rectype,
            ' date, v4, v5 and v6 filters to Method 2 lines. It leaves out the voucher number and
            ' reference code; the reference code is added later for each main row.
            If ReportFilters(6) = "Due" Then
                ' The voucher number is the only filter written as a quoted text literal. Any
                ' single quote in it is doubled so the literal stays closed. Both dates pass
                ' through ConvertDateEntry before they are placed in the comparisons.
                SQL = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and V1.refcode = " & ReportFilters(10) & " and V1.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.duedate>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & ReportFilters(1) & " and V1.v5=" & ReportFilters(8) & " and V1.v6 in(1,2) "
                SQL1 = " V2.Method=2 and V2.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3<>'1' and V2.duedate>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & ReportFilters(1) & " and V2.v5=" & ReportFilters(8) & " and V2.v6 in(1,2) "
                SQL2 = "  and t.refcode=V1.refcode and t.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3<>'1' and t.duedate>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & ReportFilters(1) & " and t.v5=" & ReportFilters(8) & " and t.v6 in(1,2) "
            Else
                ' Same filters as the 'Due' branch, but comparing the dated column against the
                ' range.
                SQL = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and V1.refcode = " & ReportFilters(10) & " and V1.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.dated>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & ReportFilters(1) & " and V1.v5=" & ReportFilters(8) & " and V1.v6 in(1,2) "
                SQL1 = " V2.Method=2 and V2.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3<>'1' and V2.dated>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & ReportFilters(1) & " and V2.v5=" & ReportFilters(8) & " and V2.v6 in(1,2) "
                SQL2 = "  and t.refcode=V1.refcode and t.itemcode = " & mdlMasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3<>'1' and t.dated>=" & ConvertDateEntry(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & ConvertDateEntry(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & ReportFilters(1) & " and t.v5=" & ReportFilters(8) & " and t.v6 in(1,2) "
            End If
            ' SQL3 goes into the inner select and aliases the chosen quantity columns of V1. SQL4
            ' goes into the outer select, where it sums those aliases and looks up unit names. The
            ' unit names come from the master1 entries whose codes are stored in the item's v1, v4
            ' and v8 fields, giving munit, aunit and sunit respectively.
            If ReportFilters(5) = "All" Then
                SQL3 = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                SQL4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                ' In 'Both' mode with AltUnit on, the main and alternate quantities are selected.
                ' If SubUnit is also on, the sub quantity is appended to those same strings. With
                ' only SubUnit on, the fragments are rebuilt from the main and sub quantities
                ' alone.
                If mdlGeneral.AltUnit = True Then
                    SQL3 = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    SQL4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"

                End If
                If mdlGeneral.SubUnit = True And mdlGeneral.AltUnit = True Then
                    SQL3 = SQL3 & ",V1.SubQty as sqty1"
                    SQL4 = SQL4 & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf mdlGeneral.SubUnit = True Then
                    SQL3 = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    SQL4 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' The single-unit modes alias their quantity as qty1 inside and qty outside, and
                ' their unit name as unit. These are the names the row code reads in its final
                ' Else branch.
                SQL3 = ",V1.MainQty as qty1"
                SQL4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                SQL3 = ",V1.AltQty as qty1"
                SQL4 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                SQL3 = ",V1.SubQty as qty1"
                SQL4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' SQL5 and SQL6 make the same choice for the adjustment query, taking the quantities
            ' from alias V2 instead of V1. They must produce the same output names as SQL4,
            ' because the adjustment rows are read with the same field names.
            If ReportFilters(5) = "All" Then
                SQL5 = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                SQL6 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If mdlGeneral.AltUnit = True Then
                    SQL5 = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    SQL6 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"

                End If
                If mdlGeneral.SubUnit = True And mdlGeneral.AltUnit = True Then
                    SQL5 = SQL5 & ",V2.SubQty as sqty1"
                    SQL6 = SQL6 & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf mdlGeneral.SubUnit = True Then
                    SQL5 = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    SQL6 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                SQL5 = ",V2.MainQty as qty1"
                SQL6 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                SQL5 = ",V2.AltQty as qty1"
                SQL6 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                SQL5 = ",V2.SubQty as qty1"
                SQL6 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' Holds one row's cell text before it becomes a ListViewItem. Its 41 slots cover the
            ' widest layout: 5 fixed columns, 5 parameter columns and 20 unit columns when 'Both'
            ' has both units switched on.
            Dim vArrColumnValue(40) As String
            Dim VchCode As Long = -1
            Dim qrySource As String
            Dim Qty As Double = 0
            Dim Amt As Double = 0
            ' The PartTot, Loop and Tot1 variables carry the running pending balance for each unit
            ' across the adjustment lines of one main row. They are reset before each main row's
            ' adjustments are read.
            Dim PartTotQty As Double = 0
            Dim PartTotAltQty As Double = 0
            Dim PartTotSubQty As Double = 0
            Dim QtyLoop As Double = 1
            Dim altQtyLoop As Double = 1
            Dim subQtyLoop As Double = 1
            Dim TotQty1 As Double = 0
            Dim TotAltQty1 As Double = 0
            Dim TotSubQty1 As Double = 0
            ' The outer select regroups the inner vchitemref rows by every non-quantity column.
            ' Several lines with the same voucher, reference, parameters and party therefore come
            ' back as one row with summed quantities; for example, lines of 4 and 6 in the same
            ' group give mqty 10.
            qrySource = "select dated,vchno,v4,v5,v6,t1,refcode,refno,para1,para2,para3,para4,para5,itemcode "
            ' iname reads the master1 column whose name is in filter slot 4, and pname is the
            ' party's name. Series, added just after, is the seriescode of the voucher from tran1.
            qrySource &= ",(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
            qrySource = qrySource & SQL4 & ","
            qrySource += " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype" & " " & " from("
            ' The inner select reads the raw Method 1 lines with the aliased quantities from SQL3.
            ' The outer query then sums those aliases through SQL4.
            qrySource = qrySource & " select   V1.dated" & ",V1.para1,V1.para2,V1.para3,V1.para4,V1.para5" & "," & " V1.vchno,V1.v4,V1.t1," & " V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & SQL3 & " from vchitemref as V1 "
            qrySource = qrySource & " where "
            qrySource = qrySource & " ( " & SQL & ")"
            qrySource = qrySource & " ) as v " & " Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
            Dim Recordset_MasterList As New ADODB.Recordset
            ' Runs the main-line query. Each row it returns becomes one list row, followed
            ' directly by that row's adjustment rows.
            Recordset_MasterList = dbUpdate.RunSqlQueryReturn(qrySource, 1)
            mintRecordNo = 1

            ' Main rows are processed in the order the grouped query returns them. No ORDER BY is
            ' applied.
            Do While Not Recordset_MasterList.EOF = True

                ' The loop stops at the first row while AppGlobals.reportAbort is True. This
                ' method only ever sets the flag to True, on both of its exits, so it has to be
                ' cleared elsewhere before a run for any rows to appear.
                If AppGlobals.reportAbort = True Then
                    GoTo ReportDone
                End If
                ' Shows the percentage of rows reached so far. With 12 rows, the third row gives
                ' CInt(3 / 12 * 100) = 25. The division relies on RecordCount being a positive
                ' count for the recordset the query returns.
                PrgressBar.Value = CInt(mintRecordNo / Recordset_MasterList.RecordCount * 100)
                mintRecordNo = mintRecordNo + 1
                ' Slots 0 to 37 cover every index any layout writes, so clearing them gives each
                ' row a blank start, and cells a branch does not fill stay empty.
                vArrColumnValue(0) = ""
                vArrColumnValue(1) = ""
                vArrColumnValue(2) = ""
                vArrColumnValue(3) = ""
                vArrColumnValue(4) = ""
                vArrColumnValue(5) = ""
                vArrColumnValue(6) = ""
                vArrColumnValue(7) = ""
                vArrColumnValue(8) = ""
                vArrColumnValue(9) = ""
                vArrColumnValue(10) = ""
                vArrColumnValue(11) = ""
                vArrColumnValue(12) = ""
                vArrColumnValue(13) = ""
                vArrColumnValue(14) = ""
                vArrColumnValue(15) = ""
                vArrColumnValue(16) = ""
                vArrColumnValue(17) = ""
                vArrColumnValue(18) = ""
                vArrColumnValue(19) = ""
                vArrColumnValue(20) = ""
                vArrColumnValue(21) = ""
                vArrColumnValue(22) = ""
                vArrColumnValue(23) = ""
                vArrColumnValue(24) = ""
                vArrColumnValue(25) = ""
                vArrColumnValue(26) = ""
                vArrColumnValue(27) = ""
                vArrColumnValue(28) = ""
                vArrColumnValue(29) = ""
                vArrColumnValue(30) = ""
                vArrColumnValue(31) = ""
                vArrColumnValue(32) = ""
                vArrColumnValue(33) = ""
                vArrColumnValue(34) = ""
                vArrColumnValue(35) = ""
                vArrColumnValue(36) = ""
                vArrColumnValue(37) = ""

                x = 0
                ' The row date follows the same style choice as the header range.
                If AppGlobals.Comp_CompanyDateType = TITWODATE Then
                    vArrColumnValue(x) = ConvertDateFormat(Recordset_MasterList.Fields("dated").Value)
                Else
                    vArrColumnValue(x) = Format(Recordset_MasterList.Fields("dated").Value, "dd-MM-yyyy")
                End If
                x = x + 1
                ' The reference number comes next, then the tracking value t1 when slot 9 asks for
                ' it. This keeps the order used by the header.
                vArrColumnValue(x) = Recordset_MasterList.Fields("refno").Value
                x = x + 1
                If ReportFilters(9) = "Y" Then
                    vArrColumnValue(x) = Recordset_MasterList.Fields("t1").Value
                    x = x + 1
                End If
                ' The voucher number is trimmed before display, and the vchtype is shown through
                ' its short name.
                vArrColumnValue(x) = Trim(Recordset_MasterList.Fields("vchno").Value)
                x = x + 1
                vArrColumnValue(x) = mdlMasterService.Vchtype2ShortName(Recordset_MasterList.Fields("vchtype").Value)
                x = x + 1
                ' One cell for each parameter column of the header, shown by name.
                If RsParaCount.Fields("numberofparameter").Value >= 1 And RsParaCount.Fields("numberofparameter").Value <= 5 Then
                    For ParaNo As Integer = 1 To RsParaCount.Fields("numberofparameter").Value
                        ' Reads the para1 to para5 fields by number, so the count and order match
                        ' the parameter headings. Appending an empty string makes the argument a
                        ' String before the code is turned into a name.
                        vArrColumnValue(x) = mdlMasterService.MasterParameterCode2Name(Recordset_MasterList.Fields("para" & ParaNo).Value & "")
                        x = x + 1
                    Next
                End If
                ' In a main row, the quantity goes into Generated when v6 is 1 and into Consumed
                ' when v6 is 2, so only one of them is filled. Adj. and Pending stay blank. A unit
                ' whose summed quantity is null gets five blank cells, so the index still moves on
                ' by five.
                If ReportFilters(5) = "All" Then
                    If IsDBNull(Recordset_MasterList.Fields("mqty").Value) = False Then
                        vArrColumnValue(x) = Recordset_MasterList.Fields("munit").Value
                        x = x + 1
                        If Recordset_MasterList.Fields("v6").Value = 1 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                            ' An empty footer slot is set to 0 first, because converting an empty
                            ' string to a number for the addition would fail. The sum is then
                            ' stored back as text through GetQtyDecimalFormat with 2. For example,
                            ' a slot holding 12.5 plus a quantity of 2.5 becomes 15 before
                            ' formatting.
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If Recordset_MasterList.Fields("v6").Value = 2 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    Else
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    End If
                    ' The alternate-unit group uses the same five-cell layout and the same v6
                    ' split, reading aqty and aunit.
                    If IsDBNull(Recordset_MasterList.Fields("aqty").Value) = False Then
                        vArrColumnValue(x) = Recordset_MasterList.Fields("aunit").Value
                        x = x + 1
                        If Recordset_MasterList.Fields("v6").Value = 1 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("aqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If Recordset_MasterList.Fields("v6").Value = 2 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("aqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    Else
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    End If
                    ' The sub-unit group uses the same five-cell layout and the same v6 split,
                    ' reading sqty and sunit.
                    If IsDBNull(Recordset_MasterList.Fields("sqty").Value) = False Then
                        vArrColumnValue(x) = Recordset_MasterList.Fields("sunit").Value
                        x = x + 1
                        If Recordset_MasterList.Fields("v6").Value = 1 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("sqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If Recordset_MasterList.Fields("v6").Value = 2 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("sqty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    Else
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    End If

                ElseIf ReportFilters(5) = "Both" Then
                    ' 'Both' mode follows the header layout. When AltUnit is on, the main group is
                    ' written first, then the alternate group. When SubUnit is on, the main group
                    ' is written again, followed by the sub group. With both switches on, the main
                    ' quantity is therefore written and totalled in two different columns.
                    If mdlGeneral.AltUnit = True Then
                        If IsDBNull(Recordset_MasterList.Fields("mqty").Value) = False Then
                            vArrColumnValue(x) = Recordset_MasterList.Fields("munit").Value
                            x = x + 1
                            If Recordset_MasterList.Fields("v6").Value = 1 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If Recordset_MasterList.Fields("v6").Value = 2 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If IsDBNull(Recordset_MasterList.Fields("aqty").Value) = False Then
                            vArrColumnValue(x) = Recordset_MasterList.Fields("aunit").Value
                            x = x + 1
                            If Recordset_MasterList.Fields("v6").Value = 1 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("aqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If Recordset_MasterList.Fields("v6").Value = 2 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("aqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                    End If
                    If mdlGeneral.SubUnit = True Then
                        If IsDBNull(Recordset_MasterList.Fields("mqty").Value) = False Then
                            vArrColumnValue(x) = Recordset_MasterList.Fields("munit").Value
                            x = x + 1
                            If Recordset_MasterList.Fields("v6").Value = 1 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If Recordset_MasterList.Fields("v6").Value = 2 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If IsDBNull(Recordset_MasterList.Fields("sqty").Value) = False Then
                            vArrColumnValue(x) = Recordset_MasterList.Fields("sunit").Value
                            x = x + 1
                            If Recordset_MasterList.Fields("v6").Value = 1 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("sqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If Recordset_MasterList.Fields("v6").Value = 2 Then
                                vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("sqty").Value), 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                    End If
                Else
                    ' Amt is a Double set to 0 and never reassigned, so IsDBNull(Amt) is False.
                    ' This branch therefore always writes the unit and quantity for the Main,
                    ' Alternate and Sub modes.
                    If IsDBNull(Amt) = False Then
                        vArrColumnValue(x) = Recordset_MasterList.Fields("unit").Value
                        x = x + 1
                        If Recordset_MasterList.Fields("v6").Value = 1 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("qty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If Recordset_MasterList.Fields("v6").Value = 2 Then
                            vArrColumnValue(x) = GetQtyDecimalFormat(Recordset_MasterList.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Recordset_MasterList.Fields("qty").Value), 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    Else
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                        vArrColumnValue(x) = ""
                        x = x + 1
                    End If
                End If
                Dim lvi As ListViewItem
                ' The whole cell array becomes the item. Slots past the last header column hold
                ' empty strings and have no column to appear in.
                lvi = New ListViewItem(vArrColumnValue)
                ' The Tag holds vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon. For example, values 105, 3 and 12 give '105;3;12;'.
                lvi.Tag = Recordset_MasterList.Fields("vchcode").Value & ";" & Recordset_MasterList.Fields("series").Value & ";" & Recordset_MasterList.Fields("vchtype").Value & ";"

                MastList.Items.Add(lvi)

                ' The running balances and first-line markers start fresh for each main row.
                ' Without this reset, the pending figures of one work order line would run on into
                ' the next.
                PartTotQty = 0
                PartTotAltQty = 0
                PartTotSubQty = 0
                QtyLoop = 1
                altQtyLoop = 1
                subQtyLoop = 1
                TotQty1 = 0
                TotAltQty1 = 0
                TotSubQty1 = 0
                Dim qrySource1 As String
                ' Builds the adjustment query separately for each main row. It has the same
                ' grouped shape as the main query, but reads alias V2 with SQL5 and SQL6.
                qrySource1 = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode "
                qrySource1 = qrySource1 & ",para1,para2,para3,para4,para5," & "(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                qrySource1 = qrySource1 & SQL6 & ","
                qrySource1 += " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype" & " " & " from("
                qrySource1 = qrySource1 & " select   V2.dated" & "," & " V2.vchno,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5,V2.v4,V2.t1," & " V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & SQL5 & " from vchitemref as V2 "
                qrySource1 = qrySource1 & " where "
                ' Adjustment lines are linked to the current main row only through refcode, which
                ' is appended to SQL1 here. The value is taken unquoted from the main row's field.
                qrySource1 = qrySource1 & " ( " & SQL1 & " and V2.refcode=" & Recordset_MasterList.Fields("refcode").Value & ")"
                qrySource1 = qrySource1 & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
                Dim Rec_Master As New ADODB.Recordset
                ' Each call opens a new recordset. A report with N main rows therefore runs N
                ' adjustment queries, besides the main query and the parameter query.
                Rec_Master = dbUpdate.RunSqlQueryReturn(qrySource1, 1)
                ' Every adjustment row is added directly after its main row and before the next
                ' main row, so each work order line appears with its adjustments grouped beneath
                ' it.
                Do While Not Rec_Master.EOF = True
                    ' The shared cell array is blanked again, so no text from the main row or from
                    ' an earlier adjustment leaks into this row.
                    vArrColumnValue(0) = ""
                    vArrColumnValue(1) = ""
                    vArrColumnValue(2) = ""
                    vArrColumnValue(3) = ""
                    vArrColumnValue(4) = ""
                    vArrColumnValue(5) = ""
                    vArrColumnValue(6) = ""
                    vArrColumnValue(7) = ""
                    vArrColumnValue(8) = ""
                    vArrColumnValue(9) = ""
                    vArrColumnValue(10) = ""
                    vArrColumnValue(11) = ""
                    vArrColumnValue(12) = ""
                    vArrColumnValue(13) = ""
                    vArrColumnValue(14) = ""
                    vArrColumnValue(15) = ""
                    vArrColumnValue(16) = ""
                    vArrColumnValue(17) = ""
                    vArrColumnValue(18) = ""
                    vArrColumnValue(19) = ""
                    vArrColumnValue(20) = ""
                    vArrColumnValue(21) = ""
                    vArrColumnValue(22) = ""
                    vArrColumnValue(23) = ""
                    vArrColumnValue(24) = ""
                    vArrColumnValue(25) = ""
                    vArrColumnValue(26) = ""
                    vArrColumnValue(27) = ""
                    vArrColumnValue(28) = ""
                    vArrColumnValue(29) = ""
                    vArrColumnValue(30) = ""
                    vArrColumnValue(31) = ""
                    vArrColumnValue(32) = ""
                    vArrColumnValue(33) = ""
                    vArrColumnValue(34) = ""
                    vArrColumnValue(35) = ""
                    vArrColumnValue(36) = ""
                    vArrColumnValue(37) = ""

                    x = 0

                    If AppGlobals.Comp_CompanyDateType = TITWODATE Then
                        vArrColumnValue(x) = ConvertDateFormat(Rec_Master.Fields("dated").Value)
                    Else
                        vArrColumnValue(x) = Format(Rec_Master.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    x = x + 1
                    ' The fixed and parameter cells are filled exactly as in the main row, keeping
                    ' the columns aligned.
                    vArrColumnValue(x) = Rec_Master.Fields("refno").Value
                    x = x + 1
                    If ReportFilters(9) = "Y" Then
                        vArrColumnValue(x) = Rec_Master.Fields("t1").Value
                        x = x + 1
                    End If
                    vArrColumnValue(x) = Trim(Rec_Master.Fields("vchno").Value)
                    x = x + 1
                    vArrColumnValue(x) = mdlMasterService.Vchtype2ShortName(Rec_Master.Fields("vchtype").Value)
                    x = x + 1
                    ' One cell for each parameter column of the header, shown by name.
                    If RsParaCount.Fields("numberofparameter").Value >= 1 And RsParaCount.Fields("numberofparameter").Value <= 5 Then
                        For ParaNo As Integer = 1 To RsParaCount.Fields("numberofparameter").Value
                            vArrColumnValue(x) = mdlMasterService.MasterParameterCode2Name(Rec_Master.Fields("para" & ParaNo).Value & "")
                            x = x + 1
                        Next
                    End If
                    ' In an adjustment row, Generated and Consumed stay blank. The line's quantity
                    ' goes into Adj. Qty, and Pending shows the running balance for this unit
                    ' under the current main row.
                    If ReportFilters(5) = "All" Then
                        If IsDBNull(Rec_Master.Fields("mqty").Value) = False Then
                            vArrColumnValue(x) = Rec_Master.Fields("munit").Value
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("mqty").Value), 2)
                            x = x + 1
                            ' Running balance: the first adjustment sets TotQty1 to its own
                            ' quantity, and each later one adds to the value shown before it. The
                            ' sign is dropped after every step and the positive value is carried
                            ' forward. For example, quantities -5 and then -3 show 5 and then 5 +
                            ' (-3) = 2.
                            If QtyLoop = 1 Then
                                PartTotQty = Rec_Master.Fields("mqty").Value
                                TotQty1 = PartTotQty
                                QtyLoop = 2
                            Else
                                PartTotQty = TotQty1 + Rec_Master.Fields("mqty").Value
                                TotQty1 = PartTotQty
                            End If
                            If TotQty1 < 0 Then TotQty1 = TotQty1 * (-1)
                            vArrColumnValue(x) = GetQtyDecimalFormat(TotQty1, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            ' The pending value is added to the footer as well, so that column's
                            ' total is the sum of every running balance shown, not just the last
                            ' one. Balances of 5 and 2 add 7.
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotQty1, 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If IsDBNull(Rec_Master.Fields("aqty").Value) = False Then
                            vArrColumnValue(x) = Rec_Master.Fields("aunit").Value
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("aqty").Value), 2)
                            x = x + 1
                            ' The alternate unit keeps its own first-line marker and balance, so
                            ' it runs independently of the main unit. Example: alternate
                            ' quantities -2 and then -1 show 2 and then 1.
                            If altQtyLoop = 1 Then
                                PartTotAltQty = Rec_Master.Fields("aqty").Value
                                TotAltQty1 = PartTotAltQty
                                altQtyLoop = 2
                            Else
                                PartTotAltQty = TotAltQty1 + Rec_Master.Fields("aqty").Value
                                TotAltQty1 = PartTotAltQty
                            End If
                            If TotAltQty1 < 0 Then TotAltQty1 = TotAltQty1 * (-1)
                            vArrColumnValue(x) = GetQtyDecimalFormat(TotAltQty1, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotAltQty1, 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                        If IsDBNull(Rec_Master.Fields("sqty").Value) = False Then
                            vArrColumnValue(x) = Rec_Master.Fields("sunit").Value
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("sqty").Value), 2)
                            x = x + 1
                            ' The sub unit keeps a third, independent balance in the same way.
                            If subQtyLoop = 1 Then
                                PartTotSubQty = Rec_Master.Fields("sqty").Value
                                TotSubQty1 = PartTotSubQty
                                subQtyLoop = 2
                            Else
                                PartTotSubQty = TotSubQty1 + Rec_Master.Fields("sqty").Value
                                TotSubQty1 = PartTotSubQty
                            End If
                            If TotSubQty1 < 0 Then TotSubQty1 = TotSubQty1 * (-1)
                            vArrColumnValue(x) = GetQtyDecimalFormat(TotSubQty1, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotSubQty1, 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        ' 'Both' mode in adjustment rows repeats the header's group order: main
                        ' and alternate under AltUnit, then main and sub under SubUnit. Each group
                        ' uses the Adj. and Pending layout described above.
                        If mdlGeneral.AltUnit = True Then
                            If IsDBNull(Rec_Master.Fields("mqty").Value) = False Then
                                vArrColumnValue(x) = Rec_Master.Fields("munit").Value
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("mqty").Value), 2)
                                x = x + 1
                                If QtyLoop = 1 Then
                                    PartTotQty = Rec_Master.Fields("mqty").Value
                                    TotQty1 = PartTotQty
                                    QtyLoop = 2
                                Else
                                    PartTotQty = TotQty1 + Rec_Master.Fields("mqty").Value
                                    TotQty1 = PartTotQty
                                End If
                                If TotQty1 < 0 Then TotQty1 = TotQty1 * (-1)
                                vArrColumnValue(x) = GetQtyDecimalFormat(TotQty1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotQty1, 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If IsDBNull(Rec_Master.Fields("aqty").Value) = False Then
                                vArrColumnValue(x) = Rec_Master.Fields("aunit").Value
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("aqty").Value), 2)
                                x = x + 1
                                If altQtyLoop = 1 Then
                                    PartTotAltQty = Rec_Master.Fields("aqty").Value
                                    TotAltQty1 = PartTotAltQty
                                    altQtyLoop = 2
                                Else
                                    PartTotAltQty = TotAltQty1 + Rec_Master.Fields("aqty").Value
                                    TotAltQty1 = PartTotAltQty
                                End If
                                If TotAltQty1 < 0 Then TotAltQty1 = TotAltQty1 * (-1)
                                vArrColumnValue(x) = GetQtyDecimalFormat(TotAltQty1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotAltQty1, 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                        End If
                        If mdlGeneral.SubUnit = True Then
                            If IsDBNull(Rec_Master.Fields("mqty").Value) = False Then
                                vArrColumnValue(x) = Rec_Master.Fields("munit").Value
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("mqty").Value), 2)
                                x = x + 1
                                If QtyLoop = 1 Then
                                    PartTotQty = Rec_Master.Fields("mqty").Value
                                    TotQty1 = PartTotQty
                                    QtyLoop = 2
                                Else
                                    PartTotQty = TotQty1 + Rec_Master.Fields("mqty").Value
                                    TotQty1 = PartTotQty
                                End If
                                If TotQty1 < 0 Then TotQty1 = TotQty1 * (-1)
                                vArrColumnValue(x) = GetQtyDecimalFormat(TotQty1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotQty1, 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                            If IsDBNull(Rec_Master.Fields("sqty").Value) = False Then
                                vArrColumnValue(x) = Rec_Master.Fields("sunit").Value
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("sqty").Value), 2)
                                x = x + 1
                                If subQtyLoop = 1 Then
                                    PartTotSubQty = Rec_Master.Fields("sqty").Value
                                    TotSubQty1 = PartTotSubQty
                                    subQtyLoop = 2
                                Else
                                    PartTotSubQty = TotSubQty1 + Rec_Master.Fields("sqty").Value
                                    TotSubQty1 = PartTotSubQty
                                End If
                                If TotSubQty1 < 0 Then TotSubQty1 = TotSubQty1 * (-1)
                                vArrColumnValue(x) = GetQtyDecimalFormat(TotSubQty1, 2)
                                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotSubQty1, 2)
                                x = x + 1
                            Else
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                                vArrColumnValue(x) = ""
                                x = x + 1
                            End If
                        End If
                    Else
                        ' The same constant test on Amt applies here, so the single-unit modes
                        ' always fill the unit, Adj. Qty and Pending cells.
                        If IsDBNull(Amt) = False Then
                            vArrColumnValue(x) = Rec_Master.Fields("unit").Value
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            ' The adjustment quantity is totalled under Adj. Qty, and the running
                            ' balance that follows is totalled under Pending.
                            vArrColumnValue(x) = GetQtyDecimalFormat(Rec_Master.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + CDbl(Rec_Master.Fields("qty").Value), 2)
                            x = x + 1
                            If QtyLoop = 1 Then
                                PartTotQty = Rec_Master.Fields("qty").Value
                                TotQty1 = PartTotQty
                                QtyLoop = 2
                            Else
                                PartTotQty = TotQty1 + Rec_Master.Fields("qty").Value
                                TotQty1 = PartTotQty
                            End If
                            If TotQty1 < 0 Then TotQty1 = TotQty1 * (-1)
                            vArrColumnValue(x) = GetQtyDecimalFormat(TotQty1, 2)
                            If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = GetQtyDecimalFormat(Throw_Total_Footer(x) + TotQty1, 2)
                            x = x + 1
                        Else
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                            vArrColumnValue(x) = ""
                            x = x + 1
                        End If
                    End If
                    lvi = New ListViewItem(vArrColumnValue)
                    ' The Tag uses the same vchcode;series;vchtype; format as the main rows, so
                    ' both kinds of row carry the same key shape.
                    lvi.Tag = Rec_Master.Fields("vchcode").Value & ";" & Rec_Master.Fields("series").Value & ";" & Rec_Master.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                    ' Moving to the next adjustment ends the inner loop once this main row's
                    ' adjustments run out. Control then returns to the next main row.
                    Rec_Master.MoveNext()
                Loop
                ' Main rows advance only after all their adjustments have been listed, which keeps
                ' each group together in the list.
                Recordset_MasterList.MoveNext()
            Loop
            ' Advancing the parameterconfig recordset ends the outer loop. With a single row,
            ' columns and data are built exactly once.
            RsParaCount.MoveNext()
        Loop

ReportDone:
        ' ReportDone is reached in three ways: after a full run, after an abort inside the row
        ' loop, and from the early refresh exit. The details view, grid lines and full-row
        ' selection are set in every case.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both global flags are left True on every exit, the same state the early refresh path
        ' sets before its jump.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the list and the hidden progress bar repaint before control returns to the
        ' caller.
        Application.DoEvents()
    End Sub
End Class
