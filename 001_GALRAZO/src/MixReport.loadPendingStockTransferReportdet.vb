' Builds a detail listing for one item's stock transfer voucher in a ListView. Each method 1
' voucher-item reference row that matches the filters becomes a parent line, and the method 2 rows
' that share its refcode follow it as child lines. The columns depend on the unit mode in
' ReportFilters(5) and, in "Both" mode, on the inventory AltUnit and SubUnit flags. Every row
' fills a fixed-slot Value array, so each cell lands under its header. Parent lines put their
' quantity under Generated or Consumed according to v6, while child lines put theirs under Adj.
' and a running remainder under Pending, and quantity cells are also summed per column into
' Throw_Total_Footer. ReportReload, RefreshReport and AppGlobals.reportAbort decide whether the
' list is rebuilt and when the row loop stops.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Drawing.Printing
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item name, 1 and 8 are numbers matched against
    ''' v4 and v5, 2 and 3 are the date range, 4 is the master1 column used for the item name, and 5
    ''' is the unit mode. Entry 6 set to "Due" filters on due date, 7 is the voucher number, and 9
    ''' set to "Y" adds a tracking column. Throw_Total_Footer is indexed by the same column numbers
    ''' as MastList, is handed to ClearReportLabels first, and is then added to cell by cell.
    ''' </summary>
    Public Sub loadPendingStockTransferReportdet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' In "Both" mode the AltUnit and SubUnit flags decide which unit blocks appear in the
        ' columns, in the SQL and in each row. All three places test them the same way, and any
        ' drift between them would put cells under the wrong headers.
        Dim Cmp_BillRef As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' ReportRowNo counts parent rows only, starting at 1, and drives the progress bar. Child
        ' rows fetched for a parent do not advance it.
        Dim ReportRowNo As Long

        ' With the refresh box checked, a call made after a load has already marked ReportReload
        ' True does not rebuild anything. It raises the abort and done flags, hides the progress
        ' bar and falls through to the shared list settings at the end. A call with ReportReload
        ' False takes the Else branch, which sets it True, so the next checked call lands here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint and pending UI messages run before the
            ' method returns.
            Application.DoEvents()
        Else

            ' The reload flag is set before any query runs. A load that stops early through
            ' reportAbort therefore still counts as done for the check above.
            ReportReload = True

            Dim ListItem As Windows.Forms.ListViewItem
            Dim CompanyDateType As String
            Dim Value() As String
            Dim x As Integer
            Dim TotCnt, ReportRecord As Long
            Dim TempQuery As String
            ' The first three running values carry a parent's main, alt and sub quantities into
            ' its child lines. Each child subtracts from them to produce the Pending cells.
            Dim ItmStkConsumed, ItmStkAdjustment, ItmStkClosing, ItmStkGenerated As Double
            Dim ItmStkConsumedT, ItmStkAdjustmentT, ItmStkClosingT, ItmStkGeneratedT As Double
            Dim TotQty, TotAltQty, TotSubQty As Double
            Dim VchTypeT As Long
            Dim partFilter, select1, select2, select3, select4, itemfilter As String
            Dim itemfilter1 As String
            Dim itemfilter2 As String
            Dim selectd As String
            ' One recordset holds the parent rows. The second is refilled with the child rows of
            ' each parent in turn.
            Dim ReportRecordcount As ADODB.Recordset = New ADODB.Recordset
            Dim ReportRecordcount1 As ADODB.Recordset = New ADODB.Recordset
            LableHading.Text = "Stock Transfer Statement Details"
            ' Both items and columns are cleared because the column set differs per unit mode and
            ' tracking flag. Columns left from an earlier layout would sit over the wrong cells.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer totals array go through
            ' ClearReportLabels before any header text is written below.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The leading columns match Value slots filled for every row: date, refno, an optional
            ' t1, vchno under "W.O. No.", and the short voucher type name. That is four columns,
            ' or five with tracking.
            MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, Windows.Forms.HorizontalAlignment.Left)

            ' ReportFilters(9) = "Y" inserts the tracking column at index 2. Every row checks the
            ' same flag and writes t1 there, which shifts all later columns and footer slots up by
            ' one.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, Windows.Forms.HorizontalAlignment.Left)
            End If


            MastList.Columns.Add("W.O. No.", 80, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, Windows.Forms.HorizontalAlignment.Left)
            ' Each unit block is five columns: the unit name, then Generated, Consumed, Adj. and
            ' Pending. "All" gives three blocks, so without tracking the quantity area runs from
            ' index 4 to 18, with blocks starting at 4, 9 and 14.
            If ReportFilters(5) = "All" Then 'Col For all Unit
                MastList.Columns.Add("Main Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Both" Then
                If Cmp_BillRef.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                If Cmp_BillRef.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                ' The Main, Alternate and Sub modes share one block headed "Unit". The unit name
                ' in each row comes from the SQL chosen for that mode.
                MastList.Columns.Add("Unit", 80, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            End If


            Call SetHeading("PendingStockTransferReportdet", MastList)
            ' The date range header follows the company date type: Date2Financial for the
            ' financial type, otherwise a two-digit day, two-digit month and four-digit year
            ' joined by hyphens. Both paths need entries 2 and 3 to pass CDate.
            If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                Lbl_Header2.Text = "Date From : " & Date2Financial(CDate(ReportFilters.Item(2))) & " To : " & Date2Financial(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If
            ' The header shows the item name exactly as entered in ReportFilters(0), which is the
            ' same text resolved to an item code in the filters below.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            ' "Due" makes all three filter strings test duedate, and any other value makes them
            ' test dated. The two branches differ only in that column name.
            If ReportFilters(6) = "Due" Then
                ' The parent filter keeps method 1 rows for the chosen voucher number, with single
                ' quotes doubled so the text stays inside the literal. The item code is resolved
                ' from its name with master type 6, and the filter also requires rectype 41, t3
                ' '1', the date range, v4 and v5 taken through Val, and v6 of 1 or 2. Val turns
                ' non-numeric text into 0, and the & "" turns a Nothing entry into an empty string
                ' before Replace.
                partFilter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "" & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3='1' and V1.duedate>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & Val(ReportFilters(1) & "") & " and V1.v5=" & Val(ReportFilters(8) & "") & " and V1.v6 in(1,2) "
                ' The child filter mirrors the parent one for method 2 but drops the voucher
                ' number test. It is narrowed to a single parent later by appending a refcode
                ' match.
                itemfilter1 = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3='1' and V2.duedate>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & Val(ReportFilters(1) & "") & " and V2.v5=" & Val(ReportFilters(8) & "") & " and V2.v6 in(1,2) "
                itemfilter2 = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3='1' and t.duedate>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & Val(ReportFilters(1) & "") & " and t.v5=" & Val(ReportFilters(8) & "") & " and t.v6 in(1,2) "

            Else
                partFilter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "" & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 41 & ") and V1.t3='1' and V1.dated>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & Val(ReportFilters(1) & "") & " and V1.v5=" & Val(ReportFilters(8) & "") & " and V1.v6 in(1,2) "
                itemfilter1 = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 41 & ") and V2.t3='1' and V2.dated>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & Val(ReportFilters(1) & "") & " and V2.v5=" & Val(ReportFilters(8) & "") & " and V2.v6 in(1,2) "
                itemfilter2 = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 41 & ") and t.t3='1' and t.dated>=" & Math1.BlankIfNull(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & Math1.BlankIfNull(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & Val(ReportFilters(1) & "") & " and t.v5=" & Val(ReportFilters(8) & "") & " and t.v6 in(1,2) "

            End If
            ' select1 picks raw quantity columns inside the subquery, and select2 sums them in the
            ' outer query and adds unit names. The aliases they produce are the field names the
            ' row loop reads: mqty, aqty and sqty with munit, aunit and sunit, or qty with unit.
            ' They must stay in step with the branches further down.
            If ReportFilters(5) = "All" Then
                select1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                ' Each unit name takes two lookups. The item's master1 row (mastertype 6) holds a
                ' code in v1, v4 or v8, which feed munit, aunit and sunit, and the name of the
                ' master1 row with that code is returned.
                select2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If Cmp_BillRef.AltUnit = True Then
                    select1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    select2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                ' With both flags on, the sub columns are appended to the main and alt ones. With
                ' only SubUnit, the strings are replaced by a main and sub pair. With only AltUnit
                ' nothing is appended, so sqty is absent, and every later read of it is guarded by
                ' the same flag.
                If Cmp_BillRef.SubUnit = True And Cmp_BillRef.AltUnit = True Then
                    select1 = select1 & ",V1.SubQty as sqty1"
                    select2 = select2 & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Cmp_BillRef.SubUnit = True Then
                    select1 = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    select2 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' The single-unit modes alias their one quantity as qty and its unit as unit. Main
                ' takes MainQty with the v1 unit, Alternate takes AltQty with v4, and Sub takes
                ' SubQty with v8.
                select1 = ",V1.MainQty as qty1"
                select2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                select1 = ",V1.AltQty as qty1"
                select2 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                select1 = ",V1.SubQty as qty1"
                select2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If
            ' select3 and select4 repeat the parent choices for the method 2 query, aliased V2,
            ' with every sum multiplied by -1. For example, stored V2 quantities summing to -30
            ' arrive as 30, and a parent of 100 then leaves 70 pending.
            If ReportFilters(5) = "All" Then
                select3 = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                select4 = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty ,sum(sqty1)*-1 as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If Cmp_BillRef.AltUnit = True Then
                    select3 = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    select4 = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If Cmp_BillRef.SubUnit = True And Cmp_BillRef.AltUnit = True Then
                    select3 = select3 & ",V2.SubQty as sqty1"
                    select4 = select4 & " ,sum(sqty1)*-1 as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Cmp_BillRef.SubUnit = True Then
                    select3 = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    select4 = " ,sum(mqty1)*-1 as mqty ,sum(sqty1)*-1 as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                select3 = ",V2.MainQty as qty1"
                select4 = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                select3 = ",V2.AltQty as qty1"
                select4 = " ,sum(qty1)*-1 as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                select3 = ",V2.SubQty as qty1"
                select4 = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If



            ' Value has slots 0 to 40. The widest layout is "Both" with both flags on plus
            ' tracking, which writes slots 0 to 24, and the per-row reset clears 0 to 37.
            ReDim Value(40)
            ReportRecord = -1

            ' The item name column is taken from ReportFilters(4) and wrapped in brackets, with
            ' any ] doubled so the value reads as one identifier. The party name and the voucher
            ' series are looked up per row from master1 and tran1.
            TempQuery = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,(select [" & Replace(ReportFilters(4) & "", "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & select2
            TempQuery = TempQuery & "," & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("


            ' The inner select returns the V1 fields plus the select1 quantity columns. The outer
            ' query groups by every non-quantity field, v6 included, so each parent line sums one
            ' combination of voucher, ref and v6.
            TempQuery = TempQuery & " select   V1.dated, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & select1 & " from vchitemref as V1 "

            TempQuery = TempQuery & " where "
            TempQuery = TempQuery & " ( " & partFilter & ")"
            ' The derived table is aliased v because the item, party and unit subqueries in the
            ' outer select refer to v.itemcode and v.partycode.
            TempQuery = TempQuery & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "


            ' These starting zeros are overwritten from each parent row, in the branches that
            ' later read them, before any child subtracts from them.
            ItmStkGenerated = 0

            ItmStkConsumed = 0

            ItmStkClosing = 0

            ItmStkAdjustment = 0

            TotQty = 0.0

            TotAltQty = 1.0
            TotSubQty = 1.0

            TotAltQty = 1
            TotSubQty = 1
            TotCnt = 1

            ' RunSqlQueryReturn returns the parent recordset. The loop reads it forward with
            ' MoveNext and closes it after the last row.
            ReportRecordcount = QueryExecutor.RunSqlQueryReturn(TempQuery, 1)
            ReportRowNo = 1
            ' Each pass writes one parent line and then, through a second query on the same
            ' refcode, its child lines directly beneath it. The list order is a parent, its
            ' children, then the next parent.
            While ReportRecordcount.EOF = False
                ' The loop stops as soon as AppGlobals.reportAbort is True. This method sets that
                ' flag True on the way out, so it must be False on entry or no rows are loaded.
                If AppGlobals.reportAbort = True Then Exit While
                ' The percentage is computed before the counter moves on. With 4 parent rows, the
                ' bar shows 25, 50, 75 and then 100.
                PrgressBar.Value = (ReportRowNo / ReportRecordcount.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1
                ' Value is reused for every line, so its slots are blanked first. Without this, a
                ' slot that this row's layout leaves unwritten would show text from the previous
                ' row.
                Value(0) = ""
                Value(1) = ""
                Value(2) = ""
                Value(3) = ""
                Value(4) = ""
                Value(5) = ""
                Value(6) = ""
                Value(7) = ""
                Value(8) = ""
                Value(9) = ""
                Value(10) = ""
                Value(11) = ""
                Value(12) = ""
                Value(13) = ""
                Value(14) = ""
                Value(15) = ""
                Value(16) = ""
                Value(17) = ""
                Value(18) = ""
                Value(19) = ""
                Value(20) = ""
                Value(21) = ""
                Value(22) = ""
                Value(23) = ""
                Value(24) = ""
                Value(25) = ""
                Value(26) = ""
                Value(27) = ""
                Value(28) = ""
                Value(29) = ""
                Value(30) = ""
                Value(31) = ""
                Value(32) = ""
                Value(33) = ""
                Value(34) = ""
                Value(35) = ""
                Value(36) = ""
                Value(37) = ""
                ' x is the write position. Every branch below advances it once per column and
                ' writes "" where a column has no value, so cell x always sits under header x.
                x = 0

                ' The parent's quantities seed the running values its children use: mqty goes into
                ' ItmStkConsumed, aqty into ItmStkAdjustment and sqty into ItmStkClosing. They are
                ' seeded whether v6 is 1 or 2.
                If (ReportFilters(5) = "All" Or ReportFilters(5) = "Both") Then
                    ItmStkConsumed = ReportRecordcount.Fields("mqty").Value
                    ' aqty and sqty exist in the result only when their columns were selected, so
                    ' these reads repeat the mode and flag tests used to build select1 and
                    ' select2.
                    If ReportFilters(5) = "All" Or Cmp_BillRef.AltUnit = True Then ItmStkAdjustment = ReportRecordcount.Fields("aqty").Value
                    If ReportFilters(5) = "All" Or Cmp_BillRef.SubUnit = True Then ItmStkClosing = ReportRecordcount.Fields("sqty").Value
                Else
                    ' In single-unit modes a null qty seeds the running value with 0. A parent
                    ' with no quantity then leaves its children's Pending equal to their own size.
                    If IsDBNull(ReportRecordcount.Fields("qty").Value) = False Then ItmStkConsumed = ReportRecordcount.Fields("qty").Value Else ItmStkConsumed = 0
                End If
                ' The row date uses the same company date type rule as the header.
                If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                    Value(x) = Date2Financial(CDate(ReportRecordcount.Fields("dated").Value))
                Else
                    Value(x) = Format(ReportRecordcount.Fields("dated").Value, "dd-MM-yyyy")
                End If

                x = x + 1
                ' refno fills column 1. The loop then writes t1 when tracking is on, the trimmed
                ' vchno, and the short name that MasterData gives for the vchtype code.
                Value(x) = ReportRecordcount.Fields("refno").Value
                x = x + 1
                If ReportFilters(9) = "Y" Then
                    Value(x) = ReportRecordcount.Fields("t1").Value
                    x = x + 1
                End If
                Value(x) = VB.Trim(ReportRecordcount.Fields("vchno").Value)
                x = x + 1
                ' CLng converts the vchtype field before it is passed to Vchtype2ShortName.
                VchTypeT = CLng(ReportRecordcount.Fields("vchtype").Value)
                Value(x) = MasterData.Vchtype2ShortName(VchTypeT)
                x = x + 1
                ' In "All" mode each unit block is filled on its own. A null sum for one unit
                ' blanks its five cells, which keeps the following blocks in their columns.
                If ReportFilters(5) = "All" Then
                    If IsDBNull(ReportRecordcount.Fields("mqty").Value) = False Then
                        Value(x) = ReportRecordcount.Fields("munit").Value
                        x = x + 1
                        ' v6 picks the parent's column: 1 puts the quantity under Generated and 2
                        ' under Consumed, and the other cell stays blank. Because v6 is in the
                        ' GROUP BY, a single line never carries both.
                        If ReportRecordcount.Fields("v6").Value = 1 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                            ' A blank footer slot is set to 0 first because CDbl on an empty
                            ' string would throw. After that the slot holds the rounded running
                            ' column total, so 12.5 followed by 7.25 gives 19.75.
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        If ReportRecordcount.Fields("v6").Value = 2 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' Adj. and Pending stay empty on parent lines. Only the child lines below
                        ' fill those columns.
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1

                    Else

                        ' The five blanks stand in for the unit, Generated, Consumed, Adj. and
                        ' Pending cells of an absent main quantity.
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                    End If
                    ' The alt block uses aqty with aunit in the same layout as main. Without
                    ' tracking it covers indexes 9 to 13.
                    If IsDBNull(ReportRecordcount.Fields("aqty").Value) = False Then
                        Value(x) = ReportRecordcount.Fields("aunit").Value
                        x = x + 1
                        If ReportRecordcount.Fields("v6").Value = 1 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("aqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("aqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        If ReportRecordcount.Fields("v6").Value = 2 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("aqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("aqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1

                    Else


                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                    End If
                    ' The sub block uses sqty with sunit and, without tracking, covers indexes 14
                    ' to 18, which ends the "All" layout.
                    If IsDBNull(ReportRecordcount.Fields("sqty").Value) = False Then
                        Value(x) = ReportRecordcount.Fields("sunit").Value
                        x = x + 1
                        If ReportRecordcount.Fields("v6").Value = 1 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("sqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("sqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        If ReportRecordcount.Fields("v6").Value = 2 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("sqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("sqty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If

                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1

                    Else

                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                    End If
                ElseIf ReportFilters(5) = "Both" Then


                    ' For "Both" with AltUnit, the main block and then the alt block are written,
                    ' matching the first pair of headers added for this flag.
                    If Cmp_BillRef.AltUnit = True Then
                        If IsDBNull(ReportRecordcount.Fields("mqty").Value) = False Then
                            Value(x) = ReportRecordcount.Fields("munit").Value
                            x = x + 1
                            If ReportRecordcount.Fields("v6").Value = 1 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            If ReportRecordcount.Fields("v6").Value = 2 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1

                        Else
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' The alt block of the AltUnit pair follows the main block and adds to the
                        ' footer slots under the alt headers.
                        If IsDBNull(ReportRecordcount.Fields("aqty").Value) = False Then
                            Value(x) = ReportRecordcount.Fields("aunit").Value
                            x = x + 1
                            If ReportRecordcount.Fields("v6").Value = 1 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("aqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("aqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            If ReportRecordcount.Fields("v6").Value = 2 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("aqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("aqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1

                        Else
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                    End If
                    ' With SubUnit, a second main block is written and then the sub block,
                    ' matching the second pair of headers. With both flags on, the parent's main
                    ' quantity therefore appears in two blocks and two footer slots.
                    If Cmp_BillRef.SubUnit = True Then
                        If IsDBNull(ReportRecordcount.Fields("mqty").Value) = False Then
                            Value(x) = ReportRecordcount.Fields("munit").Value
                            x = x + 1
                            If ReportRecordcount.Fields("v6").Value = 1 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            If ReportRecordcount.Fields("v6").Value = 2 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("mqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1

                        Else
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' The sub block of the SubUnit pair reads sqty and sunit, which select2
                        ' includes whenever SubUnit is set.
                        If IsDBNull(ReportRecordcount.Fields("sqty").Value) = False Then
                            Value(x) = ReportRecordcount.Fields("sunit").Value
                            x = x + 1
                            If ReportRecordcount.Fields("v6").Value = 1 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("sqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("sqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            If ReportRecordcount.Fields("v6").Value = 2 Then
                                Value(x) = RoundOff(ReportRecordcount.Fields("sqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("sqty").Value), 2)
                                x = x + 1
                            Else
                                Value(x) = ""
                                x = x + 1
                            End If
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1

                        Else
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                    End If

                Else
                    ' The Main, Alternate and Sub modes read the single qty and unit fields and
                    ' fill indexes 4 to 8, or 5 to 9 with tracking.
                    If IsDBNull(ReportRecordcount.Fields("qty").Value) = False Then
                        Value(x) = ReportRecordcount.Fields("unit").Value
                        x = x + 1
                        If ReportRecordcount.Fields("v6").Value = 1 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("qty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("qty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        If ReportRecordcount.Fields("v6").Value = 2 Then
                            Value(x) = RoundOff(ReportRecordcount.Fields("qty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount.Fields("qty").Value), 2)
                            x = x + 1
                        Else
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' The two trailing blanks are the Adj. and Pending cells, which stay empty
                        ' on parent lines in this mode too.
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                    Else
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                        Value(x) = ""
                        x = x + 1
                    End If
                End If

                ' The first Value entry becomes the item text and the rest become its subitems.
                ' Slots beyond the column count are held but not displayed.
                ListItem = New Windows.Forms.ListViewItem(Value)
                ' The tag joins vchcode, series and vchtype with semicolons and ends with one, so
                ' a reader can split it on ";" and take the first three parts.
                ListItem.Tag = ReportRecordcount.Fields("vchcode").Value & ";" & ReportRecordcount.Fields("series").Value & ";" & ReportRecordcount.Fields("vchtype").Value & ";"
                MastList.Items.Add(ListItem)
                ' The child query has the same shape as the parent one but uses select4 and
                ' select3. Its field names therefore match, and the same reads work on either
                ' recordset.
                TempQuery = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,(select [" & Replace(ReportFilters(4) & "", "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & select4
                TempQuery = TempQuery & "," & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("


                TempQuery = TempQuery & " select   V2.dated, V2.vchno,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & select3 & " from vchitemref as V2 "

                TempQuery = TempQuery & " where "
                ' itemfilter1 is closed with a refcode match against the current parent. The
                ' refcode is appended without quotes, so it has to be numeric text for the SQL to
                ' parse.
                TempQuery = TempQuery & " ( " & itemfilter1 & " and V2.refcode="
                TempQuery = TempQuery & ReportRecordcount.Fields("refcode").Value & ")"
                TempQuery = TempQuery & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

                ' A fresh child recordset is opened for each parent and closed after its rows are
                ' listed, before the parent recordset moves on.
                ReportRecordcount1 = QueryExecutor.RunSqlQueryReturn(TempQuery, 1)
                ' Child lines do not check reportAbort or move the progress bar. An abort takes
                ' effect at the next parent row.
                While ReportRecordcount1.EOF = False
                    ' The same reset as for parent lines, so a child never shows cells left over
                    ' from its parent or a sibling.
                    Value(0) = ""
                    Value(1) = ""
                    Value(2) = ""
                    Value(3) = ""
                    Value(4) = ""
                    Value(5) = ""
                    Value(6) = ""
                    Value(7) = ""
                    Value(8) = ""
                    Value(9) = ""
                    Value(10) = ""
                    Value(11) = ""
                    Value(12) = ""
                    Value(13) = ""
                    Value(14) = ""
                    Value(15) = ""
                    Value(16) = ""
                    Value(17) = ""
                    Value(18) = ""
                    Value(19) = ""
                    Value(20) = ""
                    Value(21) = ""
                    Value(22) = ""
                    Value(23) = ""
                    Value(24) = ""
                    Value(25) = ""
                    Value(26) = ""
                    Value(27) = ""
                    Value(28) = ""
                    Value(29) = ""
                    Value(30) = ""
                    Value(31) = ""
                    Value(32) = ""
                    Value(33) = ""
                    Value(34) = ""
                    Value(35) = ""
                    Value(36) = ""
                    Value(37) = ""
                    x = 0

                    ' Child lines begin with the same date, refno, optional t1, vchno and voucher
                    ' type cells as parent lines, so the leading columns line up.
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        Value(x) = Date2Financial(CDate(ReportRecordcount1.Fields("dated").Value))
                    Else
                        Value(x) = Format(ReportRecordcount1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    x = x + 1
                    Value(x) = ReportRecordcount1.Fields("refno").Value
                    x = x + 1
                    If ReportFilters(9) = "Y" Then
                        Value(x) = ReportRecordcount1.Fields("t1").Value
                        x = x + 1
                    End If
                    Value(x) = VB.Trim(ReportRecordcount1.Fields("vchno").Value)
                    x = x + 1
                    VchTypeT = CLng(ReportRecordcount1.Fields("vchtype").Value)
                    Value(x) = MasterData.Vchtype2ShortName(VchTypeT)
                    x = x + 1
                    ' Child lines leave Generated and Consumed blank. They put the child's
                    ' quantity under Adj. and the parent's remaining quantity under Pending.
                    If ReportFilters(5) = "All" Then
                        If IsDBNull(ReportRecordcount1.Fields("mqty").Value) = False Then
                            Value(x) = ReportRecordcount1.Fields("munit").Value
                            x = x + 1

                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = RoundOff(ReportRecordcount1.Fields("mqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            ' The Adj. footer slot collects every child's quantity in this unit,
                            ' rounded after each addition.
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("mqty").Value), 2)
                            x = x + 1
                            ' The running value starts at the parent's mqty and drops by each
                            ' child in query order. For example, a parent of 40 with children of
                            ' 30 and 20 leaves 10 after the first child and -10 after the second.
                            ItmStkConsumed = ItmStkConsumed - ReportRecordcount1.Fields("mqty").Value
                            ' A negative remainder is flipped to positive, so over-consumption
                            ' shows as the size of the gap and not its sign. In the example above,
                            ' -10 is shown as 10, and the next child subtracts from -10.
                            Value(x) = RoundOff(Math.Abs(ItmStkConsumed), 2)

                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            ' The Pending footer adds the absolute remainder after every child,
                            ' intermediate ones included. In the 40, 30, 20 example it gains 10
                            ' twice, for a total of 20.
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkConsumed), 2)
                            x = x + 1

                        Else

                            ' A null main sum on the child blanks the whole main block and leaves
                            ' ItmStkConsumed unchanged for the next child.
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' The alt remainder runs in ItmStkAdjustment, which was seeded from the
                        ' parent's aqty.
                        If IsDBNull(ReportRecordcount1.Fields("aqty").Value) = False Then
                            Value(x) = ReportRecordcount1.Fields("aunit").Value
                            x = x + 1

                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = RoundOff(ReportRecordcount1.Fields("aqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("aqty").Value), 2)
                            x = x + 1
                            ' The same subtract-and-show-magnitude rule as the main block, applied
                            ' to the child's alt quantity.
                            ItmStkAdjustment = ItmStkAdjustment - ReportRecordcount1.Fields("aqty").Value
                            Value(x) = RoundOff(Math.Abs(ItmStkAdjustment), 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkAdjustment), 2)
                            x = x + 1

                        Else


                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                        ' The sub remainder runs in ItmStkClosing, which was seeded from the
                        ' parent's sqty.
                        If IsDBNull(ReportRecordcount1.Fields("sqty").Value) = False Then
                            Value(x) = ReportRecordcount1.Fields("sunit").Value
                            x = x + 1

                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = RoundOff(ReportRecordcount1.Fields("sqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("sqty").Value), 2)
                            x = x + 1
                            ' The child's sub quantity is taken from the sub remainder, and its
                            ' absolute value goes under Pending.
                            ItmStkClosing = ItmStkClosing - ReportRecordcount1.Fields("sqty").Value
                            Value(x) = RoundOff(Math.Abs(ItmStkClosing), 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkClosing), 2)
                            x = x + 1

                        Else

                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then


                        ' "Both" child lines follow the parent's block order. Here, for AltUnit,
                        ' that means a main block and then an alt block.
                        If Cmp_BillRef.AltUnit = True Then
                            If IsDBNull(ReportRecordcount1.Fields("mqty").Value) = False Then
                                Value(x) = ReportRecordcount1.Fields("munit").Value
                                x = x + 1

                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = RoundOff(ReportRecordcount1.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("mqty").Value), 2)
                                x = x + 1
                                ' Main quantities reduce ItmStkConsumed in the same way as in
                                ' "All" mode, and the magnitude is shown and added to the Pending
                                ' footer.
                                ItmStkConsumed = ItmStkConsumed - ReportRecordcount1.Fields("mqty").Value
                                Value(x) = RoundOff(Math.Abs(ItmStkConsumed), 2)

                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkConsumed), 2)
                                x = x + 1

                            Else
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                            End If
                            ' The alt block for the AltUnit pair reduces ItmStkAdjustment and
                            ' writes Adj. and Pending under the alt headers.
                            If IsDBNull(ReportRecordcount1.Fields("aqty").Value) = False Then
                                Value(x) = ReportRecordcount1.Fields("aunit").Value
                                x = x + 1

                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = RoundOff(ReportRecordcount1.Fields("aqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("aqty").Value), 2)
                                x = x + 1
                                ItmStkAdjustment = ItmStkAdjustment - ReportRecordcount1.Fields("aqty").Value
                                Value(x) = RoundOff(Math.Abs(ItmStkAdjustment), 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkAdjustment), 2)
                                x = x + 1

                            Else
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                            End If
                        End If

                        ' With SubUnit a main block is written and then a sub block, matching the
                        ' second header pair added for this flag.
                        If Cmp_BillRef.SubUnit = True Then
                            If IsDBNull(ReportRecordcount1.Fields("mqty").Value) = False Then
                                Value(x) = ReportRecordcount1.Fields("munit").Value
                                x = x + 1

                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = RoundOff(ReportRecordcount1.Fields("mqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("mqty").Value), 2)
                                x = x + 1
                                ItmStkConsumed = ItmStkConsumed - ReportRecordcount1.Fields("mqty").Value
                                Value(x) = RoundOff(Math.Abs(ItmStkConsumed), 2)

                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkConsumed), 2)
                                x = x + 1

                            Else
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                            End If
                            ' The sub block reduces ItmStkClosing and fills the last five cells of
                            ' the "Both" layout.
                            If IsDBNull(ReportRecordcount1.Fields("sqty").Value) = False Then
                                Value(x) = ReportRecordcount1.Fields("sunit").Value
                                x = x + 1

                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = RoundOff(ReportRecordcount1.Fields("sqty").Value, 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("sqty").Value), 2)
                                x = x + 1
                                ItmStkClosing = ItmStkClosing - ReportRecordcount1.Fields("sqty").Value
                                Value(x) = RoundOff(Math.Abs(ItmStkClosing), 2)
                                If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                                Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkClosing), 2)
                                x = x + 1

                            Else
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                                Value(x) = ""
                                x = x + 1
                            End If
                        End If


                    Else

                        ' Single-unit child lines use qty and unit, write the quantity under Adj.,
                        ' and track the remainder in ItmStkConsumed.
                        If IsDBNull(ReportRecordcount1.Fields("qty").Value) = False Then
                            Value(x) = ReportRecordcount1.Fields("unit").Value
                            x = x + 1

                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1


                            Value(x) = RoundOff(ReportRecordcount1.Fields("qty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + CDbl(ReportRecordcount1.Fields("qty").Value), 2)
                            x = x + 1
                            ' Each child lowers the remainder seeded from the parent's qty, which
                            ' is 0 if the parent's qty was null. The Pending cell and footer take
                            ' its absolute value.
                            ItmStkConsumed = ItmStkConsumed - ReportRecordcount1.Fields("qty").Value
                            Value(x) = RoundOff(Math.Abs(ItmStkConsumed), 2)

                            If Len(VB.Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                            Throw_Total_Footer(x) = RoundOff(CDbl(Throw_Total_Footer(x)) + Math.Abs(ItmStkConsumed), 2)
                            x = x + 1


                        Else


                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                            Value(x) = ""
                            x = x + 1
                        End If
                    End If

                    ' The child line is added right after the parent or after the previous
                    ' sibling, so children stay grouped under their parent.
                    ListItem = New Windows.Forms.ListViewItem(Value)
                    ' The child tag uses the same vchcode;series;vchtype; format as parent lines,
                    ' so both kinds can be handled alike.
                    ListItem.Tag = ReportRecordcount1.Fields("vchcode").Value & ";" & ReportRecordcount1.Fields("series").Value & ";" & ReportRecordcount1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ListItem)
                    ' MoveNext is the only step that advances the child recordset, and without it
                    ' this inner loop would not end.
                    ReportRecordcount1.MoveNext()


                End While
                ' The child recordset is closed before the parent moves on. The next parent
                ' reassigns the same variable to a new recordset.
                ReportRecordcount1.Close()

                ' The parent moves to its next row only after all its children have been listed.
                ReportRecordcount.MoveNext()
            End While
            ReportRecordcount.Close()
        End If
        ' The view settings run on both paths, including the refresh short path, so the list
        ' always ends in detail view with grid lines and full-row selection.
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags end True. The abort flag must be set False again before the next load,
        ' because the parent loop exits at once while it is True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        ' The progress bar is hidden once the load finishes or is cut short, and DoEvents lets
        ' that repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
