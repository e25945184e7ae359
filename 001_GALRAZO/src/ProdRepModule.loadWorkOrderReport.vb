' Builds a work order report in a ListView from grouped vchitemref lines, with one grid column per
' process master. It also fills the header labels and keeps per-column footer totals in
' Throw_Total_Footer. loadWorkOrderReport either stops a load in progress, when RefreshReport is
' checked and ReportReload is already True, or clears the grid and loads it again. Entry 13 of
' ReportFilters picks one of two layouts, with or without item parameter columns, and the other
' entries choose the unit, the date or work order range, the goods type, the item scope and the
' series. Each layout builds one SQL query and then walks its rows, writing each quantity into the
' column whose header matches the row's process name. AppGlobals.reportAbort is shared with the
' caller: a load stops at the next row once it is True, and every finished load sets it True.
Partial Public Class ProdRepModule
    ''' <summary>
    ''' ReportFilters is read by position. 0 is the item scope, 1 the group name, 2 the item or
    ''' category name, 3 the series and 4 the range kind. 5 and 7 are the work order bounds, 6 and 8
    ''' the date bounds, 10 the unit choice, 11 Due or not and 12 the goods type. 13 picks the
    ''' parameter layout, 14 the wastage column, 16 the workarea column and 17 the MC columns. Entry
    ''' 9 only passes through into each row's Tag. Throw_Total_Footer is indexed by grid column
    ''' position, so it needs a slot for every column.
    ''' </summary>
    Public Sub loadWorkOrderReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Fetched for each row only when entry 17 is "Y" and entry 4 is "Date-Wise"; its
        ' StkBalance member becomes the MC Stock cell, rounded to two places.
        Dim StkBalance As GALRAZO.MasterService.udtStkBalance
        ' Compared with AppGlobals.Comp_CompanyDateType in the layout without parameters, to
        ' choose between GetIndianDate and a dd-MM-yyyy format for the date range header.
        Const ctCDTCommercial As String = CompanyDateTypeAD
        ' One-based position of the current row in the result set, used only to drive the progress
        ' bar.
        Dim i1index As Long
        Dim I As Integer
        Dim J As Integer
        Dim SurroundingCnt, TotalProcessCnt As Integer
        Dim SurroundingArray() As String
        Dim RowCnt As Integer
        ' Row buffer for the parameter layout. It is reused for every row, and the detail block
        ' rewrites each cell from 0 to the last column before a ListViewItem is built from it.
        Dim ColItems() As String
        Dim rsworkorder_MonthWise As ADODB.Recordset
        Dim grp1, grp1Total, Grp2Total, Grp2Qty, Grp3qty, Grp3Total As Double
        Dim VchtypeString As String
        Dim q1, q2, q3 As String
        Dim str1 As String
        Dim SelectedSundingItem() As String
        Dim recqty1 As String
        Dim CountRec1 As Integer
        ' Item code and voucher code of the previous row. They decide whether the Work Order cell
        ' is blank and whether the buffer is reset for a new item.
        Dim lastItemcode, LastVchCode As Long
        ' Row buffer for the layout without parameters, used the same way as ColItems.
        Dim ColItems1() As String
        Dim rsmaster As ADODB.Recordset
        Dim ReadingNoQuery As String
        Dim recqtyQueryry, CalQty As String
        Dim ExcludeValidChkQuery As String
        ' PdetItmQry becomes the WHERE clause for the main (method 1) lines. Query6cond is
        ' appended to the correlated subquery that sums the method 2 lines of the same refcode.
        Dim itenQry, Query6cond, Query6cond2, PdetItmQry As String
        Dim SurroundingSql As String
        Dim rsSurround As ADODB.Recordset
        Dim c_Itemnew() As String
        ' Cursor over the trailing columns. It starts at the Adj. Qty index and moves one step per
        ' cell written.
        Dim SelectedSandingItem As Integer
        Dim itmGrp As ListViewItem

        ' When RefreshReport is checked and an earlier load has already set ReportReload, this
        ' call loads nothing. It sets AppGlobals.reportAbort, which a running load checks once per
        ' row, sets AppGlobals.tmpentercnt and hides the progress bar. DoEvents then lets pending
        ' window messages run. These are the same steps that end a completed load.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set at the start of every load and never cleared in this method. With RefreshReport
            ' checked, the caller's next call therefore takes the stop branch above unless the
            ' caller resets this ByRef flag first.
            ReportReload = True
            LableHading.Text = "Work Order Report"
            ' Items and columns are both removed, because the column set depends on the filters
            ' and on the current process list and is rebuilt below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Receives every header and footer label plus the footer array. It runs again inside
            ' whichever layout is chosen below.
            Call ClearHeadingAndFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' "Y" selects the layout that adds one column per item parameter, labelled from
            ' parameterconfig. Any other value selects the layout without parameter columns in the
            ' Else part.
            If ReportFilters(13) = "Y" Then

                ' Process names, ordered by name and then code, become the process columns in that
                ' order. A row's quantity later goes into every column whose header text equals
                ' its process name, so the grid matches quantities to processes by name, not by
                ' code.
                q1 = " select code,name as process from master1 where mastertype = 206 order by name,code"
                rsmaster = New ADODB.Recordset
                rsmaster = ObjExecuteQuery.RunSqlQueryReturn(q1, 1)
                I = 0
                J = 0
                TotalProcessCnt = rsmaster.RecordCount
                ' The bound is the record count, so the array has one slot more than there are
                ' processes and the last slot stays empty. With 3 processes the array has 4 slots,
                ' of which 0 to 2 are filled.
                Dim ReportNewArray(TotalProcessCnt) As String
                ReDim SelectedSundingItem(rsmaster.RecordCount)
                Dim renameItem As Integer = 0
                If rsmaster.RecordCount > 0 Then

                    For J = 0 To rsmaster.RecordCount - 1
                        ' Fills slots in record order, so column order follows the query's ORDER
                        ' BY.
                        ReportNewArray(I) = (rsmaster.Fields("process").Value)
                        I = I + 1
                        rsmaster.MoveNext()
                    Next
                End If

                Call ClearHeadingAndFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                ' The p1 to p5 values of the returned row become the labels inside the parameter
                ' column headers, for example "P1(" then the p1 text then ")".
                ReadingNoQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                Dim rsTotalReading As New ADODB.Recordset
                rsTotalReading = ObjExecuteQuery.RunSqlQueryReturn(ReadingNoQuery, 1)
                ' The body runs once for each parameterconfig row returned, and each pass adds the
                ' column set and loads the report. If the query returns no row, no columns are
                ' added and no data is loaded, but the closing steps after the layouts still run.
                While Not rsTotalReading.EOF

                    ' Column order matters. The row code finds the unit cells by header text
                    ' starting at index 2, the process cells after the fixed columns, and the
                    ' trailing cells by counting back from the last column.
                    MastList.Columns.Add("Work Order", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
                    If ReportFilters(10) = "All" Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    ElseIf ReportFilters(10) = "Both" Then
                        If bc.AltUnit = True Then
                            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                        End If
                        If bc.SubUnit = True Then
                            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                        End If
                    Else
                        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                    End If

                    ' One column per configured parameter, from 1 to 5. Any other count adds none.
                    ' The row code uses the same bc.udtInvParameterDet.NumberofParameter test, so
                    ' parameter headers and parameter cells always match in number.
                    If bc.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & rsTotalReading.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf bc.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & rsTotalReading.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rsTotalReading.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf bc.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & rsTotalReading.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rsTotalReading.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rsTotalReading.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf bc.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & rsTotalReading.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rsTotalReading.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rsTotalReading.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rsTotalReading.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf bc.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & rsTotalReading.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rsTotalReading.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rsTotalReading.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rsTotalReading.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & rsTotalReading.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If

                    ' The Workarea column sits between the parameter columns and the process
                    ' columns, which is where the row code writes it.
                    If ReportFilters(16) = "Y" Then MastList.Columns.Add("Workarea", 150, HorizontalAlignment.Left)
                    ' Stops at Length - 2 so the empty last slot is skipped. With 3 processes the
                    ' array length is 4, the loop runs 0 to 2 and adds exactly 3 columns. With no
                    ' processes it adds none.
                    For RowCnt = 0 To ReportNewArray.Length - 2
                        MastList.Columns.Add(ReportNewArray(RowCnt), 100, HorizontalAlignment.Right)
                    Next

                    ' Trailing columns are added in this order: Adj. Qty, optional Wastage(%),
                    ' Pending. Qty, optional MC and MC Stock, then Type. SelectedSandingItem finds
                    ' Adj. Qty by counting back from the end, so any change to this order must
                    ' also change those offsets.
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(14) = "Y" Then MastList.Columns.Add("Wastage(%)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(17) = "Y" Then
                        MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
                        MastList.Columns.Add("MC Stock", 150, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)

                    ' Called only after every column exists, so it sees the final column set for
                    ' "WorkOrderReport".
                    Call setGridHeader("WorkOrderReport", MastList)


                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True

                    ' This layout shows filters 6 and 8 as given, without reformatting. The layout
                    ' without parameters formats the dates instead.
                    If ReportFilters(4) = "Date-Wise" Then
                        Lbl_Header2.Text = "From Date: " & ReportFilters(6) & " To : " & ReportFilters(8)
                    Else
                        Lbl_Header2.Text = "From Work Order: " & ReportFilters(5) & " To : " & ReportFilters(7)
                    End If


                    ' A scope value outside these five leaves Lbl_Header4 untouched here.
                    If ReportFilters(0) = "ALL" Then
                        Lbl_Header4.Text = "All Items "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
                    ElseIf ReportFilters(0) = "ONE" Then
                        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        Lbl_Header4.Text = "Selected Items"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                    End If
                    ' Shows the unit choice as typed; for example, "Main" gives "Main Unit ".
                    Lbl_Header3.Text = ReportFilters(10) & " Unit "


                    If bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                        VchtypeString = "vchtype not in(12,13,26,27,30,31,32,36)"
                    Else
                        VchtypeString = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                    End If

                    ''intialize the row array variable for first iteration
                    ReDim ColItems(ReportNewArray.Length + 30)
                    RowCnt = 0
                    If ReportFilters(10) = "Main" Then
                        recqty1 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                        q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(10) = "Alternate" Then
                        recqty1 = ",V1.AltQty as qty1,V2.AltQty as recqty1"
                        q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(10) = "Sub" Then
                        recqty1 = ",V1.SubQty as qty1,V2.SubQty as recqty1"
                        q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    End If

                    ' q1 lists fields for the outer SELECT and GROUP BY, and q3 lists the same
                    ' fields with the V1. prefix for the inner SELECT. para1 to para5 are always
                    ' included, so lines that differ in any parameter stay in separate rows.
                    ' mccode and v5 are added only when the MC or Workarea columns will read them.
                    If ReportFilters(17) = "Y" Then
                        If ReportFilters(16) = "Y" Then
                            str1 = ""
                            q1 = "para1,para2,para3,para4,para5,mccode,v5,"
                            q3 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.mccode,V1.v5,"
                        Else
                            str1 = ""
                            q1 = "para1,para2,para3,para4,para5,mccode,"
                            q3 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.mccode,"
                        End If
                    Else
                        If ReportFilters(16) = "Y" Then
                            str1 = ""
                            q1 = "para1,para2,para3,para4,para5,v5,"
                            q3 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.v5,"
                        Else
                            str1 = ""
                            q1 = "para1,para2,para3,para4,para5,"
                            q3 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,"
                        End If
                    End If


                    ' Date-Wise mode compares filters 6 and 8, converted by CDate and formatted by
                    ' GetSQLDate, against duedate when entry 11 is "Due" and against dated
                    ' otherwise. Both bounds are inclusive. CDate throws if either filter is not a
                    ' valid date.
                    If ReportFilters(4) = "Date-Wise" Then
                        ' The goods type in entry 12 becomes a v6 filter: Output Goods 1, Input
                        ' Goods 2, Issued 3 and Received 4. The final Else branch adds no v6 test,
                        ' so every type is reported.
                        If ReportFilters(12) = "Output Goods" Then
                            If ReportFilters(11) = "Due" Then
                                ' Query6cond also holds the method 2 lines to the same date window
                                ' and v6 value. For example, with an order line of 100 and method
                                ' 2 lines of -30 inside the window and -20 after it, only the -30
                                ' counts toward aqty.
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=1 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                                Query6cond2 = Query6cond2 & "  and v6=1 "

                                ' Main lines are those with method 1, rectype 41 and t3 not equal
                                ' to '1', restricted to the same window and v6 value as the
                                ' adjustment subquery.
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 1 "
                                itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & " and V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "  and V2.v6 = 1 "

                                ExcludeValidChkQuery = "   V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            Else
                                Query6cond = " and t.t3<>'1'"
                                Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=1 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1'"
                                Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond2 = Query6cond2 & "   and v6=1 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 1 "
                                itenQry = "  V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "  and V2.v6 = 1 "

                                ExcludeValidChkQuery = "   V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            End If

                        ElseIf ReportFilters(12) = "Input Goods" Then
                            ' Same window rules as for Output Goods, with v6 = 2 in both the main
                            ' line filter and the adjustment subquery.
                            If ReportFilters(11) = "Due" Then
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=2 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                                Query6cond2 = Query6cond2 & "  and v6=2 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                                PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "   and V1.v6 = 2 "
                                itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & " and  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "   and V2.v6 = 2 "

                                ExcludeValidChkQuery = "   V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            Else
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=2 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond2 = Query6cond2 & "   and v6=2 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                                PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 2 "
                                itenQry = " V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                                itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "  and V2.v6 = 2 "

                                ExcludeValidChkQuery = "   V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            End If

                        ElseIf ReportFilters(12) = "Issued" Then
                            ' Same window rules, restricted to v6 = 3 in both filters.
                            If ReportFilters(11) = "Due" Then
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=3 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                                Query6cond2 = Query6cond2 & "  and v6=3 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 3 "
                                itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & " and  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "  and V2.v6 = 3 "

                                ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            Else
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.v6=3 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond2 = Query6cond2 & "  and v6=3 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 3 "
                                itenQry = " V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                                itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "   and V2.v6 = 3 "

                                ExcludeValidChkQuery = "  V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            End If

                        ElseIf ReportFilters(12) = "Received" Then
                            ' Same window rules, restricted to v6 = 4 in both filters.
                            If ReportFilters(11) = "Due" Then
                                Query6cond = " and t.t3<>'1'"
                                Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "   and t.v6=4 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1'"
                                Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                                Query6cond2 = Query6cond2 & "  and v6=4 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 4 "
                                itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & " and  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "   and V2.v6 = 4 "

                                ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            Else
                                Query6cond = " and t.t3<>'1'"
                                Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "   and t.v6=4 and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond2 = Query6cond2 & "   and v6=4 "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                                PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = PdetItmQry & "  and V1.v6 = 4 "
                                itenQry = "  V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = itenQry & "  and V2.v6 = 4 "

                                ExcludeValidChkQuery = "   V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            End If
                        Else
                            ' Only the date window and the t3 test apply here, so lines of every
                            ' v6 value appear and adjustments of any v6 are summed.
                            If ReportFilters(11) = "Due" Then
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "   and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1' "
                                Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                                PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                                itenQry = itenQry & " and  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            Else
                                ' Like the Due case above but on dated.
                                Query6cond = " and t.t3<>'1' "
                                Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                Query6cond = Query6cond & "  and t.refcode=V1.refcode "
                                Query6cond2 = " and t3<>'1'"
                                Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                                PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                                itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                                itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                                ExcludeValidChkQuery = " V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                            End If
                        End If
                    Else
                        ' Work order range mode. Each bound has single quotes doubled, the
                        ' standard SQL literal escape, and is padded on the left to 20 characters.
                        ' Because the comparison is textual, padding keeps shorter numbers sorting
                        ' first: padded "9" begins with 19 spaces and padded "45" with 18, so "9"
                        ' sorts before "45".
                        If ReportFilters(12) = "Output Goods" Then
                            ' In this mode the adjustment subquery has no date or number limit. It
                            ' sums every method 2 line of the same refcode and v6 whose t3 is not
                            ' '1'.
                            Query6cond = " and t.t3<>'1' and t.v6=1 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=1 "
                            ' The work order range applies only to the main lines; their
                            ' adjustments are matched by refcode alone.
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 1 "
                            itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "
                            ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                        ElseIf ReportFilters(12) = "Input Goods" Then
                            ' Input Goods uses v6 = 2 in both the main line filter and the
                            ' adjustment subquery.
                            Query6cond = " and t.t3<>'1' and t.v6=2 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=2 "

                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 2 "

                            itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "
                            ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                        ElseIf ReportFilters(12) = "Issued" Then
                            ' Issued uses v6 = 3 for the main lines and the adjustment subquery.
                            Query6cond = " and t.t3<>'1' and t.v6=3 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=3 "

                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 3 "

                            itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "
                            ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                        ElseIf ReportFilters(12) = "Received" Then
                            ' Received uses v6 = 4 for the main lines and the adjustment subquery.
                            Query6cond = " and t.t3<>'1' and t.v6=4 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=4 "

                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 4 "

                            itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "
                            ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                        Else
                            ' With no goods type, only the t3 test limits the adjustment subquery,
                            ' and main lines of every v6 within the range appear.
                            Query6cond = " and t.t3<>'1'  "
                            Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' "
                            itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                        End If
                    End If

                    ' recqty1 is computed for each main line. It is the sum, in the chosen unit,
                    ' of the method 2 lines with the same refcode that also pass Query6cond, and
                    ' it is Null when none match. qty1 is the main line's own quantity in that
                    ' unit.
                    If ReportFilters(10) = "Main" Then
                        recqtyQueryry = ",V1.MainQty as qty1,(select sum(MainQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                        ' Per group: qty is the sum of qty1, aqty is the sum of recqty1, and pqty
                        ' is qty + aqty when aqty is not Null, otherwise qty alone. With qty 100
                        ' and aqty -30, Adj. Qty shows 30 and Pending. Qty shows 70. With no
                        ' received rows, Adj. Qty is blank and Pending. Qty shows 100. The unit
                        ' name is looked up through field v1, v4 or v8 of the item's master1 row
                        ' of mastertype 6, for Main, Alternate or Sub. All and Both count in the
                        ' main unit and name all three units.
                        CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(10) = "Alternate" Then
                        recqtyQueryry = ",V1.AltQty as qty1,(select sum(AltQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                        CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(10) = "Sub" Then
                        recqtyQueryry = ",V1.SubQty as qty1,(select sum(SubQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                        CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(10) = "All" Or ReportFilters(10) = "Both" Then
                        recqtyQueryry = ",V1.MainQty as qty1,(select sum(MainQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                        CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If

                    itmGrp = New ListViewItem
                    ' The outer query reads the grouped derived table v. It returns the process
                    ' name from v4, the v1 value as wqty, the item name, the quantities from
                    ' CalQty, the q1 fields, the series code and vchtype.
                    q2 = " select dated,vchno,(select name from master1 as m where m.code=v.v4) as process,v6,v1 as wqty,itemcode,(select name from master1 as m where m.code=v.itemcode) as iname" & CalQty & ",vchcode," & q1 & "(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                    q2 = q2 & " from("
                    ' The inner query picks the main lines and attaches recqty1 to each line, so
                    ' the outer Sum(recqty1) adds the adjustments of every line in a group.
                    q2 = q2 & " select   V1.dated, V1.vchno,V1.v1, V1.v4, V1.v6,V1.itemcode," & q3 & "V1.vchcode,V1.vchtype" & recqtyQueryry
                    q2 = q2 & " from vchitemref as V1"
                    q2 = q2 & " where "
                    ' This parenthesis opens the WHERE group; the "))" appended after the series
                    ' filter closes it together with the derived table.
                    q2 = q2 & " (" & PdetItmQry

                    ' The item scope adds an IN filter on V1.itemcode. "ONE" and "GROUP" look up
                    ' codes through MasterName2Code, "CATEGORY" goes through mastercategory, and
                    ' "ALL" adds nothing.
                    If ReportFilters(0) = "ONE" Then
                        q2 = q2 & " and V1.itemcode in (" & ObjMasterService.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                    ElseIf ReportFilters(0) = "ALL" Then
                        q2 = q2 & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        q2 = q2 & " and V1.itemcode in (" & ObjMasterService.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' AppGlobals.TempSelectedItem is inserted as is between the IN
                        ' parentheses, so it must hold a comma-separated list of item codes.
                        q2 = q2 & " and V1.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        q2 = q2 & " and V1.itemcode in (select mastercode from mastercategory where catecode=" & ObjMasterService.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                    End If

                    ' Any series other than "--All Series--" keeps only vouchers whose tran1 row
                    ' carries the series code that MasterSeriesName2Code returns for that name.
                    If ReportFilters(3) = "--All Series--" Then
                        q2 = q2 + ""
                    Else
                        q2 = q2 + "  and V1.vchcode in(select vchcode from tran1 as t where t.seriescode = " & ObjMasterService.MasterSeriesName2Code(ReportFilters(3), 30) & ")  "
                    End If

                    ' Grouping by date, number, process (v4), v6, v1, item, the q1 fields, voucher
                    ' and vchtype gives one grid row per distinct combination. There is no ORDER
                    ' BY, so the database's output order decides which rows are adjacent.
                    q2 = q2 + " )) as v  Group BY dated,vchno,v4,v6,v1,itemcode," & q1 & "vchcode,vchtype   "
                    CountRec1 = 0
                    ' -1 and the large item code act as "no previous row" markers for the first
                    ' pass of the loop.
                    LastVchCode = -1
                    lastItemcode = 999999999999999999
                    Dim rsworkorder As New ADODB.Recordset
                    rsworkorder = ObjExecuteQuery.RunSqlQueryReturn(q2, 1)
                    i1index = 1
                    grp1 = 0
                    Grp2Qty = 0
                    Grp3qty = 0
                    grp1Total = 0
                    Grp2Total = 0
                    Grp3Total = 0
                    ' An empty result adds no rows; the column headers and labels set above
                    ' remain.
                    If rsworkorder.RecordCount > 0 Then

                        While Not rsworkorder.EOF
                            ' Stops at once, without the closing steps at the end of the method.
                            ' Rows added so far stay in the grid and the progress bar stays
                            ' visible. Rows load only while AppGlobals.reportAbort is False, and
                            ' this method sets it True but never False.
                            If AppGlobals.reportAbort = True Then
                                Exit Sub
                            End If
                            ' With 4 rows the bar reads 25, 50, 75 and then 100 on the last row,
                            ' which stays inside the control's default 0 to 100 range.
                            PrgressBar.Value = (i1index / rsworkorder.RecordCount) * 100
                            i1index = i1index + 1

                            ' The balance is taken for the row's item and mccode up to the end
                            ' date in filter 8.
                            If ReportFilters(17) = "Y" Then
                                If ReportFilters(4) = "Date-Wise" Then
                                    StkBalance = ObjMasterService.GetStk_Balance(rsworkorder.Fields("itemcode").Value, rsworkorder.Fields("mccode").Value, ReportFilters(8), 0, 0, 0, False, 0)
                                Else

                                End If
                            End If
                            ' A repeat of the previous item is marked with -850, so the test below
                            ' still sees a different code and fills the row in full. A repeat
                            ' differs from a new item only in that the group variables and buffer
                            ' are not reset first. With item codes 7, 7, 9, the second 7 sets
                            ' -850, and 9 resets and clears before filling.
                            If lastItemcode <> 999999999999999999 And lastItemcode = rsworkorder.Fields("itemcode").Value Then
                                lastItemcode = -850
                            Else
                                ' On a change of item after the first row, the group variables are
                                ' zeroed, the leading cells of the buffer are cleared and a blank
                                ' item is made. That blank item is replaced at the end of this
                                ' pass.
                                If lastItemcode <> 999999999999999999 Then
                                    grp1Total = 0
                                    grp1 = 0
                                    Grp2Qty = 0
                                    Grp3qty = 0
                                    Grp2Total = 0
                                    Grp3Total = 0
                                    For J = 0 To ReportNewArray.Length
                                        ColItems(J) = ""
                                    Next
                                    itmGrp = New ListViewItem(ColItems)
                                End If
                            End If


                            ' Runs for the first row, for a new item, and for a repeat marked -850
                            ' above. Every row is therefore written from the current record.
                            If lastItemcode = 999999999999999999 Or lastItemcode <> rsworkorder.Fields("itemcode").Value Then
                                lastItemcode = rsworkorder.Fields("itemcode").Value
                                ' The Work Order cell shows vchno only when vchcode differs from
                                ' the previous row's. With vchcodes 10, 10, 11 the second row's
                                ' cell is blank and the third shows its number.
                                If LastVchCode <> rsworkorder.Fields("vchcode").Value Then
                                    If Not IsDBNull(rsworkorder.Fields("vchcode").Value) Then
                                        ColItems(0) = Trim(rsworkorder.Fields("vchno").Value)
                                    Else
                                        ColItems(0) = ""
                                    End If
                                Else
                                    ColItems(0) = ""
                                End If
                                ' Remembered after the test, so the next row compares against this
                                ' row's voucher.
                                LastVchCode = rsworkorder.Fields("vchcode").Value
                                ColItems(1) = rsworkorder.Fields("Iname").Value
                                ' Each unit column gets that unit of the item, by its header.
                                ' Parameter cells follow, right after Work Order, Item Detail and
                                ' the units. CountRec1 then points at the next free cell, which
                                ' is Workarea or the first process column.
                                CountRec1 = 2
                                Do While Array.IndexOf({"Unit", "Main Unit", "Alt. Unit", "Sub Unit"}, MastList.Columns(CountRec1).Text) >= 0
                                    ColItems(CountRec1) = rsworkorder.Fields(If(MastList.Columns(CountRec1).Text = "Alt. Unit", "aunit", If(MastList.Columns(CountRec1).Text = "Sub Unit", "sunit", "unit"))).Value & ""
                                    CountRec1 = CountRec1 + 1
                                Loop

                                ' Parameter cells follow the unit cells, in the same count as the
                                ' P1 to P5 headers. Each one shows the name that
                                ' MasterParameterCode2Name returns for the stored para value.
                                If bc.udtInvParameterDet.NumberofParameter = 1 Then
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para1").Value)
                                    CountRec1 = CountRec1 + 1
                                ElseIf bc.udtInvParameterDet.NumberofParameter = 2 Then
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para1").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para2").Value)
                                    CountRec1 = CountRec1 + 1
                                ElseIf bc.udtInvParameterDet.NumberofParameter = 3 Then
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para1").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para2").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para3").Value)
                                    CountRec1 = CountRec1 + 1
                                ElseIf bc.udtInvParameterDet.NumberofParameter = 4 Then
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para1").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para2").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para3").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para4").Value)
                                    CountRec1 = CountRec1 + 1
                                ElseIf bc.udtInvParameterDet.NumberofParameter = 5 Then
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para1").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para2").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para3").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para4").Value)
                                    CountRec1 = CountRec1 + 1
                                    ColItems(CountRec1) = ObjMasterService.MasterParameterCode2Name(rsworkorder.Fields("para5").Value)
                                    CountRec1 = CountRec1 + 1
                                End If

                                ' v5 of 1 shows In-house, 2 shows Out-House, and any other value
                                ' shows Open Area.
                                If ReportFilters(16) = "Y" Then
                                    If rsworkorder.Fields("v5").Value = 1 Then
                                        ColItems(CountRec1) = "In-house"
                                        CountRec1 = CountRec1 + 1
                                    ElseIf rsworkorder.Fields("v5").Value = 2 Then
                                        ColItems(CountRec1) = "Out-House"
                                        CountRec1 = CountRec1 + 1
                                    Else
                                        ColItems(CountRec1) = "Open Area"
                                        CountRec1 = CountRec1 + 1
                                    End If
                                End If
                                ' Scans every column from the first process column to the last.
                                ' Columns whose header is not the row's process, including the
                                ' trailing summary columns, are set to "" here and then filled
                                ' below. Each row therefore carries a quantity only under its own
                                ' process.
                                For PrintCntr1 = CountRec1 To MastList.Columns.Count - 1
                                    If MastList.Columns.Item(PrintCntr1).Text = rsworkorder.Fields("process").Value Then

                                        ' Output Goods (v6 = 1) quantities show as plain numbers.
                                        ' Every other v6 value shows in parentheses. Both show the
                                        ' magnitude, using bc.QtyDecimal whatever unit was chosen.
                                        If rsworkorder.Fields("v6").Value = 1 Then

                                            If rsworkorder.Fields("qty").Value > 0 Then
                                                ColItems(PrintCntr1) = FormatNumber(rsworkorder.Fields("qty").Value, bc.QtyDecimal)
                                                ' A blank footer slot starts at 0 before the first
                                                ' addition, and the running total is rounded to two
                                                ' places after each row.
                                                If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                                Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder.Fields("qty").Value), 2)
                                            Else
                                                ' A negative quantity is shown and totalled as its
                                                ' magnitude; for example, -12.5 appears as 12.5 with
                                                ' the chosen decimals and adds 12.5 to the footer.
                                                ColItems(PrintCntr1) = FormatNumber(rsworkorder.Fields("qty").Value * -1, bc.QtyDecimal)
                                                If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                                Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder.Fields("qty").Value * -1), 2)
                                            End If
                                        Else ''process input goods v6=2 issued mtrl v6=3 rcvd mtrl v6=4
                                            If rsworkorder.Fields("qty").Value > 0 Then
                                                ' The footer adds magnitudes for both kinds, so in
                                                ' one process column an output of 10 and an input of
                                                ' -4 give a total of 14.
                                                ColItems(PrintCntr1) = "(" & FormatNumber(rsworkorder.Fields("qty").Value, bc.QtyDecimal) & ")"
                                                If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                                Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder.Fields("qty").Value), 2)
                                            Else
                                                ColItems(PrintCntr1) = "(" & FormatNumber(rsworkorder.Fields("qty").Value * -1, bc.QtyDecimal) & ")"
                                                If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                                Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder.Fields("qty").Value * -1), 2)
                                            End If
                                        End If

                                    Else
                                        ColItems(PrintCntr1) = ""
                                    End If
                                Next
                                ' Finds Adj. Qty by counting back from the last column: 3
                                ' positions when Wastage and MC are both off, one more for Wastage
                                ' and two more for MC. For example, with Main unit, two
                                ' parameters, three processes and MC on, there are 13 columns and
                                ' Adj. Qty is at 13 - 5 = 8.
                                SelectedSandingItem = 0
                                If ReportFilters(17) = "Y" Then
                                    If ReportFilters(14) = "Y" Then
                                        SelectedSandingItem = MastList.Columns.Count - 6
                                    Else
                                        SelectedSandingItem = MastList.Columns.Count - 5
                                    End If
                                Else
                                    If ReportFilters(14) = "Y" Then
                                        SelectedSandingItem = MastList.Columns.Count - 4
                                    Else
                                        SelectedSandingItem = MastList.Columns.Count - 3
                                    End If
                                End If
                                If Not IsDBNull(rsworkorder.Fields("aqty").Value) Then
                                    ' aqty is shown negated, so an aqty of -30 appears as 30; a
                                    ' Null aqty leaves the cell blank. The quantity decimals used
                                    ' here are those of the chosen unit: bc.AltQtyDecimal,
                                    ' bc.SubUnitDecimal or bc.QtyDecimal.
                                    ColItems(SelectedSandingItem) = FormatNumber(rsworkorder.Fields("aqty").Value * -1, If(ReportFilters(10) = "Alternate", bc.AltQtyDecimal, If(ReportFilters(10) = "Sub", bc.SubUnitDecimal, bc.QtyDecimal)))
                                    SelectedSandingItem = SelectedSandingItem + 1
                                Else
                                    ColItems(SelectedSandingItem) = ""
                                    SelectedSandingItem = SelectedSandingItem + 1
                                End If

                                ' The v1 value of the group, returned as wqty, is shown with
                                ' bc.AltQtyDecimal decimals followed by "%".
                                If ReportFilters(14) = "Y" Then
                                    ColItems(SelectedSandingItem) = FormatNumber(rsworkorder.Fields("wqty").Value, bc.AltQtyDecimal) & "%"
                                    SelectedSandingItem = SelectedSandingItem + 1
                                End If
                                ' Shown with the chosen unit's decimals; it equals qty when no
                                ' adjustment matched.
                                If Not IsDBNull(rsworkorder.Fields("pqty").Value) Then
                                    ColItems(SelectedSandingItem) = FormatNumber(rsworkorder.Fields("pqty").Value, If(ReportFilters(10) = "Alternate", bc.AltQtyDecimal, If(ReportFilters(10) = "Sub", bc.SubUnitDecimal, bc.QtyDecimal)))
                                    SelectedSandingItem = SelectedSandingItem + 1
                                Else
                                    ColItems(SelectedSandingItem) = ""
                                    SelectedSandingItem = SelectedSandingItem + 1
                                End If

                                ' The machine name comes from MasterCode2Name, and the stock from
                                ' the StkBalance fetched above for this row.
                                If ReportFilters(17) = "Y" Then
                                    ColItems(SelectedSandingItem) = ObjMasterService.MasterCode2Name(rsworkorder.Fields("mccode").Value)
                                    SelectedSandingItem = SelectedSandingItem + 1
                                    ColItems(SelectedSandingItem) = FormatDecimal(StkBalance.StkBalance, 2)
                                    SelectedSandingItem = SelectedSandingItem + 1
                                End If
                                ' Only v6 = 1 is labelled Output Goods; Issued and Received rows
                                ' are labelled Input Goods as well.
                                If rsworkorder.Fields("v6").Value = 1 Then
                                    ColItems(SelectedSandingItem) = "Output Goods"
                                    SelectedSandingItem = SelectedSandingItem + 1
                                Else
                                    ColItems(SelectedSandingItem) = "Input Goods"
                                    SelectedSandingItem = SelectedSandingItem + 1
                                End If

                            End If
                            If lastItemcode <> rsworkorder.Fields("itemcode").Value Then
                                For J = 0 To ReportNewArray.Length
                                    ColItems(J) = ""
                                Next
                                MastList.Items.Add(itmGrp)
                            End If
                            ' The item takes the buffer's current texts. The buffer can then be
                            ' rewritten for the next row without changing rows already added.
                            itmGrp = New ListViewItem(ColItems)

                            ' Green marks Output Goods rows and red all others, matching the Type
                            ' cell.
                            If rsworkorder.Fields("v6").Value = 1 Then
                                itmGrp.ForeColor = Color.Green
                                ' Splitting the Tag on ';' gives these fields by index. 0 is the
                                ' marker, 1 the item name and 2 vchno. 3 to 10 are filters 4 to
                                ' 11, 11 is the row's type label in place of filter 12, 12 and 13
                                ' are filters 13 and 14, and 14 is the process name. A ';' inside
                                ' any value shifts the fields after it.
                                itmGrp.Tag = "WorkOrderReportdet;" & rsworkorder.Fields("Iname").Value & ";" & rsworkorder.Fields("vchno").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "Output Goods" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & rsworkorder.Fields("process").Value & ";"
                            Else
                                itmGrp.ForeColor = Color.Red
                                itmGrp.Tag = "WorkOrderReportdet;" & rsworkorder.Fields("Iname").Value & ";" & rsworkorder.Fields("vchno").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "Input Goods" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & rsworkorder.Fields("process").Value & ";"
                            End If
                            ' Each result row adds one grid row, so the grid has as many rows as
                            ' the grouped query returned.
                            MastList.Items.Add(itmGrp)
                            rsworkorder.MoveNext()
                        End While
                        ' Clears the leading cells of the buffer after the last row of this pass.
                        For J = 0 To ReportNewArray.Length
                            ColItems(J) = ""
                        Next

                    End If
                    ' Advances to the next parameterconfig row; the outer loop repeats only if
                    ' another exists.
                    rsTotalReading.MoveNext()

                End While

            Else
                ''heading For Master Data (Process Name)
                SurroundingSql = " select code,name as process from master1 where mastertype = 206 order by name,code"
                ' Same process list as in the parameter layout, read again, so process columns
                ' come in the same name order.
                rsSurround = New ADODB.Recordset
                rsSurround = ObjExecuteQuery.RunSqlQueryReturn(SurroundingSql, 1)
                I = 0
                J = 0
                SurroundingCnt = rsSurround.RecordCount
                ' The bound is the record count, giving one spare empty slot at the end. That slot
                ' is skipped when columns are added.
                ReDim SurroundingArray(SurroundingCnt)
                ReDim c_Itemnew(rsSurround.RecordCount)
                Dim renameItem As Integer = 0
                If rsSurround.RecordCount > 0 Then

                    For J = 0 To rsSurround.RecordCount - 1
                        SurroundingArray(I) = (rsSurround.Fields("process").Value)
                        I = I + 1
                        rsSurround.MoveNext()
                    Next
                End If

                Call ClearHeadingAndFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                ' Same column order as the parameter layout, without the P1 to P5 columns. Unit
                ' cells again start at index 2.
                MastList.Columns.Add("Work Order", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)

                If ReportFilters(10) = "All" Then
                    MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters(10) = "Both" Then
                    If bc.AltUnit = True Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    End If
                    If bc.SubUnit = True Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    End If
                Else
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                End If

                If ReportFilters(16) = "Y" Then MastList.Columns.Add("Workarea", 150, HorizontalAlignment.Left)
                ' With 4 processes the array has 5 slots and the loop adds columns 0 to 3.
                For ColCnt = 0 To SurroundingArray.Length - 2
                    MastList.Columns.Add(SurroundingArray(ColCnt), 100, HorizontalAlignment.Right)
                Next
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(14) = "Y" Then MastList.Columns.Add("Wastage(%)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then
                    MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("MC Stock", 150, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)

                ' Runs after the full column set exists, as in the parameter layout.
                Call setGridHeader("WorkOrderReport", MastList)


                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' In Date-Wise mode, when the company date type equals CompanyDateTypeAD, both
                ' bounds go through GetIndianDate. Otherwise they are converted with CDate and
                ' shown as two-digit day, two-digit month and four-digit year separated by dashes.
                If ReportFilters(4) = "Date-Wise" Then
                    If AppGlobals.Comp_CompanyDateType = ctCDTCommercial Then
                        Lbl_Header2.Text = "From : " & GetIndianDate(ReportFilters(6)) & " To : " & GetIndianDate(ReportFilters(8))
                    Else
                        Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
                    End If
                Else
                    ' Work order bounds are shown as entered, without the padding used in the
                    ' query.
                    Lbl_Header2.Text = "From Work Order: " & ReportFilters(5) & " To : " & ReportFilters(7)
                End If


                ' Same item scope labels as in the parameter layout; other values leave the label
                ' unchanged.
                If ReportFilters(0) = "ALL" Then
                    Lbl_Header4.Text = "All Items "
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "ONE" Then
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header4.Text = "Selected Items"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                End If
                ' The unit choice in entry 10 followed by " Unit ".
                Lbl_Header3.Text = ReportFilters(10) & " Unit "


                If bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    VchtypeString = "vchtype not in(12,13,26,27,30,31,32,36)"
                Else
                    VchtypeString = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                End If

                ''intialize the row array variable for first iteration
                ReDim ColItems1(SurroundingArray.Length + 30)
                ' The row buffer upper bound is the process slot count plus 30. The widest fixed
                ' set here is 13 columns, since there are no parameters, so every column has a
                ' cell.
                RowCnt = 0

                If ReportFilters(10) = "Main" Then
                    recqty1 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                    q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(10) = "Alternate" Then
                    recqty1 = ",V1.AltQty as qty1,V2.AltQty as recqty1"
                    q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(10) = "Sub" Then
                    recqty1 = ",V1.SubQty as qty1,V2.SubQty as recqty1"
                    q2 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                End If


                ' The same choice as in the parameter layout, but without para1 to para5. When
                ' neither MC nor Workarea is asked for, q1 and q3 are empty and rows group only by
                ' the base fields.
                If ReportFilters(17) = "Y" Then
                    If ReportFilters(16) = "Y" Then
                        str1 = ""
                        q1 = "mccode,v5,"
                        q3 = "V1.mccode,V1.v5,"
                    Else
                        str1 = ""
                        q1 = "mccode,"
                        q3 = "V1.mccode,"
                    End If
                Else
                    If ReportFilters(16) = "Y" Then
                        str1 = ""
                        q1 = "v5,"
                        q3 = "V1.v5,"
                    Else
                        str1 = ""
                        q1 = ""
                        q3 = ""
                    End If
                End If


                ' Date-Wise filters are built the same way as in the parameter layout. Entry 11
                ' picks duedate or dated, entry 12 picks the v6 value, and filters 6 and 8 are the
                ' inclusive bounds.
                If ReportFilters(4) = "Date-Wise" Then
                    If ReportFilters(12) = "Output Goods" Then
                        If ReportFilters(11) = "Due" Then
                            ' Output Goods: main lines and adjustments are limited to v6 = 1 and
                            ' the chosen date window.
                            Query6cond = " and t.t3<>'1'"
                            Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "  and t.v6=1 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                            Query6cond2 = Query6cond2 & " and v6=1 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & "  and V1.v6 = 1 "
                            itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 1 "

                            ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        Else
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "  and t.v6=1 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond2 = Query6cond2 & "   and v6=1 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & " and V1.v6 = 1 "
                            itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 1 "

                            ExcludeValidChkQuery = "  V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        End If


                    ElseIf ReportFilters(12) = "Input Goods" Then
                        ' Input Goods: both filters use v6 = 2 within the window.
                        If ReportFilters(11) = "Due" Then
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & " and t.v6=2 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                            Query6cond2 = Query6cond2 & " and v6=2 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & " and V1.v6 = 2 "
                            itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                            itenQry = itenQry & " and  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 2 "

                            ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        Else
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "   and t.v6=2 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond2 = Query6cond2 & "   and v6=2 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & "  and V1.v6 = 2 "
                            itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 2 "

                            ExcludeValidChkQuery = "  V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        End If

                    ElseIf ReportFilters(12) = "Issued" Then
                        ' Issued: both filters use v6 = 3 within the window.
                        If ReportFilters(11) = "Due" Then
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "  and t.v6=3 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1'"
                            Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                            Query6cond2 = Query6cond2 & "   and v6=3 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & " and V1.v6 = 3 "
                            itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & " and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                            itenQry = itenQry & " and V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & " and V2.v6 = 3 "

                            ExcludeValidChkQuery = "   V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        Else
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & " and t.v6=3 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1'"
                            Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond2 = Query6cond2 & "   and v6=3 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & "   and V1.v6 = 3 "
                            itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & " and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 3 "

                            ExcludeValidChkQuery = "  V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        End If
                    ElseIf ReportFilters(12) = "Received" Then
                        ' Received: both filters use v6 = 4 within the window.
                        If ReportFilters(11) = "Due" Then
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & " and t.v6=4 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1'"
                            Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                            Query6cond2 = Query6cond2 & "   and v6=4 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & "  and V1.v6 = 4 "
                            itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & " and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1'  "
                            itenQry = itenQry & " and V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & " and V2.v6 = 4 "

                            ExcludeValidChkQuery = "  V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        Else
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "  and t.v6=4 and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond2 = Query6cond2 & "  and v6=4 "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = PdetItmQry & "  and V1.v6 = 4 "
                            itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = itenQry & "  and V2.v6 = 4 "

                            ExcludeValidChkQuery = "   V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        End If
                    Else
                        ' No goods type: only the window and the t3 test apply, so every v6 value
                        ' is reported.
                        If ReportFilters(11) = "Due" Then
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & "  and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & "  "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            PdetItmQry = PdetItmQry & "  and V1.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = "  V2.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & " and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & " and V2.duedate>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "

                            ExcludeValidChkQuery = " V.duedate>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.duedate<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        Else
                            Query6cond = " and t.t3<>'1' "
                            Query6cond = Query6cond & "  and t.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and t.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            Query6cond = Query6cond & " and t.refcode=V1.refcode "
                            Query6cond2 = " and t3<>'1' "
                            Query6cond2 = Query6cond2 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            PdetItmQry = PdetItmQry & "  and V1.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and V1.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            itenQry = "   V2.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " "
                            itenQry = itenQry & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                            itenQry = itenQry & "  and V2.dated>=" & GetSQLDate(CDate(ReportFilters(8)), 0, False) & " "
                            ExcludeValidChkQuery = "   V.dated>=" & GetSQLDate(CDate(ReportFilters(6)), 0, False) & " and v.dated<=" & GetSQLDate(CDate(ReportFilters(8)), 0, False)
                        End If
                    End If
                Else
                    ' Work order range mode: bounds are quote-escaped and padded to 20 characters
                    ' as in the parameter layout, and adjustments are matched by refcode and v6
                    ' only.
                    If ReportFilters(12) = "Output Goods" Then
                        Query6cond = " and t.t3<>'1' and t.v6=1 and t.refcode=V1.refcode "
                        Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=1 "
                        PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 1 "
                        itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "

                        ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                    ElseIf ReportFilters(12) = "Input Goods" Then
                        ' Input Goods keeps main lines with v6 = 2 in the padded range and sums
                        ' their v6 = 2 adjustments.
                        Query6cond = " and t.t3<>'1' and t.v6=2 and t.refcode=V1.refcode "
                        Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=2 "
                        PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 2 "
                        itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                        ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                    ElseIf ReportFilters(12) = "Issued" Then
                        ' Issued keeps main lines with v6 = 3 and sums v6 = 3 adjustments.
                        Query6cond = " and t.t3<>'1' and t.v6=3 and t.refcode=V1.refcode "
                        Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=3 "
                        PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 3 "
                        itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                        ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                    ElseIf ReportFilters(12) = "Received" Then
                        ' Received keeps main lines with v6 = 4 and sums v6 = 4 adjustments.
                        Query6cond = " and t.t3<>'1' and t.v6=4 and t.refcode=V1.refcode "
                        Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  and v6=4 "
                        PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' and V1.v6 = 4 "
                        itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "

                        ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                    Else

                        ' No goods type: main lines of any v6 in the range, with adjustments
                        ' limited only by t3.
                        Query6cond = " and t.t3<>'1'  "
                        Query6cond2 = " and t3<>'1' and vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'  "
                        PdetItmQry = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' and V1.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and V1.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "' "
                        itenQry = " V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "

                        ExcludeValidChkQuery = " v.vchno>='" & Trim(Replace(ReportFilters(5), "'", "''")).PadLeft(20, " "c) & "' and v.vchno<='" & Trim(Replace(ReportFilters(7), "'", "''")).PadLeft(20, " "c) & "'"
                    End If
                End If

                ' Same unit handling as in the parameter layout. Main, Alternate and Sub read
                ' their own quantity field and unit name, while All and Both count in the main
                ' unit and return all three unit names.
                If ReportFilters(10) = "Main" Then
                    recqtyQueryry = ",V1.MainQty as qty1,(select sum(MainQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                    CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(10) = "Alternate" Then
                    recqtyQueryry = ",V1.AltQty as qty1,(select sum(AltQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                    CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(10) = "Sub" Then
                    recqtyQueryry = ",V1.SubQty as qty1,(select sum(SubQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                    CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(10) = "All" Or ReportFilters(10) = "Both" Then
                    recqtyQueryry = ",V1.MainQty as qty1,(select sum(MainQty) from vchitemref as t where t.refcode=V1.refcode and t.method=2" & Query6cond & ") as recqty1"
                    CalQty = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(Sum(qty1)+Sum(recqty1)),Sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If

                itmGrp = New ListViewItem
                ' Same outer select as in the parameter layout; q1 now holds at most mccode and
                ' v5.
                q2 = " select dated,vchno,(select name from master1 as m where m.code=v.v4) as process,v6,v1 as wqty,itemcode,(select name from master1 as m where m.code=v.itemcode) as iname" & CalQty & ",vchcode," & q1 & "(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                q2 = q2 & " from("
                q2 = q2 & " select   V1.dated, V1.vchno,V1.v1, V1.v4,V1.v6,V1.itemcode," & q3 & "V1.vchcode,V1.vchtype" & recqtyQueryry
                q2 = q2 & " from vchitemref as V1"
                q2 = q2 & " where "
                ' Opens the WHERE group, which is closed by the single ")" appended after the
                ' series filter.
                q2 = q2 & " (" & PdetItmQry

                ' The item scope works as in the parameter layout, narrowing V1.itemcode by one
                ' item, a group, a selected list or a category.
                If ReportFilters(0) = "ONE" Then
                    q2 = q2 & " and V1.itemcode in (" & ObjMasterService.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                ElseIf ReportFilters(0) = "ALL" Then
                    q2 = q2 & " "
                ElseIf ReportFilters(0) = "GROUP" Then
                    q2 = q2 & "  and V1.itemcode in (" & ObjMasterService.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    q2 = q2 + "  and V1.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    q2 = q2 + "  and V1.itemcode in (select mastercode from mastercategory where catecode=" & ObjMasterService.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                End If

                ' The series filter works as in the parameter layout.
                If ReportFilters(3) = "--All Series--" Then
                    q2 = q2 + ""
                Else
                    q2 = q2 + " and V1.vchcode in(select vchcode from tran1 as t where t.seriescode = " & ObjMasterService.MasterSeriesName2Code(ReportFilters(3), 30) & " )  "
                End If
                ' Here the WHERE group is closed on its own, and the next line closes the derived
                ' table. The result matches the "))" the parameter layout appends in one piece.
                q2 = q2 + ")"
                ' The group key is the same as in the parameter layout, minus the parameter
                ' fields.
                q2 = q2 + " ) as v  Group BY dated,vchno,v4,v6,v1,itemcode," & q1 & "vchcode,vchtype   "
                CountRec1 = 0
                ' Markers for "no previous row", as in the parameter layout.
                LastVchCode = -1
                lastItemcode = 999999999999999999
                rsworkorder_MonthWise = New ADODB.Recordset
                rsworkorder_MonthWise = ObjExecuteQuery.RunSqlQueryReturn(q2, 1)
                i1index = 1
                grp1 = 0
                Grp2Qty = 0
                Grp3qty = 0
                grp1Total = 0
                Grp2Total = 0
                Grp3Total = 0
                ' No rows means no grid rows, but the columns and labels remain.
                If rsworkorder_MonthWise.RecordCount > 0 Then

                    While Not rsworkorder_MonthWise.EOF
                        ' As in the parameter layout, an abort leaves the rows added so far and
                        ' skips the closing steps.
                        If AppGlobals.reportAbort = True Then
                            Exit Sub
                        End If
                        ' The percentage is the row position over the row count, so the last row
                        ' sets 100.
                        PrgressBar.Value = (i1index / rsworkorder_MonthWise.RecordCount) * 100
                        i1index = i1index + 1

                        ' Stock is fetched only in Date-Wise mode, up to the end date in filter 8.
                        If ReportFilters(17) = "Y" Then
                            If ReportFilters(4) = "Date-Wise" Then
                                StkBalance = ObjMasterService.GetStk_Balance(rsworkorder_MonthWise.Fields("itemcode").Value, rsworkorder_MonthWise.Fields("mccode").Value, ReportFilters(8), 0, 0, 0, False, 0)
                            Else

                            End If
                        End If



                        ' The -850 mark makes a repeated item's row fill in full, as in the
                        ' parameter layout. Only a change of item resets the group variables and
                        ' the buffer.
                        If lastItemcode <> 999999999999999999 And lastItemcode = rsworkorder_MonthWise.Fields("itemcode").Value Then
                            lastItemcode = -850
                        Else
                            If lastItemcode <> 999999999999999999 Then
                                grp1Total = 0
                                grp1 = 0
                                Grp2Qty = 0
                                Grp3qty = 0
                                Grp2Total = 0
                                Grp3Total = 0

                                For J = 0 To SurroundingArray.Length
                                    ColItems1(J) = ""
                                Next
                                itmGrp = New ListViewItem(ColItems1)
                            End If

                        End If

                        ' Runs for the first row, a new item and a marked repeat, so each row is
                        ' written from its own record.
                        If lastItemcode = 999999999999999999 Or lastItemcode <> rsworkorder_MonthWise.Fields("itemcode").Value Then
                            lastItemcode = rsworkorder_MonthWise.Fields("itemcode").Value
                            ' The Work Order cell is blank when the voucher matches the previous
                            ' row's.
                            If LastVchCode <> rsworkorder_MonthWise.Fields("vchcode").Value Then
                                If Not IsDBNull(rsworkorder_MonthWise.Fields("vchcode").Value) Then
                                    ColItems1(0) = Trim(rsworkorder_MonthWise.Fields("vchno").Value)
                                Else
                                    ColItems1(0) = ""
                                End If
                            Else
                                ColItems1(0) = ""
                            End If
                            LastVchCode = rsworkorder_MonthWise.Fields("vchcode").Value
                            ColItems1(1) = rsworkorder_MonthWise.Fields("Iname").Value
                            ' The unit cells start right after Work Order and Item Detail, at
                            ' index 2.
                            CountRec1 = 2
                            Do While Array.IndexOf({"Unit", "Main Unit", "Alt. Unit", "Sub Unit"}, MastList.Columns(CountRec1).Text) >= 0
                                ColItems1(CountRec1) = rsworkorder_MonthWise.Fields(If(MastList.Columns(CountRec1).Text = "Alt. Unit", "aunit", If(MastList.Columns(CountRec1).Text = "Sub Unit", "sunit", "unit"))).Value & ""
                                CountRec1 = CountRec1 + 1
                            Loop
                            ' Without parameter columns the Workarea cell follows the unit
                            ' columns and the process cells follow it.
                            If ReportFilters(16) = "Y" Then
                                If rsworkorder_MonthWise.Fields("v5").Value = 1 Then
                                    ColItems1(CountRec1) = "In-house"
                                ElseIf rsworkorder_MonthWise.Fields("v5").Value = 2 Then
                                    ColItems1(CountRec1) = "Out-House"
                                Else
                                    ColItems1(CountRec1) = "Open Area"
                                End If
                                CountRec1 = CountRec1 + 1
                            End If

                            ' Every column from the first cell after the units or Workarea through
                            ' the last one is set, either to the row's quantity under its own
                            ' process or to "".
                            For PrintCntr1 = CountRec1 To MastList.Columns.Count - 1


                                If MastList.Columns.Item(PrintCntr1).Text = rsworkorder_MonthWise.Fields("process").Value Then

                                    ' v6 = 1 shows a plain magnitude, and other values show it in
                                    ' parentheses, both using bc.QtyDecimal.
                                    If rsworkorder_MonthWise.Fields("v6").Value = 1 Then

                                        If rsworkorder_MonthWise.Fields("qty").Value > 0 Then
                                            ColItems1(PrintCntr1) = FormatNumber(rsworkorder_MonthWise.Fields("qty").Value, bc.QtyDecimal)
                                            ' The footer slot for this column starts at 0 when
                                            ' blank and accumulates magnitudes, rounded to two
                                            ' places.
                                            If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                            Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder_MonthWise.Fields("qty").Value), 2)
                                        Else
                                            ColItems1(PrintCntr1) = FormatNumber(rsworkorder_MonthWise.Fields("qty").Value * -1, bc.QtyDecimal)
                                            If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                            Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder_MonthWise.Fields("qty").Value * -1), 2)
                                        End If
                                    Else ''process input goods v6=2 issued mtrl v6=3 rcvd mtrl v6=4
                                        If rsworkorder_MonthWise.Fields("qty").Value > 0 Then
                                            ColItems1(PrintCntr1) = "(" & FormatNumber(rsworkorder_MonthWise.Fields("qty").Value, bc.QtyDecimal) & ")"
                                            If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                            Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder_MonthWise.Fields("qty").Value), 2)
                                        Else
                                            ColItems1(PrintCntr1) = "(" & FormatNumber(rsworkorder_MonthWise.Fields("qty").Value * -1, bc.QtyDecimal) & ")"
                                            If (Trim(Throw_Total_Footer(PrintCntr1)) = "") Then Throw_Total_Footer(PrintCntr1) = 0
                                            Throw_Total_Footer(PrintCntr1) = FormatDecimal(CDbl(Throw_Total_Footer(PrintCntr1)) + CDbl(rsworkorder_MonthWise.Fields("qty").Value * -1), 2)
                                        End If
                                    End If


                                Else
                                    ColItems1(PrintCntr1) = ""
                                End If
                            Next


                            ' Adj. Qty is found by counting back from the last column with the
                            ' same offsets as the parameter layout. With no MC or Wastage and 9
                            ' columns it is at 9 - 3 = 6.
                            SelectedSandingItem = 0
                            If ReportFilters(17) = "Y" Then
                                If ReportFilters(14) = "Y" Then
                                    SelectedSandingItem = MastList.Columns.Count - 6
                                Else
                                    SelectedSandingItem = MastList.Columns.Count - 5
                                End If
                            Else
                                If ReportFilters(14) = "Y" Then
                                    SelectedSandingItem = MastList.Columns.Count - 4
                                Else
                                    SelectedSandingItem = MastList.Columns.Count - 3
                                End If
                            End If
                            ' A Null aqty leaves Adj. Qty blank. Otherwise it is shown negated,
                            ' with the chosen unit's decimals.
                            If Not IsDBNull(rsworkorder_MonthWise.Fields("aqty").Value) Then
                                ColItems1(SelectedSandingItem) = FormatNumber(rsworkorder_MonthWise.Fields("aqty").Value * -1, If(ReportFilters(10) = "Alternate", bc.AltQtyDecimal, If(ReportFilters(10) = "Sub", bc.SubUnitDecimal, bc.QtyDecimal)))
                                SelectedSandingItem = SelectedSandingItem + 1
                            Else
                                ColItems1(SelectedSandingItem) = ""
                                SelectedSandingItem = SelectedSandingItem + 1
                            End If

                            ' The wastage cell shows wqty with bc.AltQtyDecimal decimals and a "%"
                            ' sign.
                            If ReportFilters(14) = "Y" Then
                                ColItems1(SelectedSandingItem) = FormatNumber(rsworkorder_MonthWise.Fields("wqty").Value, bc.AltQtyDecimal) & "%"
                                SelectedSandingItem = SelectedSandingItem + 1
                            End If
                            ' Pending uses the chosen unit's decimals; it equals qty when no
                            ' adjustment matched.
                            If Not IsDBNull(rsworkorder_MonthWise.Fields("pqty").Value) Then
                                ColItems1(SelectedSandingItem) = FormatNumber(rsworkorder_MonthWise.Fields("pqty").Value, If(ReportFilters(10) = "Alternate", bc.AltQtyDecimal, If(ReportFilters(10) = "Sub", bc.SubUnitDecimal, bc.QtyDecimal)))
                                SelectedSandingItem = SelectedSandingItem + 1
                            Else
                                ColItems1(SelectedSandingItem) = ""
                                SelectedSandingItem = SelectedSandingItem + 1
                            End If

                            ' The MC name and the stock balance fetched for this row fill the two
                            ' MC columns.
                            If ReportFilters(17) = "Y" Then
                                ColItems1(SelectedSandingItem) = ObjMasterService.MasterCode2Name(rsworkorder_MonthWise.Fields("mccode").Value)
                                SelectedSandingItem = SelectedSandingItem + 1
                                ColItems1(SelectedSandingItem) = FormatDecimal(StkBalance.StkBalance, 2)
                                SelectedSandingItem = SelectedSandingItem + 1
                            End If
                            ' Only v6 = 1 is Output Goods; every other value is labelled Input
                            ' Goods.
                            If rsworkorder_MonthWise.Fields("v6").Value = 1 Then
                                ColItems1(SelectedSandingItem) = "Output Goods"
                                SelectedSandingItem = SelectedSandingItem + 1
                            Else
                                ColItems1(SelectedSandingItem) = "Input Goods"
                                SelectedSandingItem = SelectedSandingItem + 1
                            End If

                        End If

                        If lastItemcode <> rsworkorder_MonthWise.Fields("itemcode").Value Then
                            For J = 0 To SurroundingArray.Length
                                ColItems1(J) = ""
                            Next
                            MastList.Items.Add(itmGrp)

                        End If
                        ' A new grid row is built from the buffer's current texts, so later
                        ' rewrites of ColItems1 do not affect it.
                        itmGrp = New ListViewItem(ColItems1)

                        ' Colour and Tag follow the same rules as the parameter layout: green for
                        ' Output Goods, red for the rest.
                        If rsworkorder_MonthWise.Fields("v6").Value = 1 Then
                            itmGrp.ForeColor = Color.Green
                            ' The Tag fields are in the same order as in the parameter layout,
                            ' with the type label in place of filter 12 and the process name last.
                            itmGrp.Tag = "WorkOrderReportdet;" & rsworkorder_MonthWise.Fields("Iname").Value & ";" & rsworkorder_MonthWise.Fields("vchno").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "Output Goods" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & rsworkorder_MonthWise.Fields("process").Value & ";"
                        Else
                            itmGrp.ForeColor = Color.Red
                            itmGrp.Tag = "WorkOrderReportdet;" & rsworkorder_MonthWise.Fields("Iname").Value & ";" & rsworkorder_MonthWise.Fields("vchno").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "Input Goods" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & rsworkorder_MonthWise.Fields("process").Value & ";"
                        End If
                        ' One grid row is added per result row.
                        MastList.Items.Add(itmGrp)
                        rsworkorder_MonthWise.MoveNext()
                    End While
                    ' Clears the leading cells of the buffer after the last row.
                    For J = 0 To SurroundingArray.Length
                        ColItems1(J) = ""
                    Next

                End If
            End If
            ' A load that was not aborted ends here with the same four steps as the stop branch.
            ' AppGlobals.reportAbort is left True, so a later load stops at its first row unless
            ' the caller clears it.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()


        End If
    End Sub

End Class
