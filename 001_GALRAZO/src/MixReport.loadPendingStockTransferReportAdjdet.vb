' Builds the adjustment-detail view of a pending stock transfer report into a ListView. One
' grouped query pulls the source entries (Method=1) for one item, voucher number and refcode
' within a date range. For each source row, a second query pulls the Method=2 entries that share
' its refcode. Source rows show their quantity under Generated or Consumed according to v6; each
' following child row shows its quantity under Adj. Qty and a running balance under Pending Qty.
' The column set, the SQL field lists and the cell layout all follow the same unit-mode filter and
' inventory settings, so the three must change together. Totals build up per column in the
' caller's footer array, and the ReportReload argument and AppGlobals flags decide whether a call
' rebuilds the list or only stops.
Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' Fills MastList in place; the rest are caller-owned controls and state passed ByRef.
    ''' ReportFilters is read by index: 0 item name, 1 and 8 values matched against v4 and v5, 2 and
    ''' 3 the date range, 4 a column name for the item-name lookup, 5 the unit mode, 6 the
    ''' date-column choice, 7 the voucher number, 9 the tracking-column switch, 10 the refcode.
    ''' Throw_Total_Footer needs a slot for every column index written, which reaches 24 when
    ''' tracking is on and both extra units are on in "Both" mode.
    ''' </summary>
    Public Sub loadPendingStockTransferReportAdjdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Local counter of source rows read, used only for the progress bar value; it is separate
        ' from the global AppGlobals.tmpentercnt set at the end.
        Dim tmpentercnt As Long
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between EN_FD and a fixed
        ' dd-MM-yyyy format, both for the header date range and for every row's date cell.
        Const GregorianText As String = CompanyDateTypeAD
        ' In "Both" mode, AltUnit and SubUnit from these settings decide which unit blocks get
        ' columns, SQL fields and row cells. All three places test them in the same order.
        Dim bc As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim master_Renamed As GALRAZO.MasterService = AppGlobals.MasterData
        Dim strFilter, strCond, strFilterTarget, strQuery As String
        ' One buffer reused for every list row, source and child alike. Each row clears slots 0-37
        ' before filling them, so cells a branch leaves untouched show blank instead of the
        ' previous row's values.
        Dim RowData() As String
        Dim Itm As System.Windows.Forms.ListViewItem
        Dim sno As Integer
        Dim recCnt As Long
        Dim AltQueryString, AltFields, AltQueryStringTar, AltFieldsTar, QueryStringTar As String
        Dim Rs As ADODB.Recordset
        Dim qty, mqty As Double
        Dim totalmqty, totalaqty, totalsqty As Double
        ' These hold the running Pending balance between child rows of one source row, one per
        ' unit. They are reset before each child query, so a balance never spans two source rows.
        Dim oldNewmqty As Double
        Dim oldNewaqty As Double
        Dim oldNewsqty As Double
        ' Per-unit first-row markers for the running balance: flag1 for the main or single unit,
        ' flag for alternate, flag0 for sub. A value of 1.0 means the next child row starts the
        ' balance at its own quantity; 2.0 means it adds to the balance.
        Dim flag, flag0, flag1 As Double
        ' With the refresh box checked, a call made after a build has already run (ReportReload
        ' True) skips the rebuild. It only raises the global flags, hides the progress bar and
        ' applies the view settings at the end. With the box unchecked, every call rebuilds the
        ' list.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Records that a build has started, so the next call with the refresh box checked
            ' takes the short branch above.
            ReportReload = True
            LableHading.Text = "Stock Transfer Statement Adjustment Details"
            ' Items and columns are both cleared, because the column set depends on filters that
            ' may differ from the previous build.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call LedStateMate_Rev(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call LedStateMate_Rev(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The order of columns added here is the cell order the row loops write through sno:
            ' Date, Ref. No., optional Tracking. No., W.O. No., Vch. Type. After these come
            ' five-column unit blocks of unit name, Generated, Consumed, Adj. and Pending.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The tracking column exists only for "Y". Both row loops test the same filter before
            ' writing t1, so every later cell shifts by one in step with this column.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' "All" mode gives three unit blocks in main, alternate, sub order: fifteen unit
            ' columns after the fixed ones.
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
                If bc.AltUnit = True Then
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
                If bc.SubUnit = True Then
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
                ' "Main", "Alternate", "Sub" and any other mode share one block headed Unit. Which
                ' quantity fills it is chosen later in the SQL field lists.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If

            ' Runs only once the full column set for this call is in place, keyed by this report's
            ' name.
            Call HideAllColumnsExcept("PendingStockTransferReportAdjdet", MastList)
            ' Both header dates go through CDate on ReportFilters(2) and (3), so the two filters
            ' must hold parseable dates or the header line throws before any query runs.
            If AppGlobals.Comp_CompanyDateType = GregorianText Then
                Lbl_Header2.Text = "Date From : " + EN_FD(CDate(ReportFilters(2))) + " To : " + EN_FD(CDate(ReportFilters(3)))
            Else
                Lbl_Header2.Text = "Date From : " + Format(CDate(ReportFilters(2)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' Shows the item name exactly as given in the filter, the same text used below for the
            ' item code lookup.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            ' The "Due" choice only switches the date column tested, duedate instead of dated.
            ' Every other condition is identical in the two branches.
            If ReportFilters(6) = "Due" Then
                ' Source-side filter on the V1 alias: Method=1 rows for one voucher number and one
                ' refcode. Single quotes in the voucher number are doubled so it stays one SQL
                ' string literal. The refcode passes through SqlNumber, so a non-numeric filter
                ' value becomes 0 rather than text in the query.
                strFilter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.refcode = " & SqlNumber(ReportFilters(10)) & " and V1.itemcode = "

                ' The item code comes from MasterName2Code on the item name in ReportFilters(0).
                ' Both date bounds are inclusive. v6 is limited to 1 and 2, the two values the
                ' source-row code places under Generated or Consumed.
                strFilter = strFilter & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and V1.rectype in (" & 41 & ")" & " and V1.t3='1' and V1.duedate>=" & SqlDate(ReportFilters(2)) & " and V1.duedate<= " & SqlDate(ReportFilters(3)) & " and V1.v4=" & SqlNumber(ReportFilters(1)) & " and V1.v5=" & SqlNumber(ReportFilters(8)) & " and V1.v6 in(1,2) "
                ' Target-side filter on the V2 alias has the same item, record type, date and
                ' v4/v5/v6 limits, but uses Method=2 and has no voucher or refcode condition. The
                ' refcode is appended per source row when the child query is built.
                strCond = " V2.Method=2 and V2.itemcode = " & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and V2.rectype in (" & 41 & ")" & " and V2.t3='1' and V2.duedate>=" & SqlDate(ReportFilters(2)) & " and V2.duedate<=" & SqlDate(ReportFilters(3)) & " and V2.v4=" & SqlNumber(ReportFilters(1)) & " and V2.v5=" & SqlNumber(ReportFilters(8)) & " and V2.v6 in(1,2) "

                strFilterTarget = "  and t.refcode=V1.refcode and t.itemcode = " & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and t.rectype in (" & 41 & ")" & " and t.t3='1' and t.duedate>=" & SqlDate(ReportFilters(2)) & " and t.duedate<=" & SqlDate(ReportFilters(3)) & " and t.v4=" & SqlNumber(ReportFilters(1)) & " and t.v5=" & SqlNumber(ReportFilters(8)) & " and t.v6 in(1,2) "
            Else
                ' Same conditions as the "Due" branch, but tested against the dated column.
                strFilter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.refcode = " & SqlNumber(ReportFilters(10)) & " and V1.itemcode = "

                strFilter = strFilter & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and V1.rectype in (" & 41 & ")" & " and V1.t3='1' and V1.dated>=" & SqlDate(ReportFilters(2)) & " and V1.dated<= " & SqlDate(ReportFilters(3)) & " and V1.v4=" & SqlNumber(ReportFilters(1)) & " and V1.v5=" & SqlNumber(ReportFilters(8)) & " and V1.v6 in(1,2) "
                strCond = " V2.Method=2 and V2.itemcode = " & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and V2.rectype in (" & 41 & ")" & " and V2.t3='1' and V2.dated>=" & SqlDate(ReportFilters(2)) & " and V2.dated<=" & SqlDate(ReportFilters(3)) & " and V2.v4=" & SqlNumber(ReportFilters(1)) & " and V2.v5=" & SqlNumber(ReportFilters(8)) & " and V2.v6 in(1,2) "

                strFilterTarget = "  and t.refcode=V1.refcode and t.itemcode = " & master_Renamed.MasterName2Code(ReportFilters(0), 6) & " and t.rectype in (" & 41 & ")" & " and t.t3='1' and t.dated>=" & SqlDate(ReportFilters(2)) & " and t.dated<=" & SqlDate(ReportFilters(3)) & " and t.v4=" & SqlNumber(ReportFilters(1)) & " and t.v5=" & SqlNumber(ReportFilters(8)) & " and t.v6 in(1,2) "
            End If
            ' AltFields puts raw quantity columns into the inner select under names ending in 1,
            ' and AltQueryString sums them in the outer grouped select. Unit names come from
            ' nested master1 lookups on the item's v1 (munit), v4 (aunit) and v8 (sunit) codes.
            ' The aliases chosen here are the field names the row code reads, so renaming one
            ' means changing both.
            If ReportFilters(5) = "All" Then
                AltFields = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                AltQueryString = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                ' In "Both" mode the list is assembled in two steps. AltUnit sets main and
                ' alternate. SubUnit then appends sub to that list when AltUnit is also on, or
                ' otherwise replaces the list with main and sub.
                If (bc.AltUnit = True) Then
                    AltFields = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    AltQueryString = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If (bc.SubUnit = True And bc.AltUnit = True) Then
                    AltFields = AltFields & ",V1.SubQty as sqty1"
                    AltQueryString = AltQueryString & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf (bc.SubUnit = True) Then
                    AltFields = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    AltQueryString = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' Single-unit modes alias the chosen quantity as qty1 summed into qty and its unit
                ' name as unit. This lets one field pair in the row code serve all three modes.
                AltFields = ",V1.MainQty as qty1"
                AltQueryString = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                AltFields = ",V1.AltQty as qty1"
                AltQueryString = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                AltFields = ",V1.SubQty as qty1"
                AltQueryString = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            ' Mirror of the lists above for the V2 alias used by the child query. The outer
            ' aliases match, so the same field names read both recordsets.
            If ReportFilters(5) = "All" Then
                AltFieldsTar = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                AltQueryStringTar = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If (bc.AltUnit = True) Then
                    AltFieldsTar = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    AltQueryStringTar = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If (bc.SubUnit = True And bc.AltUnit = True) Then
                    AltFieldsTar = AltFieldsTar & ",V2.SubQty as sqty1"
                    AltQueryStringTar = AltQueryStringTar & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf (bc.SubUnit = True) Then
                    AltFieldsTar = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    AltQueryStringTar = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                AltFieldsTar = ",V2.MainQty as qty1"
                AltQueryStringTar = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                AltFieldsTar = ",V2.AltQty as qty1"
                AltQueryStringTar = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                AltFieldsTar = ",V2.SubQty as qty1"
                AltQueryStringTar = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            ' Slots 0 to 40. The widest layout written here ends at index 24, so the 0-37 clears
            ' cover every cell a row can write.
            ReDim RowData(40)
            recCnt = -1

            ' Outer select over the derived table v. The item name comes from the column named in
            ' ReportFilters(4), wrapped in brackets by SqlColumn, and the party name is looked up
            ' from partycode.
            strQuery = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " & ",(select " & SqlColumn(ReportFilters(4)) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & AltQueryString & ","
            ' series is read from tran1 by vchcode and only used to build each row's Tag.
            strQuery = strQuery + " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
            strQuery = strQuery + " select   V1.dated, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" + AltFields + " from vchitemref as V1 "
            strQuery = strQuery + " where "
            strQuery = strQuery + " ( " + strFilter + ")"
            ' Grouping collapses several matching vchitemref lines of one voucher and reference
            ' into one row with summed quantities. partycode is grouped so the pname lookup above
            ' can use it.
            strQuery = strQuery + " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

            qty = 0.0
            mqty = 0.0
            totalmqty = 0.0
            totalaqty = 0.0
            totalsqty = 0.0
            ' Flags start at 1.0 and balances at zero; the same reset is repeated per source row
            ' before its child query.
            flag1 = 1.0
            flag = 1.0
            flag0 = 1.0
            oldNewmqty = 0.0
            oldNewaqty = 0.0
            oldNewsqty = 0.0
            Rs = New ADODB.Recordset
            Rs = QueryExecutor.RunSqlQueryReturn(strQuery)
            ' Starts at 1, so the first row already shows progress. With 4 source rows the bar
            ' reads 25, 50, 75 and 100.
            tmpentercnt = 1
            While Not Rs.EOF
                ' Checked once per source row only. After a source row is listed, all of its child
                ' rows are listed before the next check.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                PrgressBar.Value = CInt((tmpentercnt / Rs.RecordCount) * 100)
                tmpentercnt = tmpentercnt + 1
                ' Clears the cells written by the previous row, whether it was a source row or a
                ' child row.
                RowData(0) = ""
                RowData(1) = ""
                RowData(2) = ""
                RowData(3) = ""
                RowData(4) = ""
                RowData(5) = ""
                RowData(6) = ""
                RowData(7) = ""
                RowData(8) = ""
                RowData(9) = ""
                RowData(10) = ""
                RowData(11) = ""
                RowData(12) = ""
                RowData(13) = ""
                RowData(14) = ""
                RowData(15) = ""
                RowData(16) = ""
                RowData(17) = ""
                RowData(18) = ""
                RowData(19) = ""
                RowData(20) = ""
                RowData(21) = ""
                RowData(22) = ""
                RowData(23) = ""
                RowData(24) = ""
                RowData(25) = ""
                RowData(26) = ""
                RowData(27) = ""
                RowData(28) = ""
                RowData(29) = ""
                RowData(30) = ""
                RowData(31) = ""
                RowData(32) = ""
                RowData(33) = ""
                RowData(34) = ""
                RowData(35) = ""
                RowData(36) = ""
                RowData(37) = ""
                ' sno is the write cursor. Each branch below must advance it by exactly the number
                ' of columns its block has, filled or blank, or every later cell lands under the
                ' wrong header.
                sno = 0
                If AppGlobals.Comp_CompanyDateType = GregorianText Then
                    RowData(sno) = EN_FD(CDate(Rs.Fields("dated").Value))
                Else
                    RowData(sno) = Format(Rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                sno = sno + 1
                RowData(sno) = Rs.Fields("refno").Value
                sno = sno + 1
                ' t1 is written only when the Tracking. No. column exists, which keeps the cells
                ' after it aligned.
                If ReportFilters(9) = "Y" Then
                    RowData(sno) = Rs.Fields("t1").Value
                    sno = sno + 1
                End If
                ' The trimmed voucher number goes under W.O. No.; refno above sits under Ref. No.
                RowData(sno) = Trim(Rs.Fields("vchno").Value)
                sno = sno + 1
                ' The voucher type code is shown as its short name from the master service.
                RowData(sno) = master_Renamed.Vchtype2ShortName(Rs.Fields("vchtype").Value)

                sno = sno + 1
                ' Source rows fill Generated when v6 is 1 and Consumed when v6 is 2. Adj. and
                ' Pending stay blank because those columns are filled by child rows.
                If ReportFilters(5) = "All" Then
                    ' A null summed quantity leaves the whole five-cell block blank but still
                    ' advances sno by five, so the next unit block stays aligned.
                    If IsDBNull(Rs.Fields("mqty").Value) = False Then
                        RowData(sno) = Rs.Fields("munit").Value
                        sno = sno + 1
                        If Rs.Fields("v6").Value = 1 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                            ' Footer slots may start blank. An empty or whitespace entry is set to
                            ' 0 before adding, so the CDbl on the next line has a number to parse.
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            ' The footer slot index equals the cell's column index. For example, a
                            ' slot holding "12.50" plus an mqty of 3.25 stores
                            ' FormatDecimal(15.75, 2) back as the new total for that column.
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        ' v6 of 2 fills the Consumed cell, one to the right of Generated. For v6
                        ' of 1 this cell stays blank, and the reverse holds for the Generated cell
                        ' above.
                        If Rs.Fields("v6").Value = 2 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        ' Adj. Qty and Pending Qty of a source row are left blank.
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                    Else
                        ' Blank five-cell block for a null main quantity: unit, Generated,
                        ' Consumed, Adj. and Pending.
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1
                    End If


                    ' Alternate block: same layout and rules as the main block, reading aqty and
                    ' aunit.
                    If IsDBNull(Rs.Fields("aqty").Value) = False Then
                        RowData(sno) = Rs.Fields("aunit").Value
                        sno = sno + 1
                        If Rs.Fields("v6").Value = 1 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("aqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("aqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        If Rs.Fields("v6").Value = 2 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("aqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("aqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                    Else
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1
                    End If

                    ' Sub block: same layout again, reading sqty and sunit.
                    If IsDBNull(Rs.Fields("sqty").Value) = False Then
                        RowData(sno) = Rs.Fields("sunit").Value
                        sno = sno + 1
                        If Rs.Fields("v6").Value = 1 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("sqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("sqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        If Rs.Fields("v6").Value = 2 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("sqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("sqty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                    Else
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1
                    End If
                ElseIf ReportFilters(5) = "Both" Then
                    ' Without AltUnit this whole pair is skipped, matching the missing columns and
                    ' SQL fields.
                    If bc.AltUnit = True Then
                        If IsDBNull(Rs.Fields("mqty").Value) = False Then
                            RowData(sno) = Rs.Fields("munit").Value
                            sno = sno + 1
                            If Rs.Fields("v6").Value = 1 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            If Rs.Fields("v6").Value = 2 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If


                        If IsDBNull(Rs.Fields("aqty").Value) = False Then
                            RowData(sno) = Rs.Fields("aunit").Value
                            sno = sno + 1
                            If Rs.Fields("v6").Value = 1 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("aqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("aqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            If Rs.Fields("v6").Value = 2 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("aqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("aqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                    End If
                    ' Sub pair is written only under SubUnit. Its main block reads the same mqty
                    ' and munit as the main block of the alternate pair.
                    If bc.SubUnit = True Then
                        If IsDBNull(Rs.Fields("mqty").Value) = False Then
                            RowData(sno) = Rs.Fields("munit").Value
                            sno = sno + 1
                            If Rs.Fields("v6").Value = 1 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            If Rs.Fields("v6").Value = 2 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("mqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If

                        If IsDBNull(Rs.Fields("sqty").Value) = False Then
                            RowData(sno) = Rs.Fields("sunit").Value
                            sno = sno + 1
                            If Rs.Fields("v6").Value = 1 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("sqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("sqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            If Rs.Fields("v6").Value = 2 Then
                                RowData(sno) = FormatDecimal(CDbl(Rs.Fields("sqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("sqty").Value), 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                    End If
                Else
                    ' "Main", "Alternate" and "Sub" modes read the single qty and unit pair into
                    ' one block.
                    If IsDBNull(Rs.Fields("qty").Value) = False Then
                        RowData(sno) = Rs.Fields("unit").Value
                        sno = sno + 1
                        If Rs.Fields("v6").Value = 1 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("qty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("qty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        If Rs.Fields("v6").Value = 2 Then
                            RowData(sno) = FormatDecimal(CDbl(Rs.Fields("qty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(Rs.Fields("qty").Value), 2)
                            sno = sno + 1
                        Else
                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1
                    Else
                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1

                        RowData(sno) = ""
                        sno = sno + 1
                    End If
                End If

                ' The source row is added before its child rows, so each source row is directly
                ' followed by its own adjustments in the list.
                Itm = New ListViewItem(RowData)
                ' Tag holds vchcode, series and vchtype separated by semicolons, with a trailing
                ' semicolon. Child rows use the same format.
                Itm.Tag = (Rs.Fields("vchcode").Value) & ";" & (Rs.Fields("series").Value) & ";" & (Rs.Fields("vchtype").Value) & ";"

                MastList.Items.Add(Itm)

                ' Running balances and first-row flags restart for each source row, so Pending
                ' never carries over from the previous reference.
                totalmqty = 0.0
                totalaqty = 0.0
                totalsqty = 0.0
                flag = 1.0
                flag0 = 1.0
                flag1 = 1.0
                oldNewmqty = 0.0
                oldNewaqty = 0.0
                oldNewsqty = 0.0

                ' The child query has the same shape and output aliases as the source query, but
                ' reads the V2 alias with the Method=2 filter.
                QueryStringTar = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " & ",(select " & SqlColumn(ReportFilters(4)) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & AltQueryStringTar & ","
                QueryStringTar = QueryStringTar + " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                QueryStringTar = QueryStringTar + " select   V2.dated, V2.vchno,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" + AltFieldsTar + " from vchitemref as V2 "
                QueryStringTar = QueryStringTar + " where "
                ' Ties the child rows to the current source row by its refcode, appended as the
                ' field's raw value.
                QueryStringTar = QueryStringTar + " ( " + strCond + " and V2.refcode=" & Rs.Fields("refcode").Value & ")"

                QueryStringTar = QueryStringTar + " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

                Dim ItemRs As New ADODB.Recordset
                ' A fresh recordset for each source row; it is closed once its rows are listed.
                ItemRs = QueryExecutor.RunSqlQueryReturn(QueryStringTar)
                ' There is no abort check in this loop: once a source row is listed, all of its
                ' child rows are added.
                While Not ItemRs.EOF
                    ' Same clearing as for source rows, since RowData still holds the previous
                    ' row's cells.
                    RowData(0) = ""
                    RowData(1) = ""
                    RowData(2) = ""
                    RowData(3) = ""
                    RowData(4) = ""
                    RowData(5) = ""
                    RowData(6) = ""
                    RowData(7) = ""
                    RowData(8) = ""
                    RowData(9) = ""
                    RowData(10) = ""
                    RowData(11) = ""
                    RowData(12) = ""
                    RowData(13) = ""
                    RowData(14) = ""
                    RowData(15) = ""
                    RowData(16) = ""
                    RowData(17) = ""
                    RowData(18) = ""
                    RowData(19) = ""
                    RowData(20) = ""
                    RowData(21) = ""
                    RowData(22) = ""
                    RowData(23) = ""
                    RowData(24) = ""
                    RowData(25) = ""
                    RowData(26) = ""
                    RowData(27) = ""
                    RowData(28) = ""
                    RowData(29) = ""
                    RowData(30) = ""
                    RowData(31) = ""
                    RowData(32) = ""
                    RowData(33) = ""
                    RowData(34) = ""
                    RowData(35) = ""
                    RowData(36) = ""
                    RowData(37) = ""
                    ' The fixed cells are laid out exactly as in source rows, so child rows line
                    ' up under the same headers.
                    sno = 0
                    If AppGlobals.Comp_CompanyDateType = GregorianText Then
                        RowData(sno) = EN_FD(CDate(ItemRs.Fields("dated").Value))
                    Else
                        RowData(sno) = Format(ItemRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    sno = sno + 1
                    RowData(sno) = ItemRs.Fields("refno").Value
                    sno = sno + 1
                    If ReportFilters(9) = "Y" Then
                        RowData(sno) = ItemRs.Fields("t1").Value
                        sno = sno + 1
                    End If
                    RowData(sno) = Trim(ItemRs.Fields("vchno").Value)
                    sno = sno + 1
                    RowData(sno) = master_Renamed.Vchtype2ShortName(ItemRs.Fields("vchtype").Value)

                    sno = sno + 1
                    ' Child rows ignore v6. Generated and Consumed stay blank, Adj. Qty shows the
                    ' child's own quantity and Pending Qty shows the running balance.
                    If ReportFilters(5) = "All" Then
                        If IsDBNull(ItemRs.Fields("mqty").Value) = False Then
                            RowData(sno) = ItemRs.Fields("munit").Value
                            sno = sno + 1

                            ' Blank Generated and Consumed cells of a child row; sno still moves
                            ' past both.
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            ' The Adj. Qty cell and its footer total take the child's quantity as
                            ' returned, sign included.
                            RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("mqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("mqty").Value), 2)
                            sno = sno + 1
                            ' The first child row for this unit starts the balance at its own
                            ' quantity; later rows add their quantity to the balance as last
                            ' shown.
                            If flag1 = 1.0 Then

                                totalmqty = ItemRs.Fields("mqty").Value
                                oldNewmqty = totalmqty
                                flag1 = 2.0
                            Else
                                totalmqty = oldNewmqty + ItemRs.Fields("mqty").Value
                                oldNewmqty = totalmqty
                            End If
                            ' The balance is made positive before display and stored that way, so
                            ' later rows add to the absolute value. Children of -5 then 3 show
                            ' Pending 5 then 8; children of -5 then -3 show Pending 5 then 2.
                            If oldNewmqty < 0.0 Then
                                oldNewmqty = oldNewmqty * -1
                            End If
                            ' Pending cell shows the balance after the sign step, rounded to two
                            ' places.
                            RowData(sno) = FormatDecimal(oldNewmqty, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            ' The Pending footer adds each child row's displayed balance in turn.
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewmqty, 2)
                            sno = sno + 1

                        Else
                            ' A null quantity gives five blank cells, and sno still moves five
                            ' places.
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If


                        ' The alternate unit keeps its own balance in flag and oldNewaqty,
                        ' independent of the main unit's balance.
                        If IsDBNull(ItemRs.Fields("aqty").Value) = False Then
                            RowData(sno) = ItemRs.Fields("aunit").Value
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("aqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("aqty").Value), 2)
                            sno = sno + 1
                            If flag = 1.0 Then
                                totalaqty = ItemRs.Fields("aqty").Value

                                oldNewaqty = totalaqty

                                flag = 2.0
                            Else
                                totalaqty = oldNewaqty + ItemRs.Fields("aqty").Value
                                oldNewaqty = totalaqty
                            End If

                            ' Same sign step as the main unit: a negative alternate balance is
                            ' stored and shown as positive.
                            If oldNewaqty < 0.0 Then
                                oldNewaqty = oldNewaqty * -1
                            End If

                            RowData(sno) = FormatDecimal(oldNewaqty, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewaqty, 2)
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If

                        ' The sub unit keeps its balance in flag0 and oldNewsqty.
                        If IsDBNull(ItemRs.Fields("sqty").Value) = False Then
                            RowData(sno) = ItemRs.Fields("sunit").Value
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("sqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("sqty").Value), 2)
                            sno = sno + 1

                            If flag0 = 1.0 Then
                                totalsqty = ItemRs.Fields("sqty").Value
                                oldNewsqty = totalsqty
                                flag0 = 2.0
                            Else
                                totalsqty = oldNewsqty + ItemRs.Fields("sqty").Value
                                oldNewsqty = totalsqty
                            End If
                            If oldNewsqty < 0.0 Then
                                oldNewsqty = oldNewsqty * -1.0
                            End If
                            RowData(sno) = FormatDecimal(oldNewsqty, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewsqty, 2)
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        If bc.AltUnit = True Then
                            If IsDBNull(ItemRs.Fields("mqty").Value) = False Then
                                RowData(sno) = ItemRs.Fields("munit").Value
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("mqty").Value), 2)
                                sno = sno + 1
                                If flag1 = 1.0 Then

                                    totalmqty = ItemRs.Fields("mqty").Value
                                    oldNewmqty = totalmqty
                                    flag1 = 2.0
                                Else
                                    totalmqty = oldNewmqty + ItemRs.Fields("mqty").Value
                                    oldNewmqty = totalmqty
                                End If
                                If oldNewmqty < 0.0 Then
                                    oldNewmqty = oldNewmqty * -1
                                End If
                                RowData(sno) = FormatDecimal(oldNewmqty, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewmqty, 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1
                            End If


                            If IsDBNull(ItemRs.Fields("aqty").Value) = False Then
                                RowData(sno) = ItemRs.Fields("aunit").Value
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("aqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("aqty").Value), 2)
                                sno = sno + 1
                                ' Alternate balance in "Both" mode: the first child starts it, and
                                ' later children add to the stored absolute value.
                                If flag = 1.0 Then
                                    totalaqty = ItemRs.Fields("aqty").Value

                                    oldNewaqty = totalaqty

                                    flag = 2.0
                                Else
                                    totalaqty = oldNewaqty + ItemRs.Fields("aqty").Value
                                    oldNewaqty = totalaqty
                                End If

                                If oldNewaqty < 0.0 Then
                                    oldNewaqty = oldNewaqty * -1
                                End If

                                RowData(sno) = FormatDecimal(oldNewaqty, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewaqty, 2)
                                sno = sno + 1

                            Else
                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                        End If
                        If bc.SubUnit = True Then
                            If IsDBNull(ItemRs.Fields("mqty").Value) = False Then
                                RowData(sno) = ItemRs.Fields("munit").Value
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("mqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("mqty").Value), 2)
                                sno = sno + 1
                                If flag1 = 1.0 Then

                                    totalmqty = ItemRs.Fields("mqty").Value
                                    oldNewmqty = totalmqty
                                    flag1 = 2.0
                                Else
                                    totalmqty = oldNewmqty + ItemRs.Fields("mqty").Value
                                    oldNewmqty = totalmqty
                                End If
                                If oldNewmqty < 0.0 Then
                                    oldNewmqty = oldNewmqty * -1
                                End If
                                RowData(sno) = FormatDecimal(oldNewmqty, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewmqty, 2)
                                sno = sno + 1
                            Else
                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1
                            End If


                            If IsDBNull(ItemRs.Fields("sqty").Value) = False Then
                                RowData(sno) = ItemRs.Fields("sunit").Value
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("sqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("sqty").Value), 2)
                                sno = sno + 1
                                ' Sub balance in "Both" mode, built the same way with flag0 and
                                ' oldNewsqty.
                                If flag0 = 1.0 Then
                                    totalsqty = ItemRs.Fields("sqty").Value

                                    oldNewsqty = totalsqty

                                    flag0 = 2.0
                                Else
                                    totalsqty = oldNewsqty + ItemRs.Fields("sqty").Value
                                    oldNewsqty = totalsqty
                                End If

                                If oldNewsqty < 0.0 Then
                                    oldNewsqty = oldNewsqty * -1
                                End If

                                RowData(sno) = FormatDecimal(oldNewsqty, 2)
                                If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                                Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewsqty, 2)
                                sno = sno + 1

                            Else
                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1

                                RowData(sno) = ""
                                sno = sno + 1
                            End If
                        End If
                    Else
                        ' Single-unit modes keep their balance in the main-unit variables flag1
                        ' and oldNewmqty, whichever unit the qty field holds.
                        If IsDBNull(ItemRs.Fields("qty").Value) = False Then
                            RowData(sno) = ItemRs.Fields("unit").Value
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1


                            RowData(sno) = FormatDecimal(CDbl(ItemRs.Fields("qty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + CDbl(ItemRs.Fields("qty").Value), 2)
                            sno = sno + 1
                            If flag1 = 1.0 Then

                                totalmqty = ItemRs.Fields("qty").Value
                                oldNewmqty = totalmqty
                                flag1 = 2.0
                            Else
                                totalmqty = oldNewmqty + ItemRs.Fields("qty").Value
                                oldNewmqty = totalmqty
                            End If
                            ' Same sign step: a running total of -2.5 is stored and shown as 2.50.
                            If oldNewmqty < 0.0 Then
                                oldNewmqty = oldNewmqty * -1
                            End If
                            RowData(sno) = FormatDecimal(oldNewmqty, 2)
                            If Len(Trim(Throw_Total_Footer(sno))) = 0 Then Throw_Total_Footer(sno) = 0
                            Throw_Total_Footer(sno) = FormatDecimal(CDbl(Throw_Total_Footer(sno)) + oldNewmqty, 2)
                            sno = sno + 1

                        Else
                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                            RowData(sno) = ""
                            sno = sno + 1

                        End If
                    End If

                    ' Each child row is added directly after the previous child, or after its
                    ' source row for the first one.
                    Itm = New ListViewItem(RowData)

                    Itm.Tag = (ItemRs.Fields("vchcode").Value) & ";" & (ItemRs.Fields("series").Value) & ";" & (ItemRs.Fields("vchtype").Value) & ";"

                    MastList.Items.Add(Itm)
                    ' Advances the child recordset. The source recordset moves on only after all
                    ' of its children are listed and ItemRs is closed.
                    ItemRs.MoveNext()
                End While
                ItemRs.Close()
                Rs.MoveNext()

            End While
            ' Reached after the loop ends normally and also after an abort, because Exit While
            ' leaves only the loop.
            Rs.Close()
        End If
        ' Display settings are applied on both branches, including the short refresh branch.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both global flags end True after every call. The source loop stops at its next check
        ' whenever reportAbort is True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form process pending messages, so the hidden bar and the filled list are
        ' painted before control returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns any filter value into a numeric SQL literal. value &amp; "" makes Nothing an empty
    ''' string; Val reads the leading number, so an empty or non-numeric value gives 0 and "12abc"
    ''' gives 12. The invariant culture keeps a dot as the decimal separator, so 2.5 becomes "2.5".
    ''' </summary>
    Private Shared Function SqlNumber(ByVal value As Object) As String
        Return Val(value & "").ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Wraps a trimmed column name in square brackets, doubling any ] inside so the name cannot
    ''' close the bracket early. "Name" becomes [Name] and "a]b" becomes [a]]b].
    ''' </summary>
    Private Shared Function SqlColumn(ByVal value As Object) As String
        Return "[" & Replace(Trim(value & ""), "]", "]]") & "]"
    End Function
End Class
