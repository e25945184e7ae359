' Builds the work order statement adjustment details report into a ListView. Columns are laid out
' from the unit mode and tracking flag in ReportFilters. One grouped query returns Method=1
' vouchers for the chosen item and date window, and for each of those rows a second query returns
' the Method=2 vouchers that share its refcode, which are listed directly beneath it. Quantities
' go into per-unit groups of Unit, Generated, Consumed, Adj. and Pending columns, while
' Throw_Total_Footer collects column totals by column position. ReportReload, RefreshReport and
' the AppGlobals flags decide whether a call rebuilds the list or leaves it alone.
Imports DS = System.Data.SQLite
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList in place and leaves the footer totals in Throw_Total_Footer for the caller;
    ''' ReportReload is written back so the caller can see that a build has happened. ReportFilters
    ''' is read by position: 0 item name, 1 and 8 the v4 and v5 values, 2 and 3 the inclusive date
    ''' bounds, 4 the item name column, 5 the unit mode, 6 the date column choice, 7 the voucher
    ''' number, 9 the tracking flag and 10 the refcode. Both date filters must convert with CDate,
    ''' or the call throws before any query runs.
    ''' </summary>
    Public Sub loadWorkOrderStatementAdjdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a build has already happened, the list, its columns
        ' and the footers are left exactly as they are. Only the abort flags are raised and the
        ' progress bar hidden, and the shared closing steps at the end still run. With the box
        ' unticked, every call rebuilds.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set first, so that a later call with RefreshReport ticked takes the short path above
            ' instead of running both queries again.
            ReportReload = True
            LableHading.Text = "Work Order Statement Adjustment Details"
            ' Items and columns are both cleared because the column set depends on the filters and
            ' inventory settings and can differ from the previous build; stale columns would
            ' misalign every row written below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' setFooter receives the header and footer labels and the totals array before any row
            ' is added, so it runs ahead of the accumulation into Throw_Total_Footer further down.
            setFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            setFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Every layout starts with these fixed columns. Row building below writes the same
            ' fields in the same order, so column positions and strArr indexes match one for one.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The tracking column is added only when filter 9 is exactly "Y". Row building checks
            ' the same flag, so every later column index shifts by one: with it on, W.O. No. sits
            ' at index 3 and the first unit column at 5; with it off, they sit at 2 and 4.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' In "All" mode three groups of five columns follow, each made of a unit name, then
            ' Generated, Consumed, Adj. and Pending. With tracking on, the main-unit group sits at
            ' 5 to 9, the alternate group at 10 to 14 and the sub group at 15 to 19.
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
                ' In "Both" mode the groups depend on InventorySettings: AltUnit adds a main-unit
                ' group and an alternate group. The query fields and the row code below test the
                ' same two settings in the same order, so changing the layout here means changing
                ' those places too.
                If InventorySettings.AltUnit Then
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
                ' SubUnit adds its own main-unit group ahead of the sub-unit group. With both
                ' settings on, the list carries two main-unit groups and twenty quantity columns
                ' after the fixed ones; with both off, no unit columns are added.
                If InventorySettings.SubUnit Then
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
                ' Main, Alternate and Sub modes share one five-column group. The query for each of
                ' these modes names its quantity and unit name qty and unit, so one row path
                ' serves all three.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' Called with the report key once all columns exist, so it sees the final column set.
            showMasterTitles("WorkOrderStatementAdjdet", MastList)
            ' The header shows the date range in the company's date style: ToAltDateString when
            ' the company date type is AltDateType, otherwise the dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "Date From : " & ToAltDateString(CDate(ReportFilters(2))) & " To : " & ToAltDateString(CDate(ReportFilters(3)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' The item filter is shown as given; the same name is turned into a code with
            ' MasterName2Code for the SQL conditions below.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
            ' MainQty and AltQty hold the extra SELECT fields for the base and adjustment queries,
            ' and DispTotQTYMF and DispTotQTYAF hold the matching SUM and unit-name fields. All
            ' four are filled by the unit-mode branches below.
            Dim MainQty, AltQty, SubQty As String
            Dim DispTotQTYMF, DispTotQTYAF, DispTotQTYSF As String
            Dim tot_mqty, tot_aqty As Double
            Dim Vmstrg As String
            Dim itemrec As Integer
            Dim strArr() As String
            Dim CompName As String
            Dim i As Long
            Dim dr As ListViewItem
            Dim VchCode As Long
            Dim Vno As String
            Dim AQty As Double
            Dim MQty As Double
            Dim SQty As Double
            ' pmqty, paqty and psqty act as first-adjustment flags: each stays 1 until the first
            ' Method=2 row of a reference is seen, then becomes 2. tot_pmqty, tot_paqty and
            ' tot_psqty hold the Pending running totals, and MQty, AQty and SQty hold the
            ' intermediate sums.
            Dim paqty As Double
            Dim tot_paqty As Double
            Dim pmqty As Double
            Dim tot_pmqty As Double
            Dim psqty As Double
            Dim tot_psqty As Double
            Dim VchType As Long
            Dim codeSelect As String
            Dim codef As String
            ' Val turns the text filters into numbers that are inserted straight into SQL. Text
            ' that does not start with a number yields 0, so a blank refcode filter matches only
            ' refcode 0, while "12ab" becomes 12.
            Dim refCodeFilter As Double = Val(ReportFilters(10))
            Dim v4Filter As Double = Val(ReportFilters(1))
            Dim v5Filter As Double = Val(ReportFilters(8))
            ' When filter 6 is "Due" the window applies to duedate; any other value applies it to
            ' dated. Both bounds are inclusive, and the same choice is made for the Method=1 and
            ' Method=2 conditions, so both queries cover the same window.
            If ReportFilters(6) = "Due" Then
                ' The base rows are selected by Method=1, one voucher number, the refcode filter,
                ' the item code looked up from its name, rectype 41, t3 not '1', the date window,
                ' the v4 and v5 filters, and v6 of 1 or 2. Single quotes in the voucher number are
                ' doubled so the value stays inside its SQL literal; for example, a'b becomes
                ' a''b. Since only v6 values 1 and 2 pass, the row code tests just those two.
                codeSelect = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.refcode = " & refCodeFilter & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.duedate>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & v4Filter & " and V1.v5=" & v5Filter & " and V1.v6 in(1,2) "
                ' The Method=2 conditions carry no voucher number and no refcode. The refcode is
                ' appended for each base row in the second query, so each base row pulls only the
                ' adjustments that share its refcode.
                codef = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3<>'1' and V2.duedate>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & v4Filter & " and V2.v5=" & v5Filter & " and V2.v6 in(1,2) "
                Vmstrg = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3<>'1' and t.duedate>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & v4Filter & " and t.v5=" & v5Filter & " and t.v6 in(1,2) "
            Else
                codeSelect = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.refcode = " & refCodeFilter & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.dated>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & v4Filter & " and V1.v5=" & v5Filter & " and V1.v6 in(1,2) "
                codef = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3<>'1' and V2.dated>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & v4Filter & " and V2.v5=" & v5Filter & " and V2.v6 in(1,2) "
                Vmstrg = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3<>'1' and t.dated>=" & GetSqlDate1(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & GetSqlDate1(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & v4Filter & " and t.v5=" & v5Filter & " and t.v6 in(1,2) "
            End If
            ' In "All" mode the inner query returns all three quantities as mqty1, aqty1 and
            ' sqty1, and the outer query sums them per group as mqty, aqty and sqty.
            If ReportFilters(5) = "All" Then
                MainQty = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                ' Unit names come from master1: the item's own row, with mastertype 6, holds unit
                ' codes in v1, v4 and v8, and each code is looked up again in master1 for its name
                ' (munit, aunit, sunit).
                DispTotQTYMF = " ,sum(mqty1) as mqty " & " ,sum(aqty1) as aqty" & _
                               " ,sum(sqty1) as sqty" & _
                               ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                               ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit" & _
                               ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                ' In "Both" mode the fields are built in the same order as the columns. AltUnit
                ' sets the main and alternate fields; SubUnit then either appends the sub fields
                ' or, when AltUnit is off, sets main and sub fields on its own.
                If InventorySettings.AltUnit Then
                    MainQty = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    DispTotQTYMF = " ,sum(mqty1) as mqty " & " ,sum(aqty1) as aqty  " & _
                          ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                          ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                ' With both settings off, MainQty and DispTotQTYMF stay Nothing, which
                ' concatenates as empty text. The query then returns no quantity fields, and rows
                ' carry only the fixed columns.
                If InventorySettings.SubUnit And InventorySettings.AltUnit Then
                    MainQty = MainQty & ",V1.SubQty as sqty1"
                    DispTotQTYMF = DispTotQTYMF & " ,sum(sqty1) as sqty" & _
                                  ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf InventorySettings.SubUnit Then
                    MainQty = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    DispTotQTYMF = " ,sum(mqty1) as mqty" & _
                                   " ,sum(sqty1) as sqty  " & _
                                  ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                                  ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' Single-unit modes name their one quantity qty1 and sum it as qty. The unit name
                ' is read from v1, v4 or v8 for Main, Alternate and Sub, matching the qty and unit
                ' fields the row code reads.
                MainQty = ",V1.MainQty as qty1"
                DispTotQTYMF = " ,sum(qty1) as qty " & _
                                ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                MainQty = ",V1.AltQty as qty1"
                DispTotQTYMF = " ,sum(qty1) as qty" & _
                                ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                MainQty = ",V1.SubQty as qty1"
                DispTotQTYMF = " ,sum(qty1) as qty " & _
                               ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' The Method=2 fields repeat the Method=1 choices under the V2 alias. Both queries
            ' therefore produce the same field names, and the row code can read mqty, aqty, sqty
            ' or qty from either recordset.
            If ReportFilters(5) = "All" Then
                AltQty = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                DispTotQTYAF = " ,sum(mqty1) as mqty " & " ,sum(aqty1) as aqty" & _
                               " ,sum(sqty1) as sqty" & _
                               ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                               ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit" & _
                               ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit Then
                    AltQty = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    DispTotQTYAF = " ,sum(mqty1) as mqty " & " ,sum(aqty1) as aqty  " & _
                          ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                          ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If InventorySettings.SubUnit And InventorySettings.AltUnit Then
                    AltQty = AltQty & ",V2.SubQty as sqty1"
                    DispTotQTYAF = DispTotQTYAF & " ,sum(sqty1) as sqty" & _
                                  ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf InventorySettings.SubUnit Then
                    AltQty = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    DispTotQTYAF = " ,sum(mqty1) as mqty" & _
                                   " ,sum(sqty1) as sqty  " & _
                                  ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit" & _
                                  ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                AltQty = ",V2.MainQty as qty1"
                DispTotQTYAF = " ,sum(qty1) as qty " & _
                                ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                AltQty = ",V2.AltQty as qty1"
                DispTotQTYAF = " ,sum(qty1) as qty" & _
                                ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                AltQty = ",V2.SubQty as qty1"
                DispTotQTYAF = " ,sum(qty1) as qty " & _
                               ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            Dim Query As String
            ' The name column arrives as a filter value and is pasted into SQL as an identifier,
            ' where quoting does not apply. ColumnIdentifier accepts only a plain identifier and
            ' throws ArgumentException otherwise, before either query is built.
            Dim nameColumn As String = ColumnIdentifier(ReportFilters(4))
            ' New String(40) gives 41 entries, indexes 0 to 40. The widest layout, "Both" with
            ' both settings plus tracking, reaches index 24, so no row runs past the end. Entries
            ' past the last column still go to each ListViewItem but have no column to appear
            ' under.
            strArr = New String(40) {}
            i = -1
            ' The outer query selects the grouped voucher fields, the item name from the checked
            ' column, the party name, the summed quantities and unit names, and the voucher's
            ' series code from tran1.
            Query = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " & _
                    ",(select " & nameColumn & " from master1 as m where m.code=v.itemcode) as iname" & _
                    ",(select name from master1 as m where m.code=v.partycode) as pname" & DispTotQTYMF & ","
            Query = Query & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype " & _
                    " from("
            ' The inner query reads raw vchitemref lines under the Method=1 conditions. The outer
            ' GROUP BY lists every non-quantity field, which collapses several lines of one
            ' voucher and reference into one row with summed quantities; for example, lines of 3
            ' and 2 become one row showing 5.
            Query = Query & " select   V1.dated, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & MainQty & " from vchitemref as V1 "
            Query = Query & " where "
            Query = Query & " ( " & codeSelect & ")"
            Query = Query & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "
            ' Running totals and first-row flags start at their reset values. They are reset again
            ' after each base row, so every reference begins its Pending sequence afresh.
            tot_mqty = 0 : tot_aqty = 0
            MQty = 0 : AQty = 0 : SQty = 0 : pmqty = 1 : paqty = 1 : psqty = 1 : tot_pmqty = 0 : tot_paqty = 0 : tot_psqty = 0
            Dim rstItemSearch As New ADODB.Recordset
            ' RunSqlQueryReturn is called with 1 as its second argument, and the returned
            ' Recordset is read forward with EOF and MoveNext.
            rstItemSearch = QueryExecutor.RunSqlQueryReturn(Query, 1)
            ProgressCounter = 1
            ' Each base row is written, then its adjustments are fetched and written directly
            ' beneath it. The list therefore reads as groups of one Method=1 row followed by its
            ' Method=2 rows.
            Do While rstItemSearch.EOF = False
                ' reportAbort is checked once per base row. When it is set, rows already added
                ' stay in the list and the loop ends before the next base row's adjustments are
                ' fetched.
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the share of base rows reached; with 3 rows the bar gets 33, 67 and
                ' 100 once the Double is converted for Value. Adjustment rows do not advance it.
                PrgressBar.Value = ProgressCounter / rstItemSearch.RecordCount * 100
                ProgressCounter = ProgressCounter + 1
                ' Indexes 0 to 37 are blanked before each row because the array is reused and
                ' ListViewItem receives all of it. Without this, text from the previous row could
                ' show in any column this row leaves unset.
                strArr(0) = ""
                strArr(1) = ""
                strArr(2) = ""
                strArr(3) = ""
                strArr(4) = ""
                strArr(5) = ""
                strArr(6) = ""
                strArr(7) = ""
                strArr(8) = ""
                strArr(9) = ""
                strArr(10) = ""
                strArr(11) = ""
                strArr(12) = ""
                strArr(13) = ""
                strArr(14) = ""
                strArr(15) = ""
                strArr(16) = ""
                strArr(17) = ""
                strArr(18) = ""
                strArr(19) = ""
                strArr(20) = ""
                strArr(21) = ""
                strArr(22) = ""
                strArr(23) = ""
                strArr(24) = ""
                strArr(25) = ""
                strArr(26) = ""
                strArr(27) = ""
                strArr(28) = ""
                strArr(29) = ""
                strArr(30) = ""
                strArr(31) = ""
                strArr(32) = ""
                strArr(33) = ""
                strArr(34) = ""
                strArr(35) = ""
                strArr(36) = ""
                strArr(37) = ""
                ' itemrec is both the strArr index and the column index, and it advances by one
                ' after every field. Throw_Total_Footer is indexed by the same value, so footer
                ' totals line up with their columns.
                itemrec = 0
                ' Row dates use the same style choice as the header.
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    strArr(itemrec) = ToAltDateString(CDate(rstItemSearch("dated").value))
                Else
                    strArr(itemrec) = Format(rstItemSearch("dated").value, "dd-MM-yyyy")
                End If
                itemrec = itemrec + 1
                strArr(itemrec) = rstItemSearch("refno").value
                itemrec = itemrec + 1
                ' Written only under the same flag that added the tracking column, which keeps
                ' every later index aligned.
                If ReportFilters(9) = "Y" Then
                    strArr(itemrec) = rstItemSearch("t1").value
                    itemrec = itemrec + 1
                End If
                ' The voucher number is trimmed of padding, and vchtype is shown through
                ' Vchtype2ShortName.
                strArr(itemrec) = Trim(rstItemSearch("vchno").value)
                itemrec = itemrec + 1
                strArr(itemrec) = MasterData.Vchtype2ShortName(rstItemSearch("vchtype").value)
                itemrec = itemrec + 1
                ' Base rows in "All" mode fill three groups in column order. In each group, a
                ' DBNull sum leaves all five cells blank but still advances itemrec by five, so
                ' the next group lands in its own columns.
                If ReportFilters(5) = "All" Then
                    If Not IsDBNull(rstItemSearch("mqty").value) Then
                        strArr(itemrec) = rstItemSearch("munit").value
                        itemrec = itemrec + 1
                        ' v6 decides which cell gets the summed quantity: 1 fills Generated Qty
                        ' and 2 fills Consumed Qty. The other cell is left blank.
                        If rstItemSearch("v6").value = 1 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                            ' A blank or Nothing footer entry is seeded with 0 so that CDbl below
                            ' does not fail on empty text; Len and Trim both treat Nothing as
                            ' empty.
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            ' The column's footer grows by the row's quantity and is stored back
                            ' as text through FormatRound with 2. For example, Generated cells of
                            ' 10 and 2.5 leave the footer holding FormatRound of 12.5.
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If rstItemSearch("v6").value = 2 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        ' Adj. Qty and Pending Qty stay blank on base rows; only adjustment rows
                        ' fill them.
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    Else
                        ' A group with a DBNull sum is blanked whole, but itemrec still moves five
                        ' places so the following groups keep their positions.
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    End If
                    If Not IsDBNull(rstItemSearch("aqty").value) Then
                        strArr(itemrec) = rstItemSearch("aunit").value
                        itemrec = itemrec + 1
                        If rstItemSearch("v6").value = 1 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("aqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("aqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If rstItemSearch("v6").value = 2 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("aqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("aqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    Else
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    End If
                    If Not IsDBNull(rstItemSearch("sqty").value) Then
                        strArr(itemrec) = rstItemSearch("sunit").value
                        itemrec = itemrec + 1
                        If rstItemSearch("v6").value = 1 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("sqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("sqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If rstItemSearch("v6").value = 2 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("sqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("sqty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    Else
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    End If
                ElseIf ReportFilters(5) = "Both" Then
                    ' In "Both" mode base rows fill the same groups as the columns, in the same
                    ' order: a main group and an alternate group under AltUnit, then a main group
                    ' and a sub group under SubUnit.
                    If InventorySettings.AltUnit Then
                        If Not IsDBNull(rstItemSearch("mqty").value) Then
                            strArr(itemrec) = rstItemSearch("munit").value
                            itemrec = itemrec + 1
                            If rstItemSearch("v6").value = 1 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If rstItemSearch("v6").value = 2 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If Not IsDBNull(rstItemSearch("aqty").value) Then
                            strArr(itemrec) = rstItemSearch("aunit").value
                            itemrec = itemrec + 1
                            If rstItemSearch("v6").value = 1 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("aqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("aqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If rstItemSearch("v6").value = 2 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("aqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("aqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                    End If
                    ' Under SubUnit the main-unit group is written again, ahead of the sub group,
                    ' matching the second main-unit group in the columns.
                    If InventorySettings.SubUnit Then
                        If Not IsDBNull(rstItemSearch("mqty").value) Then
                            strArr(itemrec) = rstItemSearch("munit").value
                            itemrec = itemrec + 1
                            If rstItemSearch("v6").value = 1 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If rstItemSearch("v6").value = 2 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If Not IsDBNull(rstItemSearch("sqty").value) Then
                            strArr(itemrec) = rstItemSearch("sunit").value
                            itemrec = itemrec + 1
                            If rstItemSearch("v6").value = 1 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("sqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("sqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If rstItemSearch("v6").value = 2 Then
                                strArr(itemrec) = FormatRound(rstItemSearch("sqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("sqty").value)), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                    End If
                Else
                    ' Main, Alternate and Sub base rows use the single qty and unit fields that
                    ' the query set up for the chosen mode.
                    If Not IsDBNull(rstItemSearch("qty").value) Then
                        strArr(itemrec) = rstItemSearch("unit").value
                        itemrec = itemrec + 1
                        If rstItemSearch("v6").value = 1 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("qty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("qty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If rstItemSearch("v6").value = 2 Then
                            strArr(itemrec) = FormatRound(rstItemSearch("qty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemSearch("qty").value)), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    Else
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                        strArr(itemrec) = ""
                        itemrec = itemrec + 1
                    End If
                End If
                ' The row takes all 41 entries of strArr; ListViewItem uses the first as its text
                ' and the rest as subitems.
                dr = New ListViewItem(strArr)
                ' Tag records voucher code, series code and voucher type, each followed by a
                ' semicolon; for example, vchcode 57, series 2 and vchtype 9 give "57;2;9;".
                dr.Tag = rstItemSearch("vchcode").value & ";" & rstItemSearch("series").value & ";" & rstItemSearch("vchtype").value & ";"
                MastList.Items.Add(dr)
                ' Resetting here makes Pending restart for each base row's adjustments; without
                ' it, the running totals of one reference would carry into the next.
                MQty = 0 : AQty = 0 : SQty = 0 : pmqty = 1 : paqty = 1 : psqty = 1 : tot_pmqty = 0 : tot_paqty = 0 : tot_psqty = 0
                ' The adjustment query is rebuilt for each base row. It uses the Method=2 fields
                ' and the same outer grouping as the base query and differs only in its condition.
                Query = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " & _
                        ",(select " & nameColumn & " from master1 as m where m.code=v.itemcode) as iname" & _
                        ",(select name from master1 as m where m.code=v.partycode) as pname" & DispTotQTYAF & ","
                Query = Query & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype " & _
                        " from("
                Query = Query & " select   V2.dated, V2.vchno,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & AltQty & " from vchitemref as V2 "
                Query = Query & " where "
                ' The base row's refcode is appended unquoted, tying this query to the current
                ' reference. The date window, item, and v4, v5 and v6 filters still apply to the
                ' adjustments.
                Query = Query & " ( " & codef & " and V2.refcode=" & rstItemSearch("refcode").value & ")"
                Query = Query & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "
                ' Each base row opens its own recordset, which is closed once its rows are read.
                Dim rstItemPreSearch As New ADODB.Recordset
                rstItemPreSearch = QueryExecutor.RunSqlQueryReturn(Query, 1)
                ' The inner loop has no abort check and does not move the progress bar, so an
                ' abort takes effect at the next base row.
                Do While rstItemPreSearch.EOF = False
                    strArr(0) = ""
                    strArr(1) = ""
                    strArr(2) = ""
                    strArr(3) = ""
                    strArr(4) = ""
                    strArr(5) = ""
                    strArr(6) = ""
                    strArr(7) = ""
                    strArr(8) = ""
                    strArr(9) = ""
                    strArr(10) = ""
                    strArr(11) = ""
                    strArr(12) = ""
                    strArr(13) = ""
                    strArr(14) = ""
                    strArr(15) = ""
                    strArr(16) = ""
                    strArr(17) = ""
                    strArr(18) = ""
                    strArr(19) = ""
                    strArr(20) = ""
                    strArr(21) = ""
                    strArr(22) = ""
                    strArr(23) = ""
                    strArr(24) = ""
                    strArr(25) = ""
                    strArr(26) = ""
                    strArr(27) = ""
                    strArr(28) = ""
                    strArr(29) = ""
                    strArr(30) = ""
                    strArr(31) = ""
                    strArr(32) = ""
                    strArr(33) = ""
                    strArr(34) = ""
                    strArr(35) = ""
                    strArr(36) = ""
                    strArr(37) = ""
                    ' Adjustment rows use the same fixed-column layout as base rows, including the
                    ' optional tracking column.
                    itemrec = 0
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        strArr(itemrec) = ToAltDateString(CDate(rstItemPreSearch("dated").value))
                    Else
                        strArr(itemrec) = Format(rstItemPreSearch("dated").value, "dd-MM-yyyy")
                    End If
                    itemrec = itemrec + 1
                    strArr(itemrec) = rstItemPreSearch("refno").value
                    itemrec = itemrec + 1
                    If ReportFilters(9) = "Y" Then
                        strArr(itemrec) = rstItemPreSearch("t1").value
                        itemrec = itemrec + 1
                    End If
                    strArr(itemrec) = Trim(rstItemPreSearch("vchno").value)
                    itemrec = itemrec + 1
                    strArr(itemrec) = MasterData.Vchtype2ShortName(rstItemPreSearch("vchtype").value)
                    itemrec = itemrec + 1
                    ' On adjustment rows, Generated and Consumed are left blank. The summed
                    ' quantity goes to Adj. Qty and the running total to Pending Qty, and each is
                    ' added to its own footer.
                    If ReportFilters(5) = "All" Then
                        If Not IsDBNull(rstItemPreSearch("mqty").value) Then
                            strArr(itemrec) = rstItemPreSearch("munit").value
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = FormatRound(rstItemPreSearch("mqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("mqty").value)), 2)
                            itemrec = itemrec + 1
                            ' The first adjustment of a reference starts the running total at its
                            ' own quantity and switches the flag to 2; later adjustments add to
                            ' it. Adjustments of 4 and then 3 show Pending 4, then 7.
                            If pmqty = 1 Then
                                MQty = rstItemPreSearch("mqty").value
                                tot_pmqty = MQty
                                pmqty = 2
                            Else
                                MQty = tot_pmqty + rstItemPreSearch("mqty").value
                                tot_pmqty = MQty
                            End If
                            ' A negative running total is stored back as its absolute value, so
                            ' the next adjustment adds to the positive figure; -5 followed by -3
                            ' shows Pending 5, then 2.
                            If tot_pmqty < 0 Then
                                tot_pmqty = tot_pmqty * -1
                            End If
                            strArr(itemrec) = FormatRound(tot_pmqty, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            ' The Pending footer sums the running totals shown on each row, not
                            ' only the last one. Pending cells of 4 and 7 give a footer of 11,
                            ' while the Adj. Qty footer for the same rows gives 7.
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_pmqty), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        ' The alternate group, and the sub group after it, follow the same pattern
                        ' with their own flag and running total, so each unit's Pending is tracked
                        ' separately.
                        If Not IsDBNull(rstItemPreSearch("aqty").value) Then
                            strArr(itemrec) = rstItemPreSearch("aunit").value
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = FormatRound(rstItemPreSearch("aqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("aqty").value)), 2)
                            itemrec = itemrec + 1
                            If paqty = 1 Then
                                AQty = rstItemPreSearch("aqty").value
                                tot_paqty = AQty
                                paqty = 2
                            Else
                                AQty = tot_paqty + rstItemPreSearch("aqty").value
                                tot_paqty = AQty
                            End If
                            If tot_paqty < 0 Then
                                tot_paqty = (tot_paqty) * -1
                            End If
                            strArr(itemrec) = FormatRound(tot_paqty, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_paqty), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                        If Not IsDBNull(rstItemPreSearch("sqty").value) Then
                            strArr(itemrec) = rstItemPreSearch("sunit").value
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = FormatRound(rstItemPreSearch("sqty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("sqty").value)), 2)
                            itemrec = itemrec + 1
                            If psqty = 1 Then
                                SQty = rstItemPreSearch("sqty").value
                                tot_psqty = SQty
                                psqty = 2
                            Else
                                SQty = tot_psqty + rstItemPreSearch("sqty").value
                                tot_psqty = SQty
                            End If
                            If tot_psqty < 0 Then
                                tot_psqty = tot_psqty * -1
                            End If
                            strArr(itemrec) = FormatRound(tot_psqty, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_psqty), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        ' In "Both" mode adjustment rows write the same groups as the base rows,
                        ' so Adj. and Pending land under the columns the settings added.
                        If InventorySettings.AltUnit Then
                            If Not IsDBNull(rstItemPreSearch("mqty").value) Then
                                strArr(itemrec) = rstItemPreSearch("munit").value
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = FormatRound(rstItemPreSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                                If pmqty = 1 Then
                                    MQty = rstItemPreSearch("mqty").value
                                    tot_pmqty = MQty
                                    pmqty = 2
                                Else
                                    MQty = tot_pmqty + rstItemPreSearch("mqty").value
                                    tot_pmqty = MQty
                                End If
                                If tot_pmqty < 0 Then
                                    tot_pmqty = tot_pmqty * -1
                                End If
                                strArr(itemrec) = FormatRound(tot_pmqty, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_pmqty), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If Not IsDBNull(rstItemPreSearch("aqty").value) Then
                                strArr(itemrec) = rstItemPreSearch("aunit").value
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = FormatRound(rstItemPreSearch("aqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("aqty").value)), 2)
                                itemrec = itemrec + 1
                                If paqty = 1 Then
                                    AQty = rstItemPreSearch("aqty").value
                                    tot_paqty = AQty
                                    paqty = 2
                                Else
                                    AQty = tot_paqty + rstItemPreSearch("aqty").value
                                    tot_paqty = AQty
                                End If
                                If tot_paqty < 0 Then
                                    tot_paqty = (tot_paqty) * -1
                                End If
                                strArr(itemrec) = FormatRound(tot_paqty, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_paqty), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                        End If
                        ' The SubUnit blocks repeat the main-unit group before the sub group, as
                        ' in the base rows and the columns.
                        If InventorySettings.SubUnit Then
                            If Not IsDBNull(rstItemPreSearch("mqty").value) Then
                                strArr(itemrec) = rstItemPreSearch("munit").value
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = FormatRound(rstItemPreSearch("mqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("mqty").value)), 2)
                                itemrec = itemrec + 1
                                If pmqty = 1 Then
                                    MQty = rstItemPreSearch("mqty").value
                                    tot_pmqty = MQty
                                    pmqty = 2
                                Else
                                    MQty = tot_pmqty + rstItemPreSearch("mqty").value
                                    tot_pmqty = MQty
                                End If
                                If tot_pmqty < 0 Then
                                    tot_pmqty = tot_pmqty * -1
                                End If
                                strArr(itemrec) = FormatRound(tot_pmqty, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_pmqty), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                            If Not IsDBNull(rstItemPreSearch("sqty").value) Then
                                strArr(itemrec) = rstItemPreSearch("sunit").value
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = FormatRound(rstItemPreSearch("sqty").value, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("sqty").value)), 2)
                                itemrec = itemrec + 1
                                If psqty = 1 Then
                                    SQty = rstItemPreSearch("sqty").value
                                    tot_psqty = SQty
                                    psqty = 2
                                Else
                                    SQty = tot_psqty + rstItemPreSearch("sqty").value
                                    tot_psqty = SQty
                                End If
                                If tot_psqty < 0 Then
                                    tot_psqty = tot_psqty * -1
                                End If
                                strArr(itemrec) = FormatRound(tot_psqty, 2)
                                If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                    Throw_Total_Footer(itemrec) = 0
                                End If
                                Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_psqty), 2)
                                itemrec = itemrec + 1
                            Else
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                                strArr(itemrec) = ""
                                itemrec = itemrec + 1
                            End If
                        End If
                    Else
                        ' Single-unit adjustment rows keep their running total in the main-unit
                        ' variables whichever mode was chosen, since only one quantity exists.
                        If Not IsDBNull(rstItemPreSearch("qty").value) Then
                            strArr(itemrec) = rstItemPreSearch("unit").value
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = FormatRound(rstItemPreSearch("qty").value, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + CDbl(rstItemPreSearch("qty").value)), 2)
                            itemrec = itemrec + 1
                            If pmqty = 1 Then
                                MQty = rstItemPreSearch("qty").value
                                tot_pmqty = MQty
                                pmqty = 2
                            Else
                                MQty = tot_pmqty + rstItemPreSearch("qty").value
                                tot_pmqty = MQty
                            End If
                            If tot_pmqty < 0 Then
                                tot_pmqty = tot_pmqty * -1
                            End If
                            strArr(itemrec) = FormatRound(tot_pmqty, 2)
                            If Len(Trim(Throw_Total_Footer(itemrec))) = 0 Then
                                Throw_Total_Footer(itemrec) = 0
                            End If
                            Throw_Total_Footer(itemrec) = FormatRound((CDbl(Throw_Total_Footer(itemrec)) + tot_pmqty), 2)
                            itemrec = itemrec + 1
                        Else
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                            strArr(itemrec) = ""
                            itemrec = itemrec + 1
                        End If
                    End If
                    ' Adjustment rows carry the same Tag format as base rows, built from the
                    ' adjustment voucher's own code, series and type.
                    dr = New ListViewItem(strArr)
                    dr.Tag = rstItemPreSearch("vchcode").value & ";" & rstItemPreSearch("series").value & ";" & rstItemPreSearch("vchtype").value & ";"
                    MastList.Items.Add(dr)
                    rstItemPreSearch.MoveNext()
                Loop
                ' Closed before moving on, so each base row's adjustment recordset is released
                ' before the next one is opened.
                rstItemPreSearch.Close()
                rstItemSearch.MoveNext()
            Loop
            ' Closed after the loop, whether it ran out of rows or was stopped by reportAbort.
            rstItemSearch.Close()
        End If
        ' Reached by both the refresh and rebuild paths. The list is put into details view with
        ' grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True on every exit and the bar is hidden. DoEvents lets pending UI
        ' messages, such as the repaint for the hidden bar, run before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the name column text unchanged when it is a plain SQL identifier: a letter or
    ''' underscore followed by letters, digits or underscores. "name" and "alias_2" pass; "2name",
    ''' "item name" and an empty string throw ArgumentException.
    ''' </summary>
    Private Shared Function ColumnIdentifier(ByVal name As Object) As String
        Dim text As String = CStr(name)
        ' The anchors make the pattern cover the whole text, so a valid start followed by anything
        ' else still fails. The Nothing check runs first, and OrElse keeps the regex from ever
        ' receiving Nothing.
        If text Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(text, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New ArgumentException("Invalid column name.")
        End If
        ' Only text that passed the check is returned, so callers can place it straight into a
        ' SELECT list.
        Return text
    End Function

End Class
