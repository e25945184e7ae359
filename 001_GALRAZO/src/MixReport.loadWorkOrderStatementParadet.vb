' Fills a ListView with a work order statement split by item parameters. Each Method 1 voucher
' line for the chosen item is followed by the Method 2 lines that share its refcode, and every
' line spreads its quantities over Generated, Consumed, Adj. and Pending columns for each unit in
' use. loadWorkOrderStatementParadet reads the item's parameterconfig row and lays out headers
' from it. It then turns ReportFilters into SQL conditions, runs one grouped query for the Method
' 1 lines and one more query per result line for its Method 2 lines, and keeps column totals in
' Throw_Total_Footer under the same index as the cell. QuoteColumnName brackets the caller-chosen
' master1 column before it goes into SQL. AppGlobals.reportAbort links the build to the calling
' screen: the row loop stops as soon as the flag is True, and the method sets it True again when
' it finishes.
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters slots are read as follows: 0 is the item name, 1 and 8 are the numeric v4 and
    ''' v5 values, 2 and 3 are the date range, 4 is the master1 column read as iname, and 5 is the
    ''' unit mode (All, Both, Main, Alternate, Sub). Slot 6 set to "Due" filters on duedate, slot 7
    ''' is the voucher number, and slot 9 set to "Y" adds the tracking column. Throw_Total_Footer
    ''' needs a slot for every column index a row can reach, because totals are written by cell
    ''' index.
    ''' </summary>
    Public Sub loadWorkOrderStatementParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Both objects come from AppGlobals rather than being created here. The query executor
        ' runs every SQL string built below, and the master settings object supplies the item
        ' group record.
        Dim objExec As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim objDBClass As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        ' Counts the lines read from the main query for the progress bar. It is reset for every
        ' parameterconfig pass.
        Dim ReportRowCounter As Long
        ' When RefreshReport is checked and a report is already loaded, nothing is rebuilt. Only
        ' the stop flags are raised and the bar is hidden, and the block after End If then runs
        ' exactly as it does after a full build.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True    '12Dec2009
            ' Raising reportAbort here means that any build loop that tests the flag stops at its
            ' next line.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint at once, so the hidden progress bar disappears before
            ' the method moves on.
            Application.DoEvents()
        Else
            ' The report is marked as loaded before any work starts. A build cut short by
            ' reportAbort therefore still counts as loaded for the RefreshReport test above.
            ReportReload = True
            LableHading.Text = "Work Order Statement Details with Parameters"
            ' Both items and columns are cleared because the column set depends on the unit mode,
            ' the tracking flag and the parameter count, and any of these can differ from the
            ' previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' setLabel receives the header and footer labels and the footer array before the row
            ' loop adds any totals to Throw_Total_Footer.
            setLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            setLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item name in ReportFilters(0) becomes its master code, looked up with 6, the
            ' same mastertype that the unit-name subqueries filter on. That code becomes its
            ' parent group code, whose settings are loaded. Only ParameterConfigType is read from
            ' the result.
            Dim pItemGrp As MasterConfig.udtMasterItemGrp = objDBClass.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0)))

            Dim pSql As String = ""
            ' ParameterConfigType 0 reads the parameterconfig row stored under group code -1. Any
            ' other value reads the row of the item's parent group, which the subquery finds again
            ' in master1 from the item code.
            If pItemGrp.ParameterConfigType = 0 Then
                pSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                pSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & ")"
            End If
            Dim pRSet As New ADODB.Recordset
            ' Every row of pRSet drives one full pass of the Do loop: its own headers, its own
            ' queries and its own list lines, all appended to the same list. If the query returns
            ' no row, nothing is added and only the final block runs, which leaves the list empty.
            pRSet = objExec.RunSqlQueryReturn(pSql, 1)
            Do While pRSet.EOF <> True
                ' These are the fixed leading columns. The cells built for each line below follow
                ' the same order: date, reference number, optional tracking number, voucher
                ' number, voucher type.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                ' ReportFilters(9) = "Y" adds the tracking column. Both cell loops test the same
                ' value, so a line gets a t1 cell exactly when this header exists and the later
                ' cells keep their positions.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
                End If

                ' The W.O. No. column receives the trimmed vchno of each line. Vch. Type receives
                ' the short name of its vchtype.
                MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
                ' The header count comes from this parameterconfig row. The cells below count
                ' parameters from the same field, so every quantity cell stays under its header.
                ' Values outside 1 to 5 add no parameter columns.
                If pRSet.Fields("numberofparameter").Value = 1 Then
                    ' Each parameter header shows the name stored in the matching p field in
                    ' brackets. For example, with numberofparameter 2, p1 holding X and p2 holding
                    ' Y, the headers read P1(X) and P2(Y).
                    MastList.Columns.Add("P1" & "(" & pRSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf pRSet.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1" & "(" & pRSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & pRSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf pRSet.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1" & "(" & pRSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & pRSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & pRSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf pRSet.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1" & "(" & pRSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & pRSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & pRSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & pRSet.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf pRSet.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1" & "(" & pRSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & pRSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & pRSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & pRSet.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5" & "(" & pRSet.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' Unit columns come in blocks of five: unit name, Generated, Consumed, Adj. and
                ' Pending quantity. "All" adds main, alternate and sub blocks, 15 columns in all,
                ' and the cell code writes exactly five cells per block.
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
                    ' For "Both", AltUnit adds a main block and an alternate block, and SubUnit
                    ' adds a main block and a sub block. With both settings the main block appears
                    ' twice (main, alt, main, sub: 20 columns). With neither setting no unit
                    ' columns are added at all.
                    If AppGlobals.InventorySettings.AltUnit = True Then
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
                    ' The SubUnit test is separate from the AltUnit test above, not an ElseIf. Its
                    ' blocks are therefore appended after the AltUnit ones, and the cell code
                    ' keeps the same order.
                    If AppGlobals.InventorySettings.SubUnit = True Then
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
                    ' Any other mode, in practice Main, Alternate or Sub, gets one block. Its
                    ' cells come from the single qty and unit fields of the queries.
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
                ' setListview is called with this report's key only after the full column set for
                ' this pass exists.
                setListview("WorkOrderStatementParadet", MastList)

                ' When the company date type equals BS, both ends of the range go through
                ' ConvertDateToBS. Otherwise CDate parses the filter text and it is printed as
                ' dd-MM-yyyy. A filter value that CDate cannot parse throws here.
                If AppGlobals.Comp_CompanyDateType = BS Then
                    Lbl_Header2.Text = "Date From : " + ConvertDateToBS(ReportFilters(2)) + " To : " + ConvertDateToBS(ReportFilters(3))
                Else
                    Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                End If
                ' ReportFilters(0) is printed exactly as given. The same name is turned into the
                ' item code for every SQL condition below, so the label and the rows always refer
                ' to the same text.
                Lbl_Header4.Text = "Item Name : " & (ReportFilters(0))
                Dim sqlstr As String, qty11item As String, qty21item As String, qty31item As String

                Dim StrDate As String
                Dim mVctr As Integer
                Dim UpTo As Long
                Dim strbillno As String
                ' The filter strings share their conditions: sqlstr for Method 1 rows under alias
                ' V1, qty11item for Method 2 rows under alias V2, and a third copy under alias t.
                ' "Due" compares the range with duedate, and any other value compares it with
                ' dated. Both ends of the range are inclusive.
                If ReportFilters(6) = "Due" Then
                    ' Single quotes in the voucher number are doubled so the value stays inside
                    ' its SQL literal, so A'7 becomes 'A''7'. CLng on slots 1 and 8 throws before
                    ' any query runs if either value is not numeric. v6 is limited to 1 and 2, the
                    ' two values the cell code sorts into Generated and Consumed.
                    sqlstr = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and V1.rectype in (" & VchType.JobOrderCreateMemo & ") and V1.t3<>'1' and V1.duedate>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & CLng(ReportFilters(1)) & " and V1.v5=" & CLng(ReportFilters(8)) & " and V1.v6 in(1,2) "
                    ' qty11item has no voucher-number condition. Each per-line query below narrows
                    ' the Method 2 rows instead by appending the refcode of the Method 1 line they
                    ' belong to.
                    qty11item = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and V2.rectype in (" & VchType.JobOrderCreateMemo & ") and V2.t3<>'1' and V2.duedate>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & CLng(ReportFilters(1)) & " and V2.v5=" & CLng(ReportFilters(8)) & " and V2.v6 in(1,2) "

                    qty21item = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and t.rectype in (" & VchType.JobOrderCreateMemo & ") and t.t3<>'1' and t.duedate>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & CLng(ReportFilters(1)) & " and t.v5=" & CLng(ReportFilters(8)) & " and t.v6 in(1,2) "
                Else
                    ' This branch matches the Due branch except that dated replaces duedate in
                    ' every string. A Method 2 line is therefore found only if it falls in the
                    ' same date range by the same date field as its Method 1 line.
                    sqlstr = " V1.Method=1 and V1.vchno='" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and V1.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and V1.rectype in (" & VchType.JobOrderCreateMemo & ") and V1.t3<>'1' and V1.dated>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & CLng(ReportFilters(1)) & " and V1.v5=" & CLng(ReportFilters(8)) & " and V1.v6 in(1,2) "
                    qty11item = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and V2.rectype in (" & VchType.JobOrderCreateMemo & ") and V2.t3<>'1' and V2.dated>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & CLng(ReportFilters(1)) & " and V2.v5=" & CLng(ReportFilters(8)) & " and V2.v6 in(1,2) "

                    qty21item = "  and t.refcode=V1.refcode and t.itemcode = " & MasterData.MasterName2Code(CType(ReportFilters(0), String), 6, 0) & " and t.rectype in (" & VchType.JobOrderCreateMemo & ") and t.t3<>'1' and t.dated>=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & SqlFormatter.ConvDateValue(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & CLng(ReportFilters(1)) & " and t.v5=" & CLng(ReportFilters(8)) & " and t.v6 in(1,2) "
                End If
                ' SQryfield1 names the V1 quantity columns, and strbillno the matching outer sums
                ' and unit-name subqueries. The aliases chosen here (mqty/aqty/sqty with
                ' munit/aunit/sunit, or qty with unit) are the field names the row code reads, so
                ' any change must be matched in the Fields calls below.
                Dim SQryfield1 As String
                Dim SQryfield2 As String
                If ReportFilters(5) = "All" Then
                    SQryfield1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                    ' Unit names come from master1. The subqueries take the unit codes held in v1,
                    ' v4 and v8 of the item's master row (mastertype 6) and return the name of
                    ' each code as munit, aunit and sunit.
                    strbillno = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf ReportFilters(5) = "Both" Then
                    ' With both AltUnit and SubUnit set, the SubUnit block below appends the sub
                    ' quantity to this one, so the query carries main, alternate and sub quantities.
                    If AppGlobals.InventorySettings.AltUnit = True Then
                        SQryfield1 = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                        strbillno = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                    End If
                    If AppGlobals.InventorySettings.SubUnit = True And AppGlobals.InventorySettings.AltUnit = True Then
                        SQryfield1 = SQryfield1 & ",V1.SubQty as sqty1"
                        strbillno = strbillno & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    ElseIf AppGlobals.InventorySettings.SubUnit = True Then
                        ' SubUnit without AltUnit rebuilds both strings from scratch with main and
                        ' sub quantities only. This matches the two blocks the header code adds
                        ' for that case.
                        SQryfield1 = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                        strbillno = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If
                ElseIf ReportFilters(5) = "Main" Then
                    ' The single-unit modes alias the chosen quantity as qty1 and its unit as
                    ' unit. A mode matching none of these names leaves both strings Nothing, which
                    ' VB concatenates as empty text.
                    SQryfield1 = ",V1.MainQty as qty1"
                    strbillno = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(5) = "Alternate" Then
                    SQryfield1 = ",V1.AltQty as qty1"
                    strbillno = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(5) = "Sub" Then
                    SQryfield1 = ",V1.SubQty as qty1"
                    strbillno = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                End If

                ' The Method 2 lists mirror the Method 1 lists above under alias V2, but every sum
                ' is multiplied by -1. A summed raw quantity of -30 therefore reaches the report
                ' as 30, and one of 30 as -30.
                If ReportFilters(5) = "All" Then
                    SQryfield2 = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                    qty31item = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty ,sum(sqty1)*-1 as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf ReportFilters(5) = "Both" Then
                    If AppGlobals.InventorySettings.AltUnit = True Then
                        SQryfield2 = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                        qty31item = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                    End If
                    If AppGlobals.InventorySettings.SubUnit = True And AppGlobals.InventorySettings.AltUnit = True Then
                        ' Appending works here only because the AltUnit branch just above has
                        ' already set SQryfield2 and qty31item for the same settings, as on the
                        ' Method 1 side.
                        SQryfield2 = SQryfield2 & ",V2.SubQty as sqty1"
                        qty31item = qty31item & " ,sum(sqty1)*-1 as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    ElseIf AppGlobals.InventorySettings.SubUnit = True Then
                        SQryfield2 = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                        qty31item = " ,sum(mqty1)*-1 as mqty ,sum(sqty1)*-1 as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If
                ElseIf ReportFilters(5) = "Main" Then
                    SQryfield2 = ",V2.MainQty as qty1"
                    qty31item = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(5) = "Alternate" Then
                    SQryfield2 = ",V2.AltQty as qty1"
                    qty31item = " ,sum(qty1)*-1 as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(5) = "Sub" Then
                    SQryfield2 = ",V2.SubQty as qty1"
                    qty31item = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                End If
                ' One string per cell is reused for every line. The 41 slots cover the widest
                ' layout of 30 cells (5 leading, 5 parameter and 20 unit columns). ListViewItem
                ' takes the first string as the item text and the rest as subitems.
                Dim strSql() As String = New String(40) {}
                Dim nRow As ListViewItem
                Dim Vctr As Long
                Dim Vtype As String
                Dim strSql4 As String
                Vctr = -1 'Variable For Acc Head
                ' The main query groups Method 1 rows that share date, voucher, reference,
                ' parameters, party and the other listed keys into one line, summing their
                ' quantities through strbillno. It also adds the item name, the party name and the
                ' voucher's series code from tran1.
                Vtype = "select dated,vchno,v4,v5,v6,t1,refcode,refno,para1,para2,para3,para4,para5,itemcode "
                ' The item-name column comes from ReportFilters(4) through QuoteColumnName, so the
                ' caller's choice enters the SQL only as a bracketed identifier.
                Vtype = Vtype & ",(select " & QuoteColumnName(ReportFilters(4)) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                ' The trailing comma joins the strbillno expressions to vchcode. strbillno itself
                ' starts with a comma, so an empty strbillno still leaves valid SQL.
                Vtype = Vtype & strbillno & ","
                Vtype = Vtype & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                ' The inner select fetches the raw V1 rows, including the SQryfield1 quantity
                ' columns, that the outer query groups and sums.
                Vtype = Vtype & " select   V1.dated,V1.para1,V1.para2,V1.para3,V1.para4,V1.para5, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & SQryfield1 & " from vchitemref as V1 "
                Vtype = Vtype & " where "
                Vtype = Vtype & " ( " & sqlstr & ")"
                ' The GROUP BY key decides what counts as one report line. Adding a selected
                ' column to the outer select also means adding it here.
                Vtype = Vtype & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "
                ' Qty11, Qty21 and Qty31 hold the main, alternate and sub quantities of the
                ' current Method 1 line. Each matching Method 2 line lowers them by its quantity
                ' in the same unit. Lqty11 to Lqty31 hold the shown absolute values for the
                ' Pending cells.
                Dim Qty11 As Double = 0
                Dim Qty21 As Double = 0
                Dim Qty31 As Double = 0
                Dim Lqty11 As Double = 0
                Dim Lqty21 As Double = 0
                Dim Lqty31 As Double = 0
                Dim T_Qty11 As Double = 1
                Dim lT_Qty11 As Double = 1
                Dim T_Qty21 As Double = 1
                Dim lT_Qty21 As Double = 1
                Dim T_Qty31 As Double = 1
                Dim lT_Qty31 As Double = 1
                Dim Lvchcode As Double = 0
                Dim LGross As Double = 0
                Dim LBalTotal As Double = 0
                Dim drs As ADODB.Recordset
                Dim vchdrs As ADODB.Recordset
                Dim LitemCode As Long
                drs = New ADODB.Recordset
                ' RunSqlQueryReturn is called with 1 for every query in this method. The
                ' RecordCount of this result drives the progress percentage.
                drs = objExec.RunSqlQueryReturn(Vtype, 1)
                ' The counter restarts at 1 for each parameterconfig pass, so the bar starts over
                ' with every pass.
                ReportRowCounter = 1
                ' The caller must clear AppGlobals.reportAbort before calling, because this method
                ' only ever sets it True. If the flag is still True here, the build stops at the
                ' first line.
                While drs.EOF <> True
                    If AppGlobals.reportAbort = True Then
                        ' Exit Do leaves the enclosing Do loop over pRSet, not just this While
                        ' loop, so after an abort no further parameterconfig row is read. drs is
                        ' closed here because the drs.Close after End While is skipped, while
                        ' pRSet.Close still runs.
                        drs.Close()
                        Exit Do
                    End If
                    ' This is the percentage of lines done. With 50 lines, the first sets 2, the
                    ' 25th sets 50 and the last sets exactly 100, because the counter starts at 1
                    ' and only moves after the value is set.
                    PrgressBar.Value = ReportRowCounter / drs.RecordCount * 100
                    ReportRowCounter = ReportRowCounter + 1
                    ' Slots 0 to 37 are cleared, which covers every index any layout writes (at
                    ' most 29). No value from the previous line can leak into a cell that this
                    ' line leaves out.
                    strSql(0) = ""
                    strSql(1) = ""
                    strSql(2) = ""
                    strSql(3) = ""
                    strSql(4) = ""
                    strSql(5) = ""
                    strSql(6) = ""
                    strSql(7) = ""
                    strSql(8) = ""
                    strSql(9) = ""
                    strSql(10) = ""
                    strSql(11) = ""
                    strSql(12) = ""
                    strSql(13) = ""
                    strSql(14) = ""
                    strSql(15) = ""
                    strSql(16) = ""
                    strSql(17) = ""
                    strSql(18) = ""
                    strSql(19) = ""
                    strSql(20) = ""
                    strSql(21) = ""
                    strSql(22) = ""
                    strSql(23) = ""
                    strSql(24) = ""
                    strSql(25) = ""
                    strSql(26) = ""
                    strSql(27) = ""
                    strSql(28) = ""
                    strSql(29) = ""
                    strSql(30) = ""
                    strSql(31) = ""
                    strSql(32) = ""
                    strSql(33) = ""
                    strSql(34) = ""
                    strSql(35) = ""
                    strSql(36) = ""
                    strSql(37) = ""

                    ' mVctr is the next free cell index. It doubles as the Throw_Total_Footer
                    ' index, so every total lands in the slot of the column it sits under.
                    mVctr = 0

                    ' This loads the starting balances that the Method 2 lines subtract from.
                    ' Every field read here must exist in the query, which is why the Both branch
                    ' tests AltUnit and SubUnit the same way strbillno was built.
                    If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                        If ReportFilters(5) = "All" Then
                            Qty11 = drs.Fields("mqty").Value
                            Qty21 = drs.Fields("aqty").Value
                            Qty31 = drs.Fields("sqty").Value
                        ElseIf AppGlobals.InventorySettings.AltUnit = True Then
                            Qty11 = drs.Fields("mqty").Value
                            Qty21 = drs.Fields("aqty").Value
                            ' Under AltUnit alone the query has no sqty field. Qty31 is read only
                            ' when SubUnit is also set and the field exists.
                            If AppGlobals.InventorySettings.SubUnit = True Then Qty31 = drs.Fields("sqty").Value
                        ElseIf AppGlobals.InventorySettings.SubUnit = True Then
                            ' SubUnit alone fills the main and sub balances. Qty21 keeps its value
                            ' from earlier in the method, and no cell reads it in this case.
                            Qty11 = drs.Fields("mqty").Value
                            Qty31 = drs.Fields("sqty").Value
                        End If
                    Else
                        ' Main, Alternate and Sub all expose their chosen quantity under the
                        ' single name qty.
                        Qty11 = drs.Fields("qty").Value
                    End If

                    ' The date cell uses the same BS or dd-MM-yyyy choice as the range label, so
                    ' lines and header use the same form.
                    If AppGlobals.Comp_CompanyDateType = BS Then
                        strSql(mVctr) = ConvertDateToBS(drs.Fields("dated").Value)
                    Else
                        strSql(mVctr) = Format(drs.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    mVctr = mVctr + 1
                    strSql(mVctr) = drs.Fields("refno").Value

                    mVctr = mVctr + 1


                    If ReportFilters(9) = "Y" Then
                        ' The tracking cell is written only when the header was added. Otherwise
                        ' mVctr stays put and the voucher number takes this index.
                        strSql(mVctr) = drs.Fields("t1").Value


                        mVctr = mVctr + 1
                    End If


                    strSql(mVctr) = Trim(drs.Fields("vchno").Value)
                    mVctr = mVctr + 1


                    ' Vchtype2ShortName turns the stored vchtype into the text shown in the Vch.
                    ' Type column.
                    strSql(mVctr) = MasterData.Vchtype2ShortName(drs.Fields("vchtype").Value)
                    mVctr = mVctr + 1

                    ' Each paraN code becomes its name through MasterParameterCode2Name, for
                    ' exactly as many parameters as this pass added headers. A count outside 1 to
                    ' 5 writes no parameter cells, just as no headers were added.
                    If (pRSet.Fields("numberofparameter").Value = 1) Then

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para1").Value)
                        mVctr = mVctr + 1


                    ElseIf (pRSet.Fields("numberofparameter").Value = 2) Then
                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para1").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para2").Value)
                        mVctr = mVctr + 1


                    ElseIf (pRSet.Fields("numberofparameter").Value = 3) Then
                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para1").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para2").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para3").Value)
                        mVctr = mVctr + 1


                    ElseIf (pRSet.Fields("numberofparameter").Value = 4) Then
                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para1").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para2").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para3").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para4").Value)
                        mVctr = mVctr + 1


                    ElseIf (pRSet.Fields("numberofparameter").Value = 5) Then
                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para1").Value)
                        mVctr = mVctr + 1


                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para2").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para3").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para4").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.MasterParameterCode2Name(drs.Fields("para5").Value)
                        mVctr = mVctr + 1

                    End If


                    ' In "All" mode a line gets three blocks of five cells: unit name, then the
                    ' quantity under Generated when v6 is 1 or under Consumed when v6 is 2, with
                    ' the other left blank. Adj. and Pending stay blank on Method 1 lines. A null
                    ' quantity blanks all five cells so the later columns still line up.
                    If ReportFilters(5) = "All" Then
                        If Not IsDBNull(drs.Fields("mqty").Value) Then
                            strSql(mVctr) = drs.Fields("munit").Value
                            mVctr = mVctr + 1

                            If drs.Fields("v6").Value = 1 Then
                                strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                ' A blank or whitespace footer slot is seeded with 0 so the sum
                                ' starts from zero. VB adds the footer string and the quantity as
                                ' numbers: a footer of "12.5" plus a quantity of 7.5 gives 20,
                                ' which is stored back through GF.Format.
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                mVctr = mVctr + 1

                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            ' Exactly one of the two v6 tests passes for a line, because the query
                            ' keeps only v6 values 1 and 2.
                            If drs.Fields("v6").Value = 2 Then
                                strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                mVctr = mVctr + 1

                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If

                            ' The Adj. and Pending cells are filled only on the Method 2 lines
                            ' written further down.
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        Else
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        End If
                        ' The alternate block follows the main pattern with aqty and aunit. Its
                        ' footer slots sit five indexes further on, matching its header block.
                        If Not IsDBNull(drs.Fields("aqty").Value) Then
                            strSql(mVctr) = drs.Fields("aunit").Value
                            mVctr = mVctr + 1

                            If drs.Fields("v6").Value = 1 Then
                                strSql(mVctr) = GF.Format(drs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("aqty").Value), 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            If drs.Fields("v6").Value = 2 Then
                                strSql(mVctr) = GF.Format(drs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("aqty").Value), 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If

                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        Else
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        End If
                        ' The sub block follows the same pattern with sqty and sunit, and its
                        ' totals go to the last five footer slots of the unit area.
                        If Not IsDBNull(drs.Fields("sqty").Value) Then
                            strSql(mVctr) = drs.Fields("sunit").Value
                            mVctr = mVctr + 1
                            If drs.Fields("v6").Value = 1 Then
                                strSql(mVctr) = GF.Format(drs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("sqty").Value), 2)
                                mVctr = mVctr + 1


                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            If drs.Fields("v6").Value = 2 Then
                                strSql(mVctr) = GF.Format(drs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("sqty").Value), 2)
                                mVctr = mVctr + 1

                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        Else
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        If AppGlobals.InventorySettings.AltUnit = True Then
                            ' A null mqty blanks the five cells of this block, keeping the
                            ' alternate block under its own headers.
                            If Not IsDBNull(drs.Fields("mqty").Value) Then
                                strSql(mVctr) = drs.Fields("munit").Value
                                mVctr = mVctr + 1

                                If drs.Fields("v6").Value = 1 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                                If drs.Fields("v6").Value = 2 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            If Not IsDBNull(drs.Fields("aqty").Value) Then
                                strSql(mVctr) = drs.Fields("aunit").Value
                                mVctr = mVctr + 1
                                If drs.Fields("v6").Value = 1 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("aqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("aqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                If drs.Fields("v6").Value = 2 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("aqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("aqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                        End If
                        ' This SubUnit part runs after the AltUnit part whatever the AltUnit
                        ' setting is. It writes a main block and then a sub block, as the headers
                        ' do.
                        If AppGlobals.InventorySettings.SubUnit = True Then
                            If Not IsDBNull(drs.Fields("mqty").Value) Then
                                strSql(mVctr) = drs.Fields("munit").Value
                                mVctr = mVctr + 1
                                If drs.Fields("v6").Value = 1 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                                If drs.Fields("v6").Value = 2 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            If Not IsDBNull(drs.Fields("sqty").Value) Then
                                strSql(mVctr) = drs.Fields("sunit").Value
                                mVctr = mVctr + 1

                                If drs.Fields("v6").Value = 1 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("sqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("sqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                If drs.Fields("v6").Value = 2 Then
                                    strSql(mVctr) = GF.Format(drs.Fields("sqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("sqty").Value), 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If

                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                        End If
                    Else
                        ' The single-unit modes write one block from the qty and unit fields.
                        ' Generated or Consumed is chosen by v6 as in the other modes.
                        If Not IsDBNull(Qty11) Then
                            strSql(mVctr) = drs.Fields("unit").Value
                            mVctr = mVctr + 1

                            If drs.Fields("v6").Value = 1 Then
                                strSql(mVctr) = GF.Format(drs.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("qty").Value), 2)
                                mVctr = mVctr + 1

                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            If drs.Fields("v6").Value = 2 Then
                                strSql(mVctr) = GF.Format(drs.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(drs.Fields("qty").Value), 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        Else
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                            strSql(mVctr) = ""
                            mVctr = mVctr + 1
                        End If

                    End If


                    ' The Method 1 line is added before its Method 2 lines are fetched, so those
                    ' lines appear directly under it in the list.
                    nRow = New ListViewItem(strSql)
                    ' Tag holds vchcode, series code and voucher type, each followed by a
                    ' semicolon, so 15, 3 and 7 give "15;3;7;".
                    nRow.Tag = drs.Fields("vchcode").Value & ";" & drs.Fields("series").Value & ";" & drs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(nRow)


                    ' This per-line query fetches the Method 2 rows that share this line's
                    ' refcode. It groups them like the main query but sums through qty31item, so
                    ' its quantities come out negated.
                    sqlstr = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,para1,para2,para3,para4,para5,(select " & QuoteColumnName(ReportFilters(4)) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                    sqlstr = sqlstr & qty31item & ","
                    sqlstr = sqlstr & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                    sqlstr = sqlstr & " select   V2.dated, V2.vchno,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & SQryfield2 & " from vchitemref as V2 "
                    sqlstr = sqlstr & " where "
                    ' The refcode value is inserted as it comes, without quotes, after the shared
                    ' Method 2 conditions.
                    sqlstr = sqlstr & " ( " & qty11item & " and V2.refcode=" & drs.Fields("refcode").Value & ")"

                    sqlstr = sqlstr & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,para1,para2,para3,para4,para5,partycode "

                    ' One query runs per Method 1 line, so a pass with N main lines runs N + 1
                    ' statement queries.
                    vchdrs = New ADODB.Recordset
                    vchdrs = objExec.RunSqlQueryReturn(sqlstr, 1)

                    ' Each Method 2 line gets the same leading and parameter cells as a main line.
                    ' In each unit block it then shows the unit name, blank Generated and Consumed
                    ' cells, the quantity under Adj. Qty and the running balance under Pending
                    ' Qty.
                    Do While vchdrs.EOF <> True
                        ' The cells are cleared again for every Method 2 line, since the array
                        ' still holds the previous line's values.
                        strSql(0) = ""
                        strSql(1) = ""
                        strSql(2) = ""
                        strSql(3) = ""
                        strSql(4) = ""
                        strSql(5) = ""
                        strSql(6) = ""
                        strSql(7) = ""
                        strSql(8) = ""
                        strSql(9) = ""
                        strSql(10) = ""
                        strSql(11) = ""
                        strSql(12) = ""
                        strSql(13) = ""
                        strSql(14) = ""
                        strSql(15) = ""
                        strSql(16) = ""
                        strSql(17) = ""
                        strSql(18) = ""
                        strSql(19) = ""
                        strSql(20) = ""
                        strSql(21) = ""
                        strSql(22) = ""
                        strSql(23) = ""
                        strSql(24) = ""
                        strSql(25) = ""
                        strSql(26) = ""
                        strSql(27) = ""
                        strSql(28) = ""
                        strSql(29) = ""
                        strSql(30) = ""
                        strSql(31) = ""
                        strSql(32) = ""
                        strSql(33) = ""
                        strSql(34) = ""
                        strSql(35) = ""
                        strSql(36) = ""
                        strSql(37) = ""

                        mVctr = 0

                        If AppGlobals.Comp_CompanyDateType = BS Then
                            strSql(mVctr) = ConvertDateToBS(vchdrs.Fields("dated").Value)
                        Else
                            strSql(mVctr) = Format(vchdrs.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        mVctr = mVctr + 1
                        strSql(mVctr) = vchdrs.Fields("refno").Value

                        mVctr = mVctr + 1
                        ' The tracking cell follows the same rule as on the Method 1 lines, so the
                        ' cell positions match the headers.
                        If ReportFilters(9) = "Y" Then
                            strSql(mVctr) = vchdrs.Fields("t1").Value
                            mVctr = mVctr + 1
                        End If
                        strSql(mVctr) = Trim(vchdrs.Fields("vchno").Value)
                        mVctr = mVctr + 1

                        strSql(mVctr) = MasterData.Vchtype2ShortName(vchdrs.Fields("vchtype").Value)
                        mVctr = mVctr + 1

                        ' Parameter cells use the same count from the current parameterconfig row
                        ' as the headers and the main lines.
                        If (pRSet.Fields("numberofparameter").Value = 1) Then
                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para1").Value)
                            mVctr = mVctr + 1
                        ElseIf (pRSet.Fields("numberofparameter").Value = 2) Then

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para1").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para2").Value)
                            mVctr = mVctr + 1
                        ElseIf (pRSet.Fields("numberofparameter").Value = 3) Then
                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para1").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para2").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para3").Value)
                            mVctr = mVctr + 1


                        ElseIf (pRSet.Fields("numberofparameter").Value = 4) Then

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para1").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para2").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para3").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para4").Value)
                            mVctr = mVctr + 1


                        ElseIf (pRSet.Fields("numberofparameter").Value = 5) Then

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para1").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para2").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para3").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para4").Value)
                            mVctr = mVctr + 1

                            strSql(mVctr) = MasterData.MasterParameterCode2Name(vchdrs.Fields("para5").Value)
                            mVctr = mVctr + 1

                        End If
                        ' In All mode each present quantity fills its whole block, and a null
                        ' quantity blanks all five cells of that block.
                        If ReportFilters(5) = "All" Then
                            If Not IsDBNull(vchdrs.Fields("mqty").Value) Then
                                strSql(mVctr) = vchdrs.Fields("munit").Value
                                mVctr = mVctr + 1

                                ' The two blank cells skip Generated and Consumed, so the quantity
                                ' lands under Adj. Qty.
                                strSql(mVctr) = "" : mVctr = mVctr + 1
                                strSql(mVctr) = "" : mVctr = mVctr + 1

                                strSql(mVctr) = GF.Format(vchdrs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                ' The adjusted quantity is totalled in the Adj. Qty footer slot of
                                ' this block.
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("mqty").Value), 2)
                                mVctr = mVctr + 1
                                ' This running balance for the main unit carries across all Method
                                ' 2 lines of the same main line and resets only when the next main
                                ' line is read. For example, a main quantity of 100 followed by
                                ' adjusted quantities of 30 and then 80 leaves 70 and then -10,
                                ' and Pending shows 70 and then 10.
                                Qty11 = Qty11 - vchdrs.Fields("mqty").Value
                                Lqty11 = Qty11
                                If Lqty11 < 0 Then Lqty11 = Lqty11 * -1
                                strSql(mVctr) = GF.Format(Lqty11, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                ' The Pending footer adds each line's shown pending value. In the
                                ' example above it grows by 70 and then by 10.
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty11, 2)
                                mVctr = mVctr + 1

                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            ' The alternate balance is kept in Qty21 in the same way, starting
                            ' from the aqty of the main line.
                            If Not IsDBNull(vchdrs.Fields("aqty").Value) Then
                                strSql(mVctr) = vchdrs.Fields("aunit").Value
                                mVctr = mVctr + 1

                                strSql(mVctr) = "" : mVctr = mVctr + 1
                                strSql(mVctr) = "" : mVctr = mVctr + 1

                                strSql(mVctr) = GF.Format(vchdrs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("aqty").Value), 2)
                                mVctr = mVctr + 1
                                ' As with the main unit, the balance here is the main line's aqty
                                ' minus every adjusted aqty so far.
                                Qty21 = Qty21 - vchdrs.Fields("aqty").Value
                                Lqty21 = Qty21
                                If Lqty21 < 0 Then Lqty21 = Lqty21 * -1
                                strSql(mVctr) = GF.Format(Lqty21, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty21, 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                            ' The sub balance is kept in Qty31, starting from the sqty of the main
                            ' line.
                            If Not IsDBNull(vchdrs.Fields("sqty").Value) Then
                                strSql(mVctr) = vchdrs.Fields("sunit").Value
                                mVctr = mVctr + 1
                                strSql(mVctr) = "" : mVctr = mVctr + 1
                                strSql(mVctr) = "" : mVctr = mVctr + 1

                                strSql(mVctr) = GF.Format(vchdrs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("sqty").Value), 2)
                                mVctr = mVctr + 1
                                ' The result can go negative. The cell and footer both use its
                                ' absolute value through Lqty31.
                                Qty31 = Qty31 - vchdrs.Fields("sqty").Value
                                Lqty31 = Qty31
                                If Lqty31 < 0 Then Lqty31 = Lqty31 * -1
                                strSql(mVctr) = GF.Format(Lqty31, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty31, 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If
                        ElseIf ReportFilters(5) = "Both" Then
                            ' "Both" adjusted lines follow the header blocks. The AltUnit part
                            ' writes main and alternate, and the SubUnit part below writes main
                            ' and sub. Both main blocks subtract the main quantity from the same
                            ' Qty11.
                            If AppGlobals.InventorySettings.AltUnit = True Then
                                If Not IsDBNull(vchdrs.Fields("mqty").Value) Then
                                    strSql(mVctr) = vchdrs.Fields("munit").Value
                                    mVctr = mVctr + 1

                                    strSql(mVctr) = "" : mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1


                                    strSql(mVctr) = GF.Format(vchdrs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                    Qty11 = Qty11 - vchdrs.Fields("mqty").Value
                                    Lqty11 = Qty11
                                    If Lqty11 < 0 Then Lqty11 = Lqty11 * -1
                                    strSql(mVctr) = GF.Format(Lqty11, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty11, 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                                ' This is the alternate block of the AltUnit part, with its
                                ' balance in Qty21.
                                If Not IsDBNull(vchdrs.Fields("aqty").Value) Then
                                    strSql(mVctr) = vchdrs.Fields("aunit").Value
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1

                                    strSql(mVctr) = GF.Format(vchdrs.Fields("aqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("aqty").Value), 2)
                                    mVctr = mVctr + 1
                                    Qty21 = Qty21 - vchdrs.Fields("aqty").Value
                                    Lqty21 = Qty21
                                    If Lqty21 < 0 Then Lqty21 = Lqty21 * -1
                                    strSql(mVctr) = GF.Format(Lqty21, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty21, 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                            End If
                            ' The SubUnit part mirrors the Method 1 side. It writes a main block
                            ' and then a sub block after any AltUnit blocks.
                            If AppGlobals.InventorySettings.SubUnit = True Then
                                If Not IsDBNull(vchdrs.Fields("mqty").Value) Then
                                    strSql(mVctr) = vchdrs.Fields("munit").Value
                                    mVctr = mVctr + 1

                                    strSql(mVctr) = "" : mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1


                                    strSql(mVctr) = GF.Format(vchdrs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("mqty").Value), 2)
                                    mVctr = mVctr + 1
                                    Qty11 = Qty11 - vchdrs.Fields("mqty").Value
                                    Lqty11 = Qty11
                                    If Lqty11 < 0 Then Lqty11 = Lqty11 * -1
                                    strSql(mVctr) = GF.Format(Lqty11, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty11, 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                                ' The sub block is balanced against Qty31 in the same way as the
                                ' other units.
                                If Not IsDBNull(vchdrs.Fields("sqty").Value) Then
                                    strSql(mVctr) = vchdrs.Fields("sunit").Value
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1
                                    strSql(mVctr) = "" : mVctr = mVctr + 1

                                    strSql(mVctr) = GF.Format(vchdrs.Fields("sqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("sqty").Value), 2)
                                    mVctr = mVctr + 1
                                    Qty31 = Qty31 - vchdrs.Fields("sqty").Value
                                    Lqty31 = Qty31
                                    If Lqty31 < 0 Then Lqty31 = Lqty31 * -1
                                    strSql(mVctr) = GF.Format(Lqty31, 2)
                                    If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                        Throw_Total_Footer(mVctr) = 0
                                    End If
                                    Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty31, 2)
                                    mVctr = mVctr + 1
                                Else
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                    strSql(mVctr) = ""
                                    mVctr = mVctr + 1
                                End If
                            End If
                        Else
                            ' The single-unit adjusted line uses the qty field for the adjusted
                            ' cell and Qty11 for the balance.
                            If Not IsDBNull(Qty11) Then

                                strSql(mVctr) = vchdrs.Fields("unit").Value
                                mVctr = mVctr + 1

                                strSql(mVctr) = "" : mVctr = mVctr + 1
                                strSql(mVctr) = "" : mVctr = mVctr + 1

                                strSql(mVctr) = GF.Format(vchdrs.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + CDbl(vchdrs.Fields("qty").Value), 2)
                                mVctr = mVctr + 1
                                ' As in the other modes, the main line's qty minus every adjusted
                                ' qty so far gives the pending value, shown as an absolute number.
                                Qty11 = Qty11 - vchdrs.Fields("qty").Value
                                Lqty11 = Qty11
                                If Lqty11 < 0 Then Lqty11 = Lqty11 * -1
                                strSql(mVctr) = GF.Format(Lqty11, 2)
                                If Len(Trim(Throw_Total_Footer(mVctr))) = 0 Then
                                    Throw_Total_Footer(mVctr) = 0
                                End If
                                Throw_Total_Footer(mVctr) = GF.Format(Throw_Total_Footer(mVctr) + Lqty11, 2)
                                mVctr = mVctr + 1
                            Else
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                                strSql(mVctr) = ""
                                mVctr = mVctr + 1
                            End If

                        End If


                        ' Each Method 2 line goes in right after the previous one, in query order
                        ' under its main line, with the same Tag layout.
                        nRow = New ListViewItem(strSql)
                        nRow.Tag = vchdrs.Fields("vchcode").Value & ";" & vchdrs.Fields("series").Value & ";" & vchdrs.Fields("vchtype").Value & ";"
                        MastList.Items.Add(nRow)
                        vchdrs.MoveNext()
                    Loop
                    ' vchdrs is closed before the next main line opens a new one, so at most one
                    ' per-line recordset is open at a time.
                    vchdrs.Close()

                    drs.MoveNext()

                End While
                ' drs.Close is reached only when the loop runs out of lines. The abort path has
                ' already closed drs.
                drs.Close()
                ' The next parameterconfig row starts another full pass of headers and lines
                ' appended to the same list.
                pRSet.MoveNext()
            Loop
            pRSet.Close()
        End If
        ' The final block runs after either branch. It switches to details view with grid lines
        ' and whole-row selection, raises tmpentercnt and reportAbort, and hides the bar.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True here, so the caller has to clear it before the next build
        ' reaches the row loop.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Wraps a column name for SQL by trimming it, doubling any closing bracket and enclosing it in
    ''' brackets. So " name " becomes [name] and a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As Object) As String
        Return "[" & Replace(Trim(CStr(columnName)), "]", "]]") & "]"
    End Function

End Class
