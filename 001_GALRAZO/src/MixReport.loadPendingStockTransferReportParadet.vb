' Builds a stock transfer statement for one item in a ListView. The item's quantities are split by
' its configured parameters and by main, alternate or sub unit, as the unit filter asks. The
' columns come first, from the parameterconfig row for the item's group. Rows then come from
' vchitemref: each Method 1 row for the chosen voucher number and date range, followed at once by
' the Method 2 rows that share its refcode, with a running pending balance per unit. ReportFilters
' carries every input by position, and Throw_Total_Footer collects per-column totals at the same
' index each row cell uses. The row loop stops once AppGlobals.reportAbort is True.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 item name, 1 and 8 numeric v4 and v5 filters, 2 and 3
    ''' the from and to dates, 4 the master1 column used for the item name, 5 the unit mode, 6 "Due"
    ''' to filter on due date, 7 the voucher number, and 9 "Y" to add a tracking column.
    ''' Throw_Total_Footer is ByRef and is added to in place, so totals build up in the caller's
    ''' array. ReportReload is both read and set here.
    ''' </summary>
    Public Sub loadPendingStockTransferReportParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company date type is compared with this constant when each row's date is formatted.
        ' A match sends the raw value through FromMfgDbDate; any other type is printed as
        ' dd-MM-yyyy.
        Const mfgDbDate As String = CompanyDateTypeAD
        Dim CurrentCompany As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim irow As Long

        ' Despite their names, mqty1 and aqty1 end up holding SQL fragments for the reference
        ' query, just as one and two do for the main query. SWhereOneverall and
        ' SWhereOneOverallRef hold the WHERE bodies for those two queries.
        Dim SWhereOneverall, SWhereOneOverallRef, mqty1, aqty1, sqty1, one, two As String
        Dim advstockcode As Long
        ' Second call in a row with Refresh checked: if ReportReload is already True from an
        ' earlier run, the abort flags are raised, the bar is hidden, and control jumps to
        ' ReportEnd without touching the list. The existing rows stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        Else
            ' Marks that a load has started, so the next call with Refresh checked takes the
            ' early-exit branch above.
            ReportReload = True
        End If
        LableHading.Text = "Stock Transfer Statement Details with Parameters"
        ' Both items and columns are cleared because the layout below depends on the unit mode,
        ' tracking flag and parameter count. A previous run may have used a different set, and
        ' leftover columns would shift every cell.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Throw_Total_Footer is passed in here before any row is added. Every total below treats a
        ' blank or Nothing entry as 0 and then adds to it, so whatever this call leaves in the
        ' array becomes the starting value of each column total.
        callAtrributesetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        'clear and reset  All SUM or Total footer labels according to user selection
        callAtrributesetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        'Get User Defind Selected Parameter Configuration : Checking its Exists or Not
        Dim paraitemsql, QryStr, SelectedQty, SelectedSum, Advselectedfld, stVchtype, advitemcode As String
        Dim ParaQry As New ADODB.Recordset
        Dim stcode As Long
        Dim macode As MasterConfig.udtMasterItemGrp

        ' The item group is found through a chain: item name in ReportFilters(0) to item code,
        ' item code to its parent group code, then that group's master settings. The group's
        ' ParameterConfigType decides which parameterconfig row describes the parameters.
        macode = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0)))
        ' A SINGLE configuration reads the shared row stored under itemgrpcode -1. Any other type
        ' reads the row for the item's own parent group, found again through master1.parentgrp.
        If macode.ParameterConfigType = UDT.MasterParameterConfigType.SINGLE Then
            paraitemsql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            paraitemsql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & ")"
        End If
        ' ParaQry stays open for the whole method. Its numberofparameter field is read again for
        ' every data row to decide how many parameter cells to fill.
        ParaQry = QueryExecutor.RunSqlQueryReturn(paraitemsql, 1)
        ' Each parameterconfig row returned adds the complete column set and runs the whole data
        ' pass again. If no row is returned, no columns or rows are added and control falls
        ' straight through to ReportEnd.
        Do Until ParaQry.EOF
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The optional tracking column sits at index 2. When ReportFilters(9) is "Y", every
            ' later cell shifts right by one, and the row code below follows the same rule so
            ' cells stay aligned with headers.
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' One header per configured parameter, labelled with the name stored in p1..p5. A
            ' numberofparameter outside 1 to 5 adds no parameter columns, and the row code then
            ' writes no parameter cells either.
            If ParaQry.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & ParaQry.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaQry.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & ParaQry.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaQry.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaQry.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & ParaQry.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaQry.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaQry.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaQry.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & ParaQry.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaQry.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaQry.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaQry.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaQry.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & ParaQry.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaQry.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaQry.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaQry.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & ParaQry.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If

            ' Every unit block has five columns: unit name, Generated, Consumed, Adj. and Pending.
            ' "All" adds main, alternate and sub blocks (15 columns). "Both" adds ten columns for
            ' each unit option the company has enabled. Any other mode adds one five-column block.
            If ReportFilters.Item(5) = "All" Then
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
            ElseIf ReportFilters.Item(5) = "Both" Then

                ' In "Both" mode the main block is paired with the alternate block and,
                ' separately, with the sub block. With both options on, the Main Unit block
                ' appears twice, giving 20 quantity columns.
                If CurrentCompany.AltUnit = True Then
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

                If CurrentCompany.SubUnit = True Then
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
                ' Single-unit modes ("Main", "Alternate", "Sub") share this one block. The unit
                ' name shown comes from the query's unit column, which picks master1 v1, v4 or v8
                ' according to the mode.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If

            ' Called only after all columns exist, so saved settings under this report key apply
            ' to the final column set.
            LoadListViewSetting("PendingStockTransferReportParadet", MastList)
            ' The header shows the date filter text exactly as entered. The same strings are
            ' passed through CDate for the SQL, so text that CDate cannot read raises an error
            ' before any query runs.
            Lbl_Header2.Text = "From : " & ReportFilters.Item(2) & ", To : " & ReportFilters.Item(3)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(0)
            ' "Due" filters both the main and the reference rows on duedate; any other value
            ' filters on dated. The same date column is used in all three WHERE strings so parent
            ' and reference rows come from the same window.
            If ReportFilters.Item(6) = "Due" Then
                ' Parent rows must all match: Method 1, the voucher number from ReportFilters(7),
                ' the chosen item, rectype 41, t3 '1', the date range, v4 and v5 equal to the
                ' numeric filters, and v6 of 1 or 2. Quotes in the voucher number are doubled, so
                ' A'1 is sent as 'A''1'. Val turns non-numeric text into 0.
                SWhereOneverall = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and V1.rectype in (" & 41 & ") and V1.t3='1' and V1.duedate>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and V1.duedate<= " & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and V1.v4=" & Val(ReportFilters.Item(1)) & " and V1.v5=" & Val(ReportFilters.Item(8)) & " and V1.v6 in(1,2) "
                ' Reference rows use the same filters but Method 2 and no voucher number. Each
                ' parent row later appends its own refcode, so only references to that parent are
                ' fetched.
                SWhereOneOverallRef = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and V2.rectype in (" & 41 & ") and V2.t3='1' and V2.duedate>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and V2.duedate<=" & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and V2.v4=" & Val(ReportFilters.Item(1)) & " and V2.v5=" & Val(ReportFilters.Item(8)) & " and V2.v6 in(1,2) "
                advitemcode = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and t.rectype in (" & 41 & ") and t.t3='1' and t.duedate>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and t.duedate<=" & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and t.v4=" & Val(ReportFilters.Item(1)) & " and t.v5=" & Val(ReportFilters.Item(8)) & " and t.v6 in(1,2) "
            Else
                SWhereOneverall = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and V1.rectype in (" & 41 & ") and V1.t3='1' and V1.dated>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and V1.dated<= " & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and V1.v4=" & Val(ReportFilters.Item(1)) & " and V1.v5=" & Val(ReportFilters.Item(8)) & " and V1.v6 in(1,2) "
                SWhereOneOverallRef = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and V2.rectype in (" & 41 & ") and V2.t3='1' and V2.dated>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and V2.dated<=" & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and V2.v4=" & Val(ReportFilters.Item(1)) & " and V2.v5=" & Val(ReportFilters.Item(8)) & " and V2.v6 in(1,2) "
                advitemcode = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(0), UDT.MasterType.Item, 0) & " and t.rectype in (" & 41 & ") and t.t3='1' and t.dated>=" & CDateDbString(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated<=" & CDateDbString(CDate(ReportFilters.Item(3)), 0, False) & " and t.v4=" & Val(ReportFilters.Item(1)) & " and t.v5=" & Val(ReportFilters.Item(8)) & " and t.v6 in(1,2) "
            End If
            ' one adds quantity columns to the inner select from V1, and two sums them in the
            ' outer select and adds unit-name subqueries. The aliases (mqty/aqty/sqty for "All"
            ' and "Both", qty/unit otherwise) are the field names the row code reads later.
            If ReportFilters.Item(5) = "All" Then
                one = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                ' Unit names are looked up from the item's master1 row with mastertype 6: its v1
                ' code gives the main unit, v4 the alternate unit and v8 the sub unit. Each code
                ' is then resolved to a master1 name.
                two = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters.Item(5) = "Both" Then

                ' The "Both" projections are assembled in steps. AltUnit sets main plus alternate;
                ' with SubUnit as well the sub columns are appended; with SubUnit alone main plus
                ' sub replaces them. With neither option on, one and two stay empty and no
                ' quantity columns are selected.
                If CurrentCompany.AltUnit = True Then
                    one = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    two = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If

                If CurrentCompany.SubUnit = True And CurrentCompany.AltUnit = True Then
                    one = one & ",V1.SubQty as sqty1"
                    two = two & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf CurrentCompany.SubUnit = True Then
                    one = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    two = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters.Item(5) = "Main" Then
                one = ",V1.MainQty as qty1"
                two = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                one = ",V1.AltQty as qty1"
                two = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Sub" Then
                one = ",V1.SubQty as qty1"
                two = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' The reference query repeats the same unit choices over V2. Every sum is multiplied
            ' by -1, so a group whose stored quantities add up to -30 reports 30, and one adding
            ' up to 30 reports -30.
            If ReportFilters.Item(5) = "All" Then
                mqty1 = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                aqty1 = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty ,sum(sqty1)*-1 as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters.Item(5) = "Both" Then

                If CurrentCompany.AltUnit = True Then
                    mqty1 = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    aqty1 = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"

                End If

                If CurrentCompany.SubUnit = True And CurrentCompany.AltUnit = True Then
                    mqty1 = mqty1 & ",V2.SubQty as sqty1"
                    aqty1 = aqty1 & " ,sum(sqty1)*-1 as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf CurrentCompany.SubUnit = True Then
                    mqty1 = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    aqty1 = " ,sum(mqty1)*-1 as mqty ,sum(sqty1)*-1 as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters.Item(5) = "Main" Then
                mqty1 = ",V2.MainQty as qty1"
                aqty1 = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Alternate" Then
                mqty1 = ",V2.AltQty as qty1"
                aqty1 = " ,sum(qty1)*-1 as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters.Item(5) = "Sub" Then
                mqty1 = ",V2.SubQty as qty1"
                aqty1 = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' Index 40 gives 41 slots. The widest layout uses 31 cells: five fixed columns,
            ' tracking, five parameters and twenty quantity columns in "Both" mode. The same array
            ' is reused for every parent and reference row.
            Dim ReceiptData(40) As String
            Dim rowid As Long
            rowid = -1
            ' The outer select reads the derived table v built from V1 and adds the summed
            ' quantities and unit names from two. It also looks up the voucher's seriescode from
            ' tran1, which ends up in each row's Tag.
            QryStr = "select dated,vchno,v4,v5,v6,t1,refcode,refno,para1,para2,para3,para4,para5,itemcode ,(select " & QuoteColumnName(CStr(ReportFilters.Item(4))) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" + two + ","
            QryStr = QryStr + " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
            QryStr = QryStr + " select   V1.dated,V1.para1,V1.para2,V1.para3,V1.para4,V1.para5, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" + one + " from vchitemref as V1 "
            QryStr = QryStr + " where "
            QryStr = QryStr + " ( " + SWhereOneverall + ")"
            ' Grouping on voucher, refcode, v6, parameters and party merges lines that share all
            ' of them into one row with summed quantity. For example, two lines of 10 and 15 on
            ' the same voucher and reference become one row of 25. Because v6 is in the key, each
            ' row carries a single v6 value.
            QryStr = QryStr + " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
            Dim SUm_TH_mqty As Double = 0, SUm_TH_AQty As Double = 0
            ' Mainqty, Altqty and Subqty hold the running pending balance. Each parent row resets
            ' them, and each of its reference rows then subtracts from them. They are declared
            ' outside the row loop, so only that reset stops one parent's balance from leaking
            ' into the next.
            Dim Mainqty As Double = 0
            Dim Altqty As Double = 0
            Dim Subqty As Double = 0
            Dim Ratio1 As Double = 1
            Dim AltRatio As Double = 1
            Dim SubRatio As Double = 1
            Dim PMainRatio As Double = 0, PAltRatio As Double = 0, PSubRatio As Double = 0
            Dim TotalMasterRep As New ADODB.Recordset
            TotalMasterRep = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
            ' irow counts parent rows only; reference rows do not move the progress bar.
            irow = 1
            Do Until TotalMasterRep.EOF
                ' The flag is checked once per parent row, not per reference row, so a stop takes
                ' effect before the next parent. The method sets the flag to True itself at
                ' ReportEnd and never clears it, so it must be False on entry for any row to be
                ' listed.
                If AppGlobals.reportAbort = True Then GoTo ReportEnd
                ' The value is worked out before irow is incremented, so with 4 parent rows the
                ' bar shows 25, 50, 75 and finally 100.
                PrgressBar.Value = ((irow / TotalMasterRep.RecordCount) * 100)
                irow = irow + 1
                ' Blanking the shared array first stops text from the previous row showing up in
                ' cells this row leaves unwritten, for example when no unit branch writes
                ' anything.
                ReceiptData(0) = ""
                ReceiptData(1) = ""
                ReceiptData(2) = ""
                ReceiptData(3) = ""
                ReceiptData(4) = ""
                ReceiptData(5) = ""
                ReceiptData(6) = ""
                ReceiptData(7) = ""
                ReceiptData(8) = ""
                ReceiptData(9) = ""
                ReceiptData(10) = ""
                ReceiptData(11) = ""
                ReceiptData(12) = ""
                ReceiptData(13) = ""
                ReceiptData(14) = ""
                ReceiptData(15) = ""
                ReceiptData(16) = ""
                ReceiptData(17) = ""
                ReceiptData(18) = ""
                ReceiptData(19) = ""
                ReceiptData(20) = ""
                ReceiptData(21) = ""
                ReceiptData(22) = ""
                ReceiptData(23) = ""
                ReceiptData(24) = ""
                ReceiptData(25) = ""
                ReceiptData(26) = ""
                ReceiptData(27) = ""
                ReceiptData(28) = ""
                ReceiptData(29) = ""
                ReceiptData(30) = ""
                ReceiptData(31) = ""
                ReceiptData(32) = ""
                ReceiptData(33) = ""
                ReceiptData(34) = ""
                ReceiptData(35) = ""
                ReceiptData(36) = ""
                ReceiptData(37) = ""
                Dim p As Integer
                p = 0

                ' The parent row's own quantities seed the running balances its reference rows
                ' subtract from. Only Mainqty is used in single-unit modes, where the query
                ' returns one qty column.
                If ReportFilters.Item(5) = "All" Or ReportFilters.Item(5) = "Both" Then
                    Mainqty = TotalMasterRep.Fields("mqty").Value
                    Altqty = TotalMasterRep.Fields("aqty").Value
                    Subqty = TotalMasterRep.Fields("sqty").Value
                Else
                    Mainqty = TotalMasterRep.Fields("qty").Value
                End If
                ' Cells are written in header order, with p pointing at the next free cell. Every
                ' branch below must advance p exactly once per column, or all later cells land
                ' under the wrong header.
                If AppGlobals.Comp_CompanyDateType = mfgDbDate Then
                    ReceiptData(p) = FromMfgDbDate(TotalMasterRep.Fields("dated").Value)
                Else
                    ReceiptData(p) = Format(TotalMasterRep.Fields("dated").Value, "dd-MM-yyyy")
                End If
                p = p + 1
                ReceiptData(p) = TotalMasterRep.Fields("refno").Value
                p = p + 1
                If ReportFilters.Item(9) = "Y" Then
                    ReceiptData(p) = TotalMasterRep.Fields("t1").Value
                    p = p + 1
                End If
                ' The W.O. No. column shows the voucher number, trimmed of surrounding spaces.
                ReceiptData(p) = Trim(TotalMasterRep.Fields("vchno").Value)
                p = p + 1
                ' The numeric vchtype is shown as its short name. The raw value is still kept in
                ' the row's Tag.
                ReceiptData(p) = MasterData.Vchtype2ShortName(TotalMasterRep.Fields("vchtype").Value)
                p = p + 1
                ' Parameter cells follow the same count as the headers, read from the current
                ' ParaQry row. Each stored parameter code is turned into its display name.
                If ParaQry.Fields("numberofparameter").Value = 1 Then
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para1").Value)
                    p = p + 1
                ElseIf ParaQry.Fields("numberofparameter").Value = 2 Then
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para1").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para2").Value)
                    p = p + 1
                ElseIf ParaQry.Fields("numberofparameter").Value = 3 Then
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para1").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para2").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para3").Value)
                    p = p + 1
                ElseIf ParaQry.Fields("numberofparameter").Value = 4 Then
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para1").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para2").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para3").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para4").Value)
                    p = p + 1
                ElseIf ParaQry.Fields("numberofparameter").Value = 5 Then
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para1").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para2").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para3").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para4").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.MasterParameterCode2Name(TotalMasterRep.Fields("para5").Value)
                    p = p + 1
                End If
                ' For a parent row, each unit block is unit name, then the quantity under
                ' Generated when v6 is 1 or under Consumed when v6 is 2, then blank Adj. and
                ' Pending cells. A row with v6 of 1 and mqty 100 reads: unit, 100, blank, blank,
                ' blank.
                If ReportFilters.Item(5) = "All" Then
                    If Not IsDBNull(TotalMasterRep.Fields("mqty").Value) Then

                        ReceiptData(p) = TotalMasterRep.Fields("munit").Value
                        p = p + 1
                        If TotalMasterRep.Fields("v6").Value = 1 Then

                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)
                            ' The footer slot is blanked or zeroed first because adding a Double
                            ' to an empty string fails the numeric conversion. Trim of Nothing
                            ' also gives length 0, so unset slots are covered.
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            ' The stored total is a formatted string; the addition converts it
                            ' back to a number, adds the row value, and formats it again. A slot
                            ' holding 100.00 plus a row of 25 becomes 125.00 under the same column
                            ' index.
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If TotalMasterRep.Fields("v6").Value = 2 Then

                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If

                        ' Adjustment and pending stay blank on parent rows. Those two cells are
                        ' filled only on the reference rows that follow.
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                    Else
                        ' A null main sum still writes five blank cells, so the alternate and sub
                        ' blocks stay under their own headers.
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1

                    End If
                    ' Same five-cell pattern for the alternate unit, read from aqty and aunit.
                    If Not IsDBNull(TotalMasterRep.Fields("aqty").Value) Then

                        ReceiptData(p) = TotalMasterRep.Fields("aunit").Value
                        p = p + 1
                        If TotalMasterRep.Fields("v6").Value = 1 Then

                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("aqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("aqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If TotalMasterRep.Fields("v6").Value = 2 Then

                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("aqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("aqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1

                    Else
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                    End If
                    ' Same pattern for the sub unit, read from sqty and sunit.
                    If Not IsDBNull(TotalMasterRep.Fields("sqty").Value) Then
                        ReceiptData(p) = TotalMasterRep.Fields("sunit").Value
                        p = p + 1
                        If TotalMasterRep.Fields("v6").Value = 1 Then
                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("sqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If TotalMasterRep.Fields("v6").Value = 2 Then
                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("sqty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                    Else
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                    End If
                ElseIf ReportFilters.Item(5) = "Both" Then
                    ' "Both" mode writes the blocks in the order the columns were added: main then
                    ' alternate when AltUnit is on, then main again and sub when SubUnit is on.
                    ' The two main blocks land at different indexes, so each keeps its own footer
                    ' total.
                    If CurrentCompany.AltUnit = True Then
                        If Not IsDBNull(TotalMasterRep.Fields("mqty").Value) Then
                            ReceiptData(p) = TotalMasterRep.Fields("munit").Value
                            p = p + 1
                            If TotalMasterRep.Fields("v6").Value = 1 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If TotalMasterRep.Fields("v6").Value = 2 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If Not IsDBNull(TotalMasterRep.Fields("aqty").Value) Then
                            ReceiptData(p) = TotalMasterRep.Fields("aunit").Value
                            p = p + 1
                            If TotalMasterRep.Fields("v6").Value = 1 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("aqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If TotalMasterRep.Fields("v6").Value = 2 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("aqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                    End If
                    ' The main quantity is written a second time here so the main-plus-sub block
                    ' is complete on its own. It adds to a different Throw_Total_Footer slot from
                    ' the first main block.
                    If CurrentCompany.SubUnit = True Then

                        If Not IsDBNull(TotalMasterRep.Fields("mqty").Value) Then
                            ReceiptData(p) = TotalMasterRep.Fields("munit").Value
                            p = p + 1
                            If TotalMasterRep.Fields("v6").Value = 1 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If TotalMasterRep.Fields("v6").Value = 2 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("mqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If Not IsDBNull(TotalMasterRep.Fields("sqty").Value) Then
                            ReceiptData(p) = TotalMasterRep.Fields("sunit").Value
                            p = p + 1
                            If TotalMasterRep.Fields("v6").Value = 1 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("sqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If TotalMasterRep.Fields("v6").Value = 2 Then
                                ReceiptData(p) = FormatNum(TotalMasterRep.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("sqty").Value), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                    End If
                Else
                    If Not IsDBNull(SUm_TH_AQty) Then
                        ' Single-unit modes write one block from the generic qty and unit fields,
                        ' using the same Generated or Consumed placement by v6.
                        ReceiptData(p) = TotalMasterRep.Fields("unit").Value
                        p = p + 1
                        If TotalMasterRep.Fields("v6").Value = 1 Then
                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("qty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If
                        If TotalMasterRep.Fields("v6").Value = 2 Then
                            ReceiptData(p) = FormatNum(TotalMasterRep.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(TotalMasterRep.Fields("qty").Value), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                        End If

                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                    Else

                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1
                        ReceiptData(p) = ""
                        p = p + 1

                    End If
                End If

                ' The parent row is added before its references are queried, so the list shows
                ' each parent directly above the reference rows that reduce its balance.
                Dim einvlist1 As New ListViewItem(ReceiptData)
                ' The Tag holds voucher code, series code and voucher type, each followed by a
                ' semicolon, so splitting it on ";" yields the three values and a trailing empty
                ' part.
                einvlist1.Tag = TotalMasterRep.Fields("vchcode").Value & ";" & TotalMasterRep.Fields("series").Value & ";" & TotalMasterRep.Fields("vchtype").Value & ";"
                MastList.Items.Add(einvlist1)

                ' For each parent row, the reference query is rebuilt from the negated projections
                ' in aqty1 and the V2 filter. It also returns the parameters, vchcode, series and
                ' vchtype in the same shape as the parent query.
                QryStr = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,para1,para2,para3,para4,para5,(select " & QuoteColumnName(CStr(ReportFilters.Item(4))) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" + aqty1 + ","
                QryStr = QryStr + " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                QryStr = QryStr + " select   V2.dated, V2.vchno,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" + mqty1 + " from vchitemref as V2 "
                QryStr = QryStr + " where "

                ' The parent's refcode is added as a bare number, which ties the reference rows to
                ' this parent only.
                QryStr = QryStr + " ( " + SWhereOneOverallRef + " and V2.refcode=" & TotalMasterRep.Fields("refcode").Value & ")"
                QryStr = QryStr + " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
                Dim ts As New ADODB.Recordset
                ' One extra query runs per parent row, so a range with N parent rows runs N+1 data
                ' queries for each parameterconfig row.
                ts = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
                Do Until ts.EOF

                    ' The array still holds the parent row, or the previous reference row, so it
                    ' is cleared again before this reference row is written.
                    ReceiptData(0) = ""
                    ReceiptData(1) = ""
                    ReceiptData(2) = ""
                    ReceiptData(3) = ""
                    ReceiptData(4) = ""
                    ReceiptData(5) = ""
                    ReceiptData(6) = ""
                    ReceiptData(7) = ""
                    ReceiptData(8) = ""
                    ReceiptData(9) = ""
                    ReceiptData(10) = ""
                    ReceiptData(11) = ""
                    ReceiptData(12) = ""
                    ReceiptData(13) = ""
                    ReceiptData(14) = ""
                    ReceiptData(15) = ""
                    ReceiptData(16) = ""
                    ReceiptData(17) = ""
                    ReceiptData(18) = ""
                    ReceiptData(19) = ""
                    ReceiptData(20) = ""
                    ReceiptData(21) = ""
                    ReceiptData(22) = ""
                    ReceiptData(23) = ""
                    ReceiptData(24) = ""
                    ReceiptData(25) = ""
                    ReceiptData(26) = ""
                    ReceiptData(27) = ""
                    ReceiptData(28) = ""
                    ReceiptData(29) = ""
                    ReceiptData(30) = ""
                    ReceiptData(31) = ""
                    ReceiptData(32) = ""
                    ReceiptData(33) = ""
                    ReceiptData(34) = ""
                    ReceiptData(35) = ""
                    ReceiptData(36) = ""
                    ReceiptData(37) = ""

                    p = 0
                    If AppGlobals.Comp_CompanyDateType = mfgDbDate Then
                        ReceiptData(p) = FromMfgDbDate(ts.Fields("dated").Value)
                    Else
                        ReceiptData(p) = Format(ts.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    p = p + 1
                    ReceiptData(p) = ts.Fields("refno").Value
                    p = p + 1
                    If ReportFilters.Item(9) = "Y" Then
                        ReceiptData(p) = ts.Fields("t1").Value
                        p = p + 1
                    End If
                    ReceiptData(p) = Trim(ts.Fields("vchno").Value)
                    p = p + 1
                    ReceiptData(p) = MasterData.Vchtype2ShortName(ts.Fields("vchtype").Value)
                    p = p + 1
                    If ParaQry.Fields("numberofparameter").Value = 1 Then
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para1").Value)
                        p = p + 1
                    ElseIf ParaQry.Fields("numberofparameter").Value = 2 Then
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para1").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para2").Value)
                        p = p + 1
                    ElseIf ParaQry.Fields("numberofparameter").Value = 3 Then
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para1").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para2").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para3").Value)
                        p = p + 1
                    ElseIf ParaQry.Fields("numberofparameter").Value = 4 Then
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para1").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para2").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para3").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para4").Value)
                        p = p + 1
                    ElseIf ParaQry.Fields("numberofparameter").Value = 5 Then
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para1").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para2").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para3").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para4").Value)
                        p = p + 1
                        ReceiptData(p) = MasterData.MasterParameterCode2Name(ts.Fields("para5").Value)
                        p = p + 1
                    End If

                    ' A reference row places its quantity in the fourth cell of each block (Adj.
                    ' Qty) and leaves Generated and Consumed blank. The fifth cell gets the
                    ' balance left after subtracting it.
                    If ReportFilters.Item(5) = "All" Then
                        If Not IsDBNull(ts.Fields("mqty").Value) Then
                            ReceiptData(p) = ts.Fields("munit").Value
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = FormatNum(ts.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("mqty").Value), 2)
                            p = p + 1
                            ' With a parent mqty of 100 and references of 30 and then 50, the
                            ' pending cells read 70 and then 20.
                            Mainqty = Mainqty - ts.Fields("mqty").Value
                            ' Pending is shown without its sign. If the running value reaches -5,
                            ' the cell shows 5, and the next receipt subtracts from -5.
                            ReceiptData(p) = FormatNum(Math.Abs(Mainqty), 2)

                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            ' The pending footer adds each reference row's shown pending, not the
                            ' final balance. In the example above the column total becomes 70 + 20
                            ' = 90.
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Mainqty), 2)
                            p = p + 1
                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                        End If
                        If Not IsDBNull(ts.Fields("aqty").Value) Then
                            ReceiptData(p) = ts.Fields("aunit").Value
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                            ReceiptData(p) = FormatNum(ts.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("aqty").Value), 2)
                            p = p + 1
                            ' Alternate-unit balance, run from the parent's aqty exactly as
                            ' Mainqty is for the main unit.
                            Altqty = Altqty - ts.Fields("aqty").Value
                            ReceiptData(p) = FormatNum(Math.Abs(Altqty), 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Altqty), 2)
                            p = p + 1

                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                        End If
                        If Not IsDBNull(ts.Fields("sqty").Value) Then
                            ReceiptData(p) = ts.Fields("sunit").Value
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1


                            ReceiptData(p) = FormatNum(ts.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("sqty").Value), 2)
                            p = p + 1
                            ' Sub-unit balance, run from the parent's sqty in the same way.
                            Subqty = Subqty - ts.Fields("sqty").Value
                            ReceiptData(p) = FormatNum(Math.Abs(Subqty), 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Subqty), 2)
                            p = p + 1

                        Else
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                        End If
                    ElseIf ReportFilters.Item(5) = "Both" Then
                        ' In "Both" mode the reference blocks mirror the parent layout. The main
                        ' balance is reduced inside the alternate section and, when SubUnit is
                        ' also on, again inside the sub section, both times from the same Mainqty
                        ' variable.
                        If CurrentCompany.AltUnit = True Then
                            If Not IsDBNull(ts.Fields("mqty").Value) Then
                                ReceiptData(p) = ts.Fields("munit").Value
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = FormatNum(ts.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("mqty").Value), 2)
                                p = p + 1
                                Mainqty = Mainqty - ts.Fields("mqty").Value
                                ReceiptData(p) = FormatNum(Math.Abs(Mainqty), 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Mainqty), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If Not IsDBNull(ts.Fields("aqty").Value) Then
                                ReceiptData(p) = ts.Fields("aunit").Value
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = FormatNum(ts.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("aqty").Value), 2)
                                p = p + 1
                                Altqty = Altqty - ts.Fields("aqty").Value
                                ReceiptData(p) = FormatNum(Math.Abs(Altqty), 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Altqty), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                            End If

                        End If
                        If CurrentCompany.SubUnit = True Then
                            If Not IsDBNull(ts.Fields("mqty").Value) Then
                                ReceiptData(p) = ts.Fields("munit").Value
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = FormatNum(ts.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("mqty").Value), 2)
                                p = p + 1
                                ' Mainqty here continues from any value already reduced in the
                                ' main-plus-alternate block above. With both options on, a
                                ' reference of 30 against 100 shows 70 in the first main block and
                                ' 40 in this one.
                                Mainqty = Mainqty - ts.Fields("mqty").Value
                                ReceiptData(p) = FormatNum(Math.Abs(Mainqty), 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Mainqty), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                            If Not IsDBNull(ts.Fields("sqty").Value) Then
                                ReceiptData(p) = ts.Fields("sunit").Value
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1

                                ReceiptData(p) = FormatNum(ts.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("sqty").Value), 2)
                                p = p + 1
                                Subqty = Subqty - ts.Fields("sqty").Value
                                ReceiptData(p) = FormatNum(Math.Abs(Subqty), 2)
                                If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                    Throw_Total_Footer(p) = 0
                                End If
                                Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Subqty), 2)
                                p = p + 1
                            Else
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                                ReceiptData(p) = ""
                                p = p + 1
                            End If
                        End If
                    Else
                        ' Single-unit reference rows follow the same pattern with qty and unit.
                        ' They reduce Mainqty, which holds the parent's qty in these modes.
                        If Not IsDBNull(SUm_TH_AQty) Then
                            ReceiptData(p) = ts.Fields("unit").Value
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                            ReceiptData(p) = FormatNum(ts.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + CDbl(ts.Fields("qty").Value), 2)
                            p = p + 1
                            Mainqty = Mainqty - ts.Fields("qty").Value
                            ReceiptData(p) = FormatNum(Math.Abs(Mainqty), 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = FormatNum(Throw_Total_Footer(p) + Math.Abs(Mainqty), 2)
                            p = p + 1
                        Else

                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1
                            ReceiptData(p) = ""
                            p = p + 1

                        End If
                    End If
                    ' Each reference row goes straight after its parent, or after the previous
                    ' reference of the same parent. Its Tag is built the same way, so actions
                    ' driven by the Tag open the reference voucher.
                    Dim einvlist As New ListViewItem(ReceiptData)
                    einvlist.Tag = ts.Fields("vchcode").Value & ";" & ts.Fields("series").Value & ";" & ts.Fields("vchtype").Value & ";"
                    MastList.Items.Add(einvlist)
                    ts.MoveNext()
                Loop

                'End of Master  TotalMaster
                TotalMasterRep.MoveNext()
            Loop
            ' Moves to the next parameterconfig row. If there is one, the column set is appended
            ' again and the whole data pass repeats under it.
            ParaQry.MoveNext()
        Loop
' Reached after normal completion, after an abort inside the row loop, or from the early Refresh
' exit. In every case the list is left in Details view with grid lines and full-row selection.
ReportEnd:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True on every exit. The next run's abort check will fire on its
        ' first parent row unless reportAbort is reset to False before then.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps the caller-chosen column name in square brackets and doubles any closing bracket
    ''' inside it. Name]x becomes [Name]]x], so a bracket in the name cannot end the identifier
    ''' early; the result is placed directly in the item-name subquery.
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & Replace(columnName, "]", "]]") & "]"
    End Function


End Class
