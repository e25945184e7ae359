' Fills a ListView with a report of vchitemref rows for one item and one reference, grouped and
' summed per voucher, with optional item-parameter columns. It first reads the parameter
' configuration for the item's group and builds column headers from it and from the unit mode in
' ReportFilters. It then runs a grouped query for the Method=1 rows and, for each resulting row, a
' second grouped query for the Method=2 rows that share its refcode. Rows from the first query
' fill the generated or consumed cells; rows from the second fill the adjustment cell and a
' running pending cell, so the cell order must match the header order. Column totals build up in
' the caller's Throw_Total_Footer array, and shared AppGlobals flags decide whether the run
' starts, when it stops, and how it ends.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Math

Partial Public Class MixReport
	
	
    ''' <summary>
    ''' Every argument is a caller-owned control or buffer that this method changes in place.
    ''' ReportFilters is read by position: 0 is the item name, 1 and 8 are matched against v4 and
    ''' v5, 2 and 3 are the date range, 4 is the master1 column shown as the item name, 5 is the
    ''' unit mode, 6 chooses due date or voucher date, 7 is the voucher number, 9 switches the
    ''' tracking column, and 10 is the reference code. Throw_Total_Footer is indexed by column
    ''' position, so it must have an entry for every column the report builds.
    ''' </summary>
    Public Sub loadPendingStockTransferReportParaAdjdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local references to the shared configuration and master-data helpers. The AltUnit and
        ' SubUnit flags on Frmstk decide which unit groups appear when the unit mode is "Both",
        ' and both the headers and the row cells read them.
        Dim CfgFile As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim Frmstk As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim msRelObj As GALRAZO.MasterService = AppGlobals.MasterData
        ' Counts outer rows for the progress bar. It starts at 1 so that the first row already
        ' shows progress.
        Dim straptemp As Long

        ' SQL fragments. ql1 and ql2 are the inner-select and aggregate pieces of the first query,
        ' ql5 and ql6 mirror them for the second query, and ql4 is the second query's WHERE text.
        ' ql3 is built next to ql4 with the same filters written against alias t.
        Dim ql1 As String
        Dim ql2 As String
        Dim ql3 As String
        Dim ql4 As String
        Dim ql5 As String
        Dim ql6 As String
        Dim strSql As String
        ' Receives the item-group settings for the filtered item. Its ParameterConfigType chooses
        ' which parameterconfig rows supply the parameter column headers.
        Dim ic As MasterConfig.udtMasterItemGrp
        Dim rsCfg As ADODB.Recordset
        Dim SQL As String
        Dim xl As String
        Dim objli As System.Windows.Forms.ListViewItem
        ' Column cursor into cnt. Every cell write is followed by an increment, so s always points
        ' at the next header position and at the matching Throw_Total_Footer slot.
        Dim s As Integer
        ' main_qty, alt_qty and sub_qty hold the latest running pending value for each unit while
        ' the adjustment rows of one reference are processed.
        Dim main_qty As Double
        Dim alt_qty As Double
        Dim sub_qty As Double
        ' Each of these first-row flags starts at 1 and is set to 2 after the first adjustment row
        ' for a reference. The value 1 makes the next row start a new running balance instead of
        ' adding to the old one.
        Dim op_main_qty As Double
        Dim op_alt_qty As Double
        Dim op_sub_qty As Double
        Dim Total_Mqty As Double
        Dim Total_Aqty As Double

        ' Re-entry gate. The first call, with ReportReload False, runs the report and sets
        ' ReportReload to True. A later call made while RefreshReport is checked raises the abort
        ' flags and goes straight to the shared finish, so the list is reformatted without being
        ' cleared or refilled.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets queued window messages run before the jump, so the hidden progress bar is
            ' repainted straight away.
            System.Windows.Forms.Application.DoEvents()
            GoTo ReportEnd
        Else
            ' From now on the next call counts as a reload, and the refresh checkbox can divert it
            ' to the abort path.
            ReportReload = True
        End If

        LableHading.Text = "Stock Transfer Statement Adjustment Details with Parameters"

        'Filling the Header Part
        MastList.Items.Clear()
        ' Both items and columns are cleared before the header is rebuilt, because the headers
        ' depend on the filters and on the parameter configuration.
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Called with the header and footer labels and the totals array before any column exists,
        ' so those labels and totals are set up before this method writes Lbl_Header2, Lbl_Header4
        ' and the footer slots.
        LoadReportInitialSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        'Column Headings
        LoadReportInitialSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Finds the item's master code from its name, maps that code to its parent group code, and
        ' loads that group's settings. The same name-to-code call is repeated in each SQL fragment
        ' below, so all queries filter on the same item.
        ic = CfgFile.LoadItemGrpMaster(msRelObj.MasterCode2ParGrpCode(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)))
        ' A ParameterConfigType of 0 asks parameterconfig for itemgrpcode -1 rather than the
        ' item's own parent group. Any other value looks up the parent group through master1 using
        ' the item's code.
        If ic.ParameterConfigType = 0 Then
            strSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            ' The numeric master code is turned into text and placed inside the IN subquery. No
            ' user-typed text reaches this statement.
            strSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" + CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) + ")"
        End If
        rsCfg = New ADODB.Recordset
        ' The configuration recordset stays open for the whole run, because both row loops read
        ' its numberofparameter field for every row they build.
        rsCfg = QueryExecutor.RunSqlQueryReturn(strSql, 1)
        ' Everything below, from the column headers to both data passes, repeats once for each row
        ' the configuration query returns. If the query returns no row, the list ends with no
        ' columns and no items.
        Do While rsCfg.EOF = False
            MastList.Columns.Add("Date", 100, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, System.Windows.Forms.HorizontalAlignment.Left)
            ' The tracking column is added only when filter 9 is "Y". Both row loops make the same
            ' test before writing the t1 cell, which keeps later cells aligned.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, System.Windows.Forms.HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, System.Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, System.Windows.Forms.HorizontalAlignment.Left)
            ' Adds one header for each configured parameter, named after the p1 to p5 labels. A
            ' count outside 1 to 5 adds no parameter columns, and the row code skips parameter
            ' cells for those same values.
            If rsCfg.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1" & "(" & rsCfg.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
            ElseIf rsCfg.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1" & "(" & rsCfg.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & rsCfg.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
            ElseIf rsCfg.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1" & "(" & rsCfg.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & rsCfg.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & rsCfg.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
            ElseIf rsCfg.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1" & "(" & rsCfg.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & rsCfg.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & rsCfg.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & rsCfg.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
            ElseIf rsCfg.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1" & "(" & rsCfg.Fields("p1").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & rsCfg.Fields("p2").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & rsCfg.Fields("p3").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & rsCfg.Fields("p4").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P5" & "(" & rsCfg.Fields("p5").Value & ")", 100, System.Windows.Forms.HorizontalAlignment.Left)
            End If
            ' Mode "All" gives three groups of five columns (unit name, generated, consumed,
            ' adjustment, pending) for the main, alternate and sub units, in that order. The row
            ' code fills the same fifteen positions in the same order.
            If ReportFilters.Item(5) = "All" Then
                MastList.Columns.Add("Main Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Both" Then
                ' With AltUnit on, a main-unit group and an alternate-unit group are added, ten
                ' columns in all.
                If Frmstk.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)

                End If
                ' With SubUnit on, another main-unit group is added, followed by a sub-unit group.
                ' If AltUnit is also on, the main-unit group appears twice, and both row loops
                ' fill main-unit cells twice as well, so cells stay in line with headers.
                If Frmstk.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                ' Any other mode, including "Main", "Alternate" and "Sub", gets one five-column
                ' group headed "Unit". The query aliases the chosen unit's quantity and name as
                ' qty and unit.
                MastList.Columns.Add("Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
            End If
            ''''Function to Load the Report Heading and Column Heading
            ReportDesign("PendingStockTransferReportParadet", MastList)
            ' The date range is shown in the company's date system. AD companies go through
            ' AD2MyDate; all others use CDate and a dd-MM-yyyy format, so filters 2 and 3 must be
            ' convertible to dates.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                Lbl_Header2.Text = "Date From : " & AD2MyDate(ReportFilters.Item(2)) & " To : " & AD2MyDate(ReportFilters.Item(3))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If

            ' Shows the item name exactly as given in filter 0, which is the same name used to
            ' look up the item code.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(0)

            ''''Declaration of Query
            If ReportFilters.Item(6) = "Due" Then
                ' The first query's WHERE clause. Filter 6 set to "Due" compares the range with
                ' duedate, and any other value uses dated. Single quotes in the voucher number are
                ' doubled. CLng converts filters 1, 8 and 10 to whole numbers, so a non-numeric
                ' value raises a conversion error before any SQL runs.
                SQL = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'" & " and V1.refcode = " & CStr(CLng(ReportFilters.Item(10))) & " and V1.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and V1.rectype in (" & 41 & ")" & " and V1.t3='1' and V1.duedate>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and V1.duedate<= " & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and V1.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and V1.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and V1.v6 in(1,2) "
                ' The second query's filters match the first except that they use Method=2 and
                ' leave out the voucher number and refcode. The refcode of each outer row is
                ' appended when the second query is built.
                ql4 = " V2.Method=2 and V2.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and V2.rectype in (" & 41 & ")" & " and V2.t3='1' and V2.duedate>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and V2.duedate<=" & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and V2.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and V2.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and V2.v6 in(1,2) "
                ' Uses the same item, rectype, t3, date, v4, v5 and v6 conditions as ql4, written
                ' against alias t and joined to V1 on refcode.
                ql3 = "  and t.refcode=V1.refcode and t.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and t.rectype in (" & 41 & ")" & " and t.t3='1' and t.duedate>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and t.duedate<=" & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and t.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and t.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and t.v6 in(1,2) "
            Else
                SQL = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'" & " and V1.refcode = " & CStr(CLng(ReportFilters.Item(10))) & " and V1.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and V1.rectype in (" & 41 & ")" & " and V1.t3='1' and V1.dated>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and V1.dated<= " & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and V1.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and V1.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and V1.v6 in(1,2) "
                ql4 = " V2.Method=2 and V2.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and V2.rectype in (" & 41 & ")" & " and V2.t3='1' and V2.dated>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and V2.dated<=" & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and V2.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and V2.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and V2.v6 in(1,2) "
                ql3 = "  and t.refcode=V1.refcode and t.itemcode = " & CStr(msRelObj.MasterName2Code(ReportFilters.Item(0), 6, 0)) & " and t.rectype in (" & 41 & ")" & " and t.t3='1' and t.dated>=" & GetDateQryString(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated<=" & GetDateQryString(CDate(ReportFilters.Item(3)), 0, False) & " and t.v4=" & CStr(CLng(ReportFilters.Item(1))) & " and t.v5=" & CStr(CLng(ReportFilters.Item(8))) & " and t.v6 in(1,2) "
            End If


            ' ql1 renames the raw quantity columns inside the inner select. ql2 sums those renamed
            ' columns in the outer grouped select and adds unit names looked up in master1 through
            ' the item's v1, v4 and v8 codes. For mode "Main", for example, the outer query
            ' returns sum(qty1) as qty and the v1-linked name as unit.
            If ReportFilters.Item(5) = "All" Then
                ql1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                ql2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"

            ElseIf ReportFilters.Item(5) = "Both" Then
                ' In "Both" mode, AltUnit starts the fragments with the main and alternate
                ' quantities and their unit names.
                If Frmstk.AltUnit = True Then
                    ql1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    ql2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If

                ' When both flags are on, the sub-unit columns are appended to the AltUnit
                ' fragments. When only SubUnit is on, the branch below builds new fragments with
                ' main and sub only. In every case the aliases mqty, aqty, sqty, munit, aunit and
                ' sunit match what the row code reads.
                If Frmstk.SubUnit = True And Frmstk.AltUnit = True Then
                    ql1 = ql1 & ",V1.SubQty as sqty1"
                    ql2 = ql2 & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Frmstk.SubUnit = True Then
                    ' Only SubUnit is on, so the fragments start fresh with the main and sub
                    ' quantities. There is no alternate column, and the row code does not read
                    ' aqty in this case.
                    ql1 = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    ql2 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"

                End If

            ElseIf ReportFilters.Item(5) = "Main" Then
                ql1 = ",V1.MainQty as qty1"
                ql2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                ql1 = ",V1.AltQty as qty1"
                ql2 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Sub" Then
                ql1 = ",V1.SubQty as qty1"
                ql2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If


            ' These fragments repeat ql1 and ql2 with alias V2 for the second query. Their output
            ' aliases are identical, so the adjustment-row code reads the same field names as the
            ' first pass.
            If ReportFilters.Item(5) = "All" Then
                ql5 = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                ql6 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"

            ElseIf ReportFilters.Item(5) = "Both" Then
                If Frmstk.AltUnit = True Then
                    ql5 = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    ql6 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If

                If Frmstk.SubUnit = True And Frmstk.AltUnit = True Then
                    ql5 = ql5 & ",V2.SubQty as sqty1"
                    ql6 = ql6 & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Frmstk.SubUnit = True Then
                    ql5 = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    ql6 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If

            ElseIf ReportFilters.Item(5) = "Main" Then
                ql5 = ",V2.MainQty as qty1"
                ql6 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                ql5 = ",V2.AltQty as qty1"
                ql6 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Sub" Then
                ql5 = ",V2.SubQty as qty1"
                ql6 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            ' One row's cell texts, with indexes 0 to 40. The widest layout ("Both" with both
            ' flags, five parameters and tracking) uses 30 positions, which the per-row clearing
            ' of indexes 0 to 37 covers.
            Dim cnt(40) As String

            Dim Lvchcode As Long = -1
            ' The outer select groups the inner rows and adds the item's display name from the
            ' master1 column named in filter 4 and the party name. A "]" in that column name is
            ' doubled so that it stays inside the bracketed identifier.
            xl = "select dated,vchno,v4,v5,v6,t1,refcode,refno,para1,para2,para3,para4,para5,itemcode ,(select [" & Replace(CStr(ReportFilters.Item(4)), "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & ql2 & ","
            ' The series code comes from tran1 through the voucher code. It is used only to build
            ' each row's Tag.
            xl = xl & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
            ' The inner select picks the V1 rows, together with the quantity columns renamed by
            ' ql1, so that the outer SUMs can refer to them by alias.
            xl = xl & " select   V1.dated,V1.para1,V1.para2,V1.para3,V1.para4,V1.para5, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & ql1 & " from vchitemref as V1 "
            xl = xl & " where "
            xl = xl & " ( " & SQL & ")" '' end of main item quer
            ' Rows that match on every grouped column merge into one list row with summed
            ' quantities. Two entries of the same voucher, reference, parameters and v6 value
            ' therefore show as one line.
            xl = xl & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
            ' Counters are reset before the pass, so no value from an earlier configuration row
            ' carries into this one.
            main_qty = 0
            alt_qty = 0
            sub_qty = 0
            Total_Mqty = 0
            Total_Aqty = 0

            ' Set to 1 so that the first adjustment row of the first reference starts its running
            ' balance fresh.
            op_main_qty = 1
            op_alt_qty = 1
            op_sub_qty = 1
            Dim op_Total_Mqty As Double = 0
            Dim op_Total_Aqty As Double = 0
            Dim op_Total_Sqty As Double = 0
            Dim rsSub As ADODB.Recordset
            rsSub = New ADODB.Recordset
            ' Each row of this result becomes one list line, followed at once by the adjustment
            ' lines for its refcode.
            rsSub = QueryExecutor.RunSqlQueryReturn(xl, 1)
            straptemp = 1
            Do While rsSub.EOF = False
                ' Checked once per outer row. reportAbort is never cleared in this method and is
                ' set to True on every exit, so the caller must reset it before a run that should
                ' produce rows.
                If AppGlobals.reportAbort = True Then
                    GoTo ReportEnd
                End If
                ' Shows the share of outer rows reached, as a percentage. With 4 rows the bar
                ' reads 25, 50, 75 and 100. Adjustment rows do not move the bar.
                PrgressBar.Value = straptemp / rsSub.RecordCount * 100
                straptemp = straptemp + 1
                ' cnt is reused for every row, so earlier text is blanked first. Otherwise a
                ' shorter layout could keep stale cells from the previous line.
                cnt(0) = ""
                cnt(1) = ""
                cnt(2) = ""
                cnt(3) = ""
                cnt(4) = ""
                cnt(5) = ""
                cnt(6) = ""
                cnt(7) = ""
                cnt(8) = ""
                cnt(9) = ""
                cnt(10) = ""
                cnt(11) = ""
                cnt(12) = ""
                cnt(13) = ""
                cnt(14) = ""
                cnt(15) = ""
                cnt(16) = ""
                cnt(17) = ""
                cnt(18) = ""
                cnt(19) = ""
                cnt(20) = ""
                cnt(21) = ""
                cnt(22) = ""
                cnt(23) = ""
                cnt(24) = ""
                cnt(25) = ""
                cnt(26) = ""
                cnt(27) = ""
                cnt(28) = ""
                cnt(29) = ""
                cnt(30) = ""
                cnt(31) = ""
                cnt(32) = ""
                cnt(33) = ""
                cnt(34) = ""
                cnt(35) = ""
                cnt(36) = ""
                cnt(37) = ""

                ' Every row is rebuilt from column 0 in header order.
                s = 0
                ' The row date uses the same calendar choice as the header range, so both are
                ' shown in one system.
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                    cnt(s) = AD2MyDate(rsSub.Fields("dated").Value)
                Else
                    cnt(s) = Format(rsSub.Fields("dated").Value, "dd-MM-yyyy")
                End If
                s += 1
                ' The reference number goes in the "Ref. No." column. The voucher number, trimmed,
                ' goes under "W.O. No." after the optional tracking cell.
                cnt(s) = rsSub.Fields("refno").Value
                s += 1
                ' The cell is written only under the same filter-9 test used for the header.
                ' Without it, every later cell would move one column.
                If ReportFilters(9) = "Y" Then
                    cnt(s) = rsSub.Fields("t1").Value
                    s += 1
                End If
                cnt(s) = Trim(rsSub.Fields("vchno").Value)
                s += 1
                ' The voucher type code is converted to its short name for the "Vch. Type" column.
                cnt(s) = msRelObj.Vchtype2ShortName(rsSub.Fields("vchtype").Value)
                s += 1
                ' One cell for each parameter column of the header, shown by name.
                If rsCfg.Fields("numberofparameter").Value >= 1 And rsCfg.Fields("numberofparameter").Value <= 5 Then
                    For ParaNo As Integer = 1 To rsCfg.Fields("numberofparameter").Value
                        ' Appending an empty string turns a null parameter value into text before
                        ' the code-to-name lookup.
                        cnt(s) = msRelObj.MasterParameterCode2Name(rsSub.Fields("para" & ParaNo).Value & "")
                        s += 1
                    Next
                End If

                ' Mode "All" writes three five-cell groups in the header order: main, alternate,
                ' sub. Whether or not a unit has data, each group moves s forward by exactly five.
                If ReportFilters.Item(5) = "All" Then
                    ' A SUM over only null quantities comes back as null, so the whole group, unit
                    ' name included, is left blank and s is still moved five places.
                    If Not IsDBNull(rsSub.Fields("mqty").Value) Then
                        cnt(s) = rsSub.Fields("munit").Value
                        s += 1
                        ' The WHERE clause limits v6 to 1 or 2, and v6 is a grouping column. A
                        ' value of 1 fills the generated cell, a value of 2 fills the consumed
                        ' cell, and each row fills exactly one of the two.
                        If rsSub.Fields("v6").Value = 1 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)
                            ' A footer slot that is empty or Nothing is set to 0 first, so the
                            ' addition below starts from a number.
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            ' The footer keeps the total as text with two decimals. Because Option
                            ' Strict is Off, the text is converted back to a number before the
                            ' addition. For example, "12.50" plus 3.25 gives "15.75".
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)
                            s += 1
                        Else
                            cnt(s) = ""
                            s += 1
                        End If

                        If rsSub.Fields("v6").Value = 2 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)
                            s += 1
                        Else
                            cnt(s) = ""
                            s += 1

                        End If
                        'Pend Qty
                        cnt(s) = ""
                        ' Rows from the first query leave the adjustment and pending cells empty.
                        ' Those two cells are filled only by the second query's rows.
                        s += 1
                        cnt(s) = ""
                        s += 1
                    Else
                        'GenQty
                        cnt(s) = ""
                        s += 1
                        'Consume Qty
                        cnt(s) = ""
                        s += 1
                        'Adj Qty
                        cnt(s) = ""
                        s += 1
                        'Pend
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    End If

                    ' The alternate-unit group follows the same pattern as the main group, reading
                    ' aqty and aunit and adding into its own footer slots.
                    If Not IsDBNull(rsSub.Fields("aqty").Value) Then
                        cnt(s) = rsSub.Fields("aunit").Value
                        s += 1


                        If rsSub.Fields("v6").Value = 1 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("aqty").Value), 2)
                            s += 1

                        Else
                            cnt(s) = ""
                            s += 1
                        End If

                        If rsSub.Fields("v6").Value = 2 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("aqty").Value), 2)
                            s += 1

                        Else
                            cnt(s) = ""
                            s += 1
                        End If
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    Else
                        'GenQty
                        cnt(s) = ""
                        s += 1
                        'Consume Qty
                        cnt(s) = ""
                        s += 1
                        'Adj Qty
                        cnt(s) = ""
                        s += 1
                        'Pend
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    End If

                    ' The sub-unit group follows the same pattern with sqty and sunit and closes
                    ' the fifteen "All" positions.
                    If Not IsDBNull(rsSub.Fields("sqty").Value) Then
                        cnt(s) = rsSub.Fields("sunit").Value
                        s += 1

                        If rsSub.Fields("v6").Value = 1 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("sqty").Value), 2)
                            s += 1

                        Else
                            cnt(s) = ""
                            s += 1
                        End If

                        If rsSub.Fields("v6").Value = 2 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("sqty").Value), 2)
                            s += 1

                        Else
                            cnt(s) = ""
                            s += 1
                        End If
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1

                    Else
                        'GenQty
                        cnt(s) = ""
                        s += 1
                        'Consume Qty
                        cnt(s) = ""
                        s += 1
                        'Adj Qty
                        cnt(s) = ""
                        s += 1
                        'Pend
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    End If
                ElseIf ReportFilters.Item(5) = "Both" Then
                    ' In "Both" mode the AltUnit block writes the main and alternate groups.
                    ' Whether it runs must match the header test on the same flag.
                    If Frmstk.AltUnit = True Then
                        If Not IsDBNull(rsSub.Fields("mqty").Value) Then
                            cnt(s) = rsSub.Fields("munit").Value
                            s += 1
                            If rsSub.Fields("v6").Value = 1 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)
                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If

                            If rsSub.Fields("v6").Value = 2 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)

                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If
                            'Pend Qty
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1

                        End If

                        If Not IsDBNull(rsSub.Fields("aqty").Value) Then
                            cnt(s) = rsSub.Fields("aunit").Value
                            s += 1
                            If rsSub.Fields("v6").Value = 1 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("aqty").Value), 2)
                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If

                            If rsSub.Fields("v6").Value = 2 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("aqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("aqty").Value), 2)

                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If

                    End If

                    ' The SubUnit block writes a main group again and then the sub group, matching
                    ' the headers added under SubUnit. When both flags are on, the main quantity
                    ' fills two separate groups and two sets of footer slots.
                    If Frmstk.SubUnit = True Then
                        If Not IsDBNull(rsSub.Fields("mqty").Value) Then
                            cnt(s) = rsSub.Fields("munit").Value
                            s += 1
                            If rsSub.Fields("v6").Value = 1 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)
                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If

                            If rsSub.Fields("v6").Value = 2 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("mqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("mqty").Value), 2)

                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If
                            'Pend Qty
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If

                        If Not IsDBNull(rsSub.Fields("sqty").Value) Then
                            cnt(s) = rsSub.Fields("sunit").Value
                            s += 1
                            If rsSub.Fields("v6").Value = 1 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("sqty").Value), 2)
                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If

                            If rsSub.Fields("v6").Value = 2 Then
                                cnt(s) = FormatDecimal(rsSub.Fields("sqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("sqty").Value), 2)

                                s += 1
                            Else
                                cnt(s) = ""
                                s += 1
                            End If
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If

                    End If

                Else

                    ' Single-unit modes read the generic qty and unit aliases, so this one block
                    ' serves "Main", "Alternate" and "Sub".
                    If Not IsDBNull(rsSub.Fields("qty").Value) Then
                        cnt(s) = rsSub.Fields("unit").Value
                        s += 1
                        If rsSub.Fields("v6").Value = 1 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("qty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("qty").Value), 2)

                            s += 1
                        Else
                            cnt(s) = ""
                            s += 1
                        End If

                        If rsSub.Fields("v6").Value = 2 Then
                            cnt(s) = FormatDecimal(rsSub.Fields("qty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub.Fields("qty").Value), 2)

                            s += 1
                        Else
                            cnt(s) = ""
                            s += 1
                        End If
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    Else

                        ' A null quantity still takes up five cells, so the list item matches the
                        ' five "Unit" group headers.
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                        cnt(s) = ""
                        s += 1
                    End If


                End If
                ' The list item is built from the whole cnt array, so it carries entries beyond
                ' the visible columns; those are blank because of the clearing above.
                objli = New System.Windows.Forms.ListViewItem(cnt)
                ' The Tag holds "vchcode;series;vchtype;" with a trailing separator, so code that
                ' reads the row can recover its voucher by splitting on ";".
                objli.Tag = rsSub.Fields("vchcode").Value & ";" & rsSub.Fields("series").Value & ";" & rsSub.Fields("vchtype").Value & ";"
                MastList.Items.Add(objli)

                '***************************************************************************
                '*****************second query vchitemref***********************************
                '***************************************************************************

                main_qty = 0
                ' The running pending values start again for each outer row, so each reference's
                ' balance counts only its own adjustment rows.
                alt_qty = 0
                sub_qty = 0
                op_main_qty = 1
                op_alt_qty = 1
                op_sub_qty = 1

                ' Setting the running totals to 0 as well as raising the first-row flags makes the
                ' next adjustment row start a new balance.
                op_Total_Mqty = 0
                op_Total_Aqty = 0
                op_Total_Sqty = 0

                ' The second query has the same shape as the first but reads V2 rows through ql5,
                ' ql6 and ql4. Its output column names match those of the first query.
                xl = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,para1,para2,para3,para4,para5,(select [" & Replace(CStr(ReportFilters.Item(4)), "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & ql6 & ","
                xl = xl & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                xl = xl & " select   V2.dated, V2.vchno,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & ql5 & " from vchitemref as V2 "
                xl = xl & " where "
                ' Ties the adjustment rows to the current outer row by concatenating its refcode
                ' into the WHERE clause. A null refcode would leave the comparison without a
                ' value.
                xl = xl & " ( " & ql4 & " and V2.refcode=" & rsSub.Fields("refcode").Value & ")" '' end of main item quer
                xl = xl & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
                Dim rsSub1 As ADODB.Recordset
                rsSub1 = New ADODB.Recordset

                ' A new recordset is opened for every outer row and closed after its rows are
                ' listed. Adjustment lines therefore appear directly under the row they belong to.
                rsSub1 = QueryExecutor.RunSqlQueryReturn(xl, 1)

                ' There is no abort check and no progress update inside this loop. An abort is
                ' noticed only when the next outer row starts.
                Do While rsSub1.EOF = False
                    ' The buffer is cleared again because it still holds the text of the outer row
                    ' or of the previous adjustment row.
                    cnt(0) = ""
                    cnt(1) = ""
                    cnt(2) = ""
                    cnt(3) = ""
                    cnt(4) = ""
                    cnt(5) = ""
                    cnt(6) = ""
                    cnt(7) = ""
                    cnt(8) = ""
                    cnt(9) = ""
                    cnt(10) = ""
                    cnt(11) = ""
                    cnt(12) = ""
                    cnt(13) = ""
                    cnt(14) = ""
                    cnt(15) = ""
                    cnt(16) = ""
                    cnt(17) = ""
                    cnt(18) = ""
                    cnt(19) = ""
                    cnt(20) = ""
                    cnt(21) = ""
                    cnt(22) = ""
                    cnt(23) = ""
                    cnt(24) = ""
                    cnt(25) = ""
                    cnt(26) = ""
                    cnt(27) = ""
                    cnt(28) = ""
                    cnt(29) = ""
                    cnt(30) = ""
                    cnt(31) = ""
                    cnt(32) = ""
                    cnt(33) = ""
                    cnt(34) = ""
                    cnt(35) = ""
                    cnt(36) = ""
                    cnt(37) = ""

                    ' The leading cells are filled exactly as for outer rows, so date, reference,
                    ' tracking, voucher number, type and parameters line up under the same
                    ' headers.
                    s = 0
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        cnt(s) = AD2MyDate(rsSub1.Fields("dated").Value)
                    Else
                        cnt(s) = Format(rsSub1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    s += 1
                    cnt(s) = rsSub1.Fields("refno").Value
                    s += 1
                    If ReportFilters(9) = "Y" Then
                        cnt(s) = rsSub1.Fields("t1").Value
                        s += 1
                    End If
                    cnt(s) = Trim(rsSub1.Fields("vchno").Value)
                    s += 1
                    cnt(s) = msRelObj.Vchtype2ShortName(rsSub1.Fields("vchtype").Value)
                    s += 1
                    ' One cell for each parameter column of the header, shown by name.
                    If rsCfg.Fields("numberofparameter").Value >= 1 And rsCfg.Fields("numberofparameter").Value <= 5 Then
                        For ParaNo As Integer = 1 To rsCfg.Fields("numberofparameter").Value
                            cnt(s) = msRelObj.MasterParameterCode2Name(rsSub1.Fields("para" & ParaNo).Value & "")
                            s += 1
                        Next
                    End If

                    ' An adjustment row puts the unit name in each group, leaves the generated and
                    ' consumed cells blank, shows the summed quantity as the adjustment, and shows
                    ' the running pending value.
                    If ReportFilters.Item(5) = "All" Then
                        If Not IsDBNull(rsSub1.Fields("mqty").Value) Then
                            cnt(s) = rsSub1.Fields("munit").Value
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            ' The adjustment amount is shown and added to its footer column in the
                            ' same way as generated and consumed quantities.
                            cnt(s) = FormatDecimal(rsSub1.Fields("mqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("mqty").Value), 2)
                            s += 1
                            ' The first adjustment row for a reference starts the balance at its
                            ' own quantity; later rows add to the carried value. For rows -5 then
                            ' 2, the first shows 5 after the sign flip below, and the second shows
                            ' 5 + 2 = 7.
                            If op_main_qty = 1 Then
                                main_qty = rsSub1.Fields("mqty").Value
                                op_Total_Mqty = main_qty
                                op_main_qty = 2
                            Else
                                main_qty = op_Total_Mqty + rsSub1.Fields("mqty").Value
                                op_Total_Mqty = main_qty
                            End If
                            ' The sign is dropped from the running value itself, not only from the
                            ' displayed text, so the positive value is carried into the next row's
                            ' sum, as in the example above.
                            If op_Total_Mqty < 0 Then op_Total_Mqty = (op_Total_Mqty) * -1
                            cnt(s) = FormatDecimal(op_Total_Mqty, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            ' The pending footer adds up each row's running value. In the example
                            ' above it gains 5 and then 7, for a total of 12, not the final
                            ' balance.
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Mqty, 2)
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If

                        ' The alternate unit keeps its own first-row flag and running total, so
                        ' its balance runs separately from the main unit's.
                        If Not IsDBNull(rsSub1.Fields("aqty").Value) Then
                            cnt(s) = rsSub1.Fields("aunit").Value
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = FormatDecimal(rsSub1.Fields("aqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("aqty").Value), 2)
                            s += 1
                            If op_alt_qty = 1 Then
                                alt_qty = rsSub1.Fields("aqty").Value
                                op_Total_Aqty = alt_qty
                                op_alt_qty = 2
                            Else
                                alt_qty = op_Total_Aqty + rsSub1.Fields("aqty").Value
                                op_Total_Aqty = alt_qty
                            End If
                            If op_Total_Aqty < 0 Then op_Total_Aqty = (op_Total_Aqty) * -1

                            cnt(s) = FormatDecimal(op_Total_Aqty, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Aqty, 2)
                            s += 1


                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If

                        ' The sub unit has its own flag and total as well. Its group closes the
                        ' fifteen "All" positions for adjustment rows.
                        If Not IsDBNull(rsSub1.Fields("sqty").Value) Then
                            cnt(s) = rsSub1.Fields("sunit").Value
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = FormatDecimal(rsSub1.Fields("sqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("sqty").Value), 2)
                            s += 1
                            If op_sub_qty = 1 Then
                                sub_qty = rsSub1.Fields("sqty").Value
                                op_Total_Sqty = sub_qty
                                op_sub_qty = 2
                            Else
                                sub_qty = op_Total_Sqty + rsSub1.Fields("sqty").Value
                                op_Total_Sqty = sub_qty
                            End If
                            If op_Total_Sqty < 0 Then op_Total_Sqty = (op_Total_Sqty) * -1

                            cnt(s) = FormatDecimal(op_Total_Sqty, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Sqty, 2)
                            s += 1
                        Else
                            'GenQty
                            cnt(s) = ""
                            s += 1
                            'Consume Qty
                            cnt(s) = ""
                            s += 1
                            'Adj Qty
                            cnt(s) = ""
                            s += 1
                            'Pend
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If
                    ElseIf ReportFilters.Item(5) = "Both" Then
                        ' In "Both" mode the adjustment rows follow the same AltUnit and SubUnit
                        ' tests as the headers, so the number of groups written matches the
                        ' layout.
                        If Frmstk.AltUnit = True Then
                            If Not IsDBNull(rsSub1.Fields("mqty").Value) Then
                                cnt(s) = rsSub1.Fields("munit").Value
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = FormatDecimal(rsSub1.Fields("mqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("mqty").Value), 2)
                                s += 1
                                If op_main_qty = 1 Then
                                    main_qty = rsSub1.Fields("mqty").Value
                                    op_Total_Mqty = main_qty
                                    op_main_qty = 2
                                Else
                                    main_qty = op_Total_Mqty + rsSub1.Fields("mqty").Value
                                    op_Total_Mqty = main_qty
                                End If
                                If op_Total_Mqty < 0 Then op_Total_Mqty = (op_Total_Mqty) * -1

                                cnt(s) = FormatDecimal(op_Total_Mqty, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Mqty, 2)
                                s += 1
                            Else
                                'GenQty
                                cnt(s) = ""
                                s += 1
                                'Consume Qty
                                cnt(s) = ""
                                s += 1
                                'Adj Qty
                                cnt(s) = ""
                                s += 1
                                'Pend
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                            End If

                            If Not IsDBNull(rsSub1.Fields("aqty").Value) Then
                                cnt(s) = rsSub1.Fields("aunit").Value
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = FormatDecimal(rsSub1.Fields("aqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("aqty").Value), 2)
                                s += 1
                                If op_alt_qty = 1 Then
                                    alt_qty = rsSub1.Fields("aqty").Value
                                    op_Total_Aqty = alt_qty
                                    op_alt_qty = 2
                                Else
                                    alt_qty = op_Total_Aqty + rsSub1.Fields("aqty").Value

                                    op_Total_Aqty = alt_qty
                                End If
                                If op_Total_Aqty < 0 Then op_Total_Aqty = (op_Total_Aqty) * -1

                                cnt(s) = FormatDecimal(op_Total_Aqty, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Aqty, 2)
                                s += 1
                            Else
                                'GenQty
                                cnt(s) = ""
                                s += 1
                                'Consume Qty
                                cnt(s) = ""
                                s += 1
                                'Adj Qty
                                cnt(s) = ""
                                s += 1
                                'Pend
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                            End If

                        End If

                        ' When both flags are on, this block continues the main-unit running total
                        ' from the AltUnit block, because op_main_qty is already 2. The second
                        ' main group therefore shows the main quantity added a second time.
                        If Frmstk.SubUnit = True Then
                            If Not IsDBNull(rsSub1.Fields("mqty").Value) Then
                                cnt(s) = rsSub1.Fields("munit").Value
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = FormatDecimal(rsSub1.Fields("mqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("mqty").Value), 2)
                                s += 1
                                If op_main_qty = 1 Then
                                    main_qty = rsSub1.Fields("mqty").Value
                                    op_Total_Mqty = main_qty
                                    op_main_qty = 2
                                Else
                                    main_qty = op_Total_Mqty + rsSub1.Fields("mqty").Value
                                    op_Total_Mqty = main_qty
                                End If
                                If op_Total_Mqty < 0 Then op_Total_Mqty = (op_Total_Mqty) * -1

                                cnt(s) = FormatDecimal(op_Total_Mqty, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Mqty, 2)
                                s += 1
                            Else
                                'GenQty
                                cnt(s) = ""
                                s += 1
                                'Consume Qty
                                cnt(s) = ""
                                s += 1
                                'Adj Qty
                                cnt(s) = ""
                                s += 1
                                'Pend
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                            End If

                            If Not IsDBNull(rsSub1.Fields("sqty").Value) Then
                                cnt(s) = rsSub1.Fields("sunit").Value
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                                cnt(s) = FormatDecimal(rsSub1.Fields("sqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("sqty").Value), 2)
                                s += 1
                                If op_sub_qty = 1 Then
                                    sub_qty = rsSub1.Fields("sqty").Value
                                    op_Total_Sqty = sub_qty
                                    op_sub_qty = 2
                                Else
                                    sub_qty = op_Total_Sqty + rsSub1.Fields("sqty").Value

                                    op_Total_Sqty = sub_qty
                                End If
                                If op_Total_Sqty < 0 Then op_Total_Sqty = (op_Total_Sqty) * -1

                                cnt(s) = FormatDecimal(op_Total_Sqty, 2)
                                If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                    Throw_Total_Footer(s) = 0
                                End If
                                Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Sqty, 2)
                                s += 1
                            Else
                                'GenQty
                                cnt(s) = ""
                                s += 1
                                'Consume Qty
                                cnt(s) = ""
                                s += 1
                                'Adj Qty
                                cnt(s) = ""
                                s += 1
                                'Pend
                                cnt(s) = ""
                                s += 1
                                cnt(s) = ""
                                s += 1
                            End If

                        End If

                    Else

                        ' Single-unit modes reuse the main-unit flag and running total whichever
                        ' unit is chosen, because only one quantity column exists in these modes.
                        If Not IsDBNull(rsSub1.Fields("qty").Value) Then
                            cnt(s) = rsSub1.Fields("unit").Value
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = FormatDecimal(rsSub1.Fields("qty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + CDbl(rsSub1.Fields("qty").Value), 2)
                            s += 1

                            If op_main_qty = 1 Then
                                main_qty = rsSub1.Fields("qty").Value
                                op_Total_Mqty = main_qty
                                op_main_qty = 2
                            Else
                                main_qty = op_Total_Mqty + rsSub1.Fields("qty").Value
                                op_Total_Mqty = main_qty
                            End If
                            If op_Total_Mqty < 0 Then op_Total_Mqty = (op_Total_Mqty) * -1

                            cnt(s) = FormatDecimal(op_Total_Mqty, 2)
                            If Len(Trim(Throw_Total_Footer(s))) = 0 Then
                                Throw_Total_Footer(s) = 0
                            End If
                            Throw_Total_Footer(s) = FormatDecimal(Throw_Total_Footer(s) + op_Total_Mqty, 2)
                            s += 1


                        Else

                            ' A null quantity leaves five blank cells, the same as the width of
                            ' the single unit group.
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                            cnt(s) = ""
                            s += 1
                        End If


                    End If

                    ' Adjustment rows go into the list straight after their outer row and use the
                    ' same Tag format, so selecting one identifies its own voucher.
                    objli = New System.Windows.Forms.ListViewItem(cnt)
                    objli.Tag = rsSub1.Fields("vchcode").Value & ";" & rsSub1.Fields("series").Value & ";" & rsSub1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(objli)

                    ' Moves to the next adjustment row. The loop ends when the recordset reaches
                    ' EOF.
                    rsSub1.MoveNext()

                Loop
                ' The per-reference recordset is closed before the next outer row, so only one
                ' adjustment recordset is open at a time.
                rsSub1.Close()
                rsSub.MoveNext()
            Loop
            ' After all outer rows are listed, moving to the next configuration row repeats the
            ' header and data building for it.
            rsSub.Close()
            rsCfg.MoveNext()
        Loop
        ' Reached only when the loop ends normally. Abort jumps go straight to the label below and
        ' leave this recordset and the inner ones unclosed.
        rsCfg.Close()

' Shared exit for a normal finish, the re-entry gate, and the abort check, so the list view is
' formatted the same way on every path.
ReportEnd:
        ' Details view with grid lines and full-row selection is applied on every exit, so the
        ' columns are visible even after an abort.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both shared flags are left True on exit. The caller must reset reportAbort before the
        ' next run that should produce rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Hands control back to the message loop once more, so the hidden progress bar and the
        ' reformatted list are repainted before the method returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
