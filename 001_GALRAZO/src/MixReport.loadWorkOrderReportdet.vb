' Builds the detailed work-order report in a ListView. It clears the list, lays out the columns
' and turns the positional ReportFilters entries into SQL filter fragments. It then runs one
' grouped query over vchitemref and adds one row per result, showing ordered, adjusted, pending
' and optional wastage quantities. When ReportFilters(11) is "Y", it first reads parameterconfig
' rows and adds up to five parameter columns whose captions come from those rows; otherwise it
' runs the same steps with no parameter columns. Column totals accumulate in the caller's
' Throw_Total_Footer at each column's index, and ReportReload plus the AppGlobals flags coordinate
' reruns and cancellation.
Imports System.Management
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 item name, 1 work order number, 2 "Date-Wise" or range
    ''' mode, 3 and 5 work order bounds, 4 and 6 date bounds, 7 column read for the item-name
    ''' subquery, 8 "Main"/"Alternate"/"Sub" quantity kind, 9 "Due" for due-date filtering, 10 goods
    ''' type, 11 parameter mode, 12 wastage column flag, 13 process name. Index 13 is the highest
    ''' read, so the list needs at least 14 entries. Throw_Total_Footer is indexed by list column,
    ''' so it needs a slot for every column the report adds.
    ''' </summary>
    Public Sub loadWorkOrderReportdet(ByRef LableHading As Label, _
                                                      ByRef PrgressBar As ProgressBar, _
                                                      ByRef MastList As ListView, _
                                                      ByRef ReportFilters As ArrayList, _
                                                      ByRef Throw_Total_Footer() As String, _
                                                      ByRef Lbl_Header2 As Label, _
                                                      ByRef Lbl_Header3 As Label, _
                                                      ByRef Lbl_Header4 As Label, _
                                                      ByRef Lbl_Header5 As Label, _
                                                      ByRef Lbl_Footer1 As Label, _
                                                      ByRef Lbl_Footer2 As Label, _
                                                      ByRef Lbl_Footer3 As Label, _
                                                      ByRef Lbl_Footer4 As Label, _
                                                      ByRef SelectedMaster() As String, _
                                                      ByRef RefreshReport As CheckBox, _
                                                      ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between FormatCompanyDate and a
        ' fixed dd-MM-yyyy layout, both for the header range and for each row's date cell.
        Const DbDatePattern As String = CompanyDateTypeAD
        ' Counts rows for the progress bar, starting at 1 so the first row already shows a
        ' non-zero fraction.
        Dim bki As Long

        Dim cnt As Integer
        Dim Sqlstring As String
        Dim recset As New ADODB.Recordset
        Dim itmcnt As Integer
        Dim GenJournalFilterQuery As String
        ' Declared with upper bound 20, so it holds 21 cells. One array is reused for every row,
        ' which is why each row begins by blanking it.
        Dim ItemDetails(20) As String
        Dim ColCnt As Integer
        Dim mainqty As Double
        Dim Sqlqry1, Sqlqry2, FilterQuery, FilterQuery1 As String
        Dim parameters As String
        Dim LvItm As ListViewItem
        Dim OpeningString1 As String
        Dim ByWorkOrder As Integer
        Dim SubColCnt As Integer
        Dim Reportitemcode As Long
        ' Only used as the starting value of Reportitemcode before any row is read; each row then
        ' overwrites it with its itemcode.
        Const FinOjbect As Long = 999999999999999999
        Dim Reportrefcode As Long
        Dim rst As ADODB.Recordset
        Dim ClliengVal, RateVal, AmtVal, OpeningVal, OpeningRate, OpeningAmt, alternateqty As Double
        ' Second half of a rerun handshake: the first call sets the ByRef ReportReload to True
        ' below. A later call made while RefreshReport is ticked and ReportReload is still True
        ' does no work. It raises the abort flags, hides the progress bar and jumps straight to
        ' the shared cleanup.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If
        ' Written back to the caller through ByRef, so the guard above can recognise the next call
        ' as a reload.
        ReportReload = True

        LableHading.Text = "Work Order Report with Details"
        ' Items and columns are both cleared, so each run rebuilds the grid from nothing rather
        ' than appending to an earlier result.
        MastList.Items.Clear()

        MastList.Columns.Clear()
        MastList.Refresh()
        ' Receives the header and footer labels and the totals array before any row adds to the
        ' totals. Header2 to Header4 are overwritten further down with filter-specific text.
        FillHeadingandFooter(Lbl_Header2, _
                                            Lbl_Header3, _
                                            Lbl_Header4, _
                                            Lbl_Header5, _
                                            Lbl_Footer1, _
                                            Lbl_Footer2, _
                                            Lbl_Footer3, _
                                            Lbl_Footer4, _
                                            Throw_Total_Footer)

        FillHeadingandFooter(Lbl_Header2, _
                            Lbl_Header3, _
                            Lbl_Header4, _
                            Lbl_Header5, _
                            Lbl_Footer1, _
                            Lbl_Footer2, _
                            Lbl_Footer3, _
                            Lbl_Footer4, _
                            Throw_Total_Footer)
        ' Parameter mode. The column layout, the selected fields and the GROUP BY all gain the
        ' para1..para5 fields, and the whole report is built inside a loop over parameterconfig
        ' rows.
        If ReportFilters(11) = "Y" Then
            ' itemgrpcode -1 is the row set whose p1..p5 values become the P1..P5 column captions.
            Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
            recset = New ADODB.Recordset
            recset = QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
            ' Runs the full column setup, query and row fill once per parameterconfig row. With no
            ' rows returned, the body never runs and the list is left with no columns or items.
            Do While recset.EOF = False
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                ' The configured parameter count, not the query, decides how many P columns
                ' appear. For example, a count of 3 adds P1 to P3 captioned from p1 to p3, and any
                ' count outside 1 to 5 adds none. The row fill below must add the same number of
                ' cells or the quantity cells shift under the wrong headers.
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    MastList.Columns.Add("P1(" & recset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                    MastList.Columns.Add("P1(" & recset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & recset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                    MastList.Columns.Add("P1(" & recset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & recset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & recset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                    MastList.Columns.Add("P1(" & recset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & recset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & recset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & recset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                    MastList.Columns.Add("P1(" & recset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & recset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & recset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & recset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & recset.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' The three quantity columns always follow the fixed and parameter columns, in the
                ' same order that the row loop writes qty, aqty and pqty.
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
                ' The optional wastage column is added only under the same ReportFilters(12) test
                ' that later decides whether a wastage cell is written.
                If ReportFilters(12) = "Y" Then
                    MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
                End If
                ' Called after every column has been added, so it is handed the finished column
                ' set under the "WorkOrderReportdet" key.
                FillColInDB("WorkOrderReportdet", MastList)
                ' Details view is what makes the added columns and per-row subitems visible; grid
                ' lines and full-row selection only affect appearance and clicking.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' The header shows either the date range (indexes 4 and 6) or the work order
                ' number range (indexes 3 and 5), matching whichever filter kind is built below.
                If ReportFilters(2) = "Date-Wise" Then
                    ' In the company's own date mode the raw filter text goes to
                    ' FormatCompanyDate; otherwise it is parsed with CDate and shown as
                    ' dd-MM-yyyy, so the filter strings must be parseable dates in that case.
                    If AppGlobals.Comp_CompanyDateType = DbDatePattern Then
                        Lbl_Header2.Text = "Date From : " & FormatCompanyDate(ReportFilters(4)) & " To : " & FormatCompanyDate(ReportFilters(6))
                    Else
                        Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                    End If
                Else
                    Lbl_Header2.Text = "From Work Order: " & ReportFilters(3) & " To : " & ReportFilters(5)
                End If

                Lbl_Header3.Text = "Item Name : " & ReportFilters(0) & ""
                Lbl_Header4.Text = "Work Order No. : " & ReportFilters(1)
                If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    OpeningString1 = "vchtype not in(12,13,26,27,30,31,32,36)"
                Else
                    OpeningString1 = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                End If
                Dim QueryColumns(20) As String
                Dim ColIndex As Integer = 0
                ' The trailing comma lets this text sit directly in front of the next selected
                ' column and the v6 grouping column; when empty, both statements read as if it
                ' were absent.
                If ReportFilters(11) = "Y" Then
                    parameters = "para1,para2,para3,para4,para5,"
                Else
                    parameters = ""
                End If
                ' Two copies of each filter are built. FilterQuery uses the "v." alias for the
                ' correlated quantity subqueries, and FilterQuery1 is unaliased for the outer
                ' query. Both exclude rows whose t3 is '1' and use inclusive bounds.
                If ReportFilters(2) = "Date-Wise" Then
                    If ReportFilters(10) = "Output Goods" Then
                        ' "Due" filters on duedate; any other value of index 9 filters on the
                        ' voucher date column dated.
                        If ReportFilters(9) = "Due" Then
                            ' Example for Output Goods with Due: FilterQuery becomes " and
                            ' v.t3<>'1' and v.duedate>=<from> and v.duedate<=<to> and v.v6=1 ",
                            ' where the bounds are whatever cGetInputDate returns for the parsed
                            ' dates.
                            FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=1 "
                            FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=1 "
                        Else
                            FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=1 "
                            FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=1 "
                        End If
                    ElseIf ReportFilters(10) = "Input Goods" Then
                        If ReportFilters(9) = "Due" Then
                            FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=2 "
                            FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=2 "
                        Else
                            FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=2 "
                            FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=2 "
                        End If
                     ElseIf ReportFilters(10) = "Issued" Then
                        If ReportFilters(9) = "Due" Then
                            FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=3 "
                            FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=3 "
                        Else
                            FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=3 "
                            FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=3 "
                        End If
                    ElseIf ReportFilters(10) = "Received" Then
                        If ReportFilters(9) = "Due" Then
                            FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=4 "
                            FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=4 "
                        Else
                            FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=4 "
                            FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=4 "
                        End If
                    Else
                        If ReportFilters(9) = "Due" Then
                            FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                            FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                        Else
                            FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                            FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                        End If
                    End If
                Else
                    ' Range mode filters on voucher number instead of date, with the same v6
                    ' mapping as the date branch and no date limit at all.
                    If ReportFilters(10) = "Output Goods" Then
                        ' Each bound is trimmed, then right-aligned to 20 characters with leading
                        ' spaces before quoting. Against values held the same way, a text
                        ' comparison then follows numeric order: "7" becomes 19 spaces plus 7,
                        ' which sorts before 18 spaces plus "12" because a space sorts below any
                        ' digit.
                        FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=1 "
                        FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=1 "
                    ElseIf ReportFilters(10) = "Input Goods" Then
                        FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=2 "
                        FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=2 "
                    ElseIf ReportFilters(10) = "Issued" Then
                        FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=3 "
                        FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=3 "
                    ElseIf ReportFilters(10) = "Received" Then
                        FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=4 "
                        FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=4 "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  "
                        FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  "
                    End If
                End If
                LvItm = New ListViewItem
                ' Outer select of voucher fields, the series code looked up from tran1 by vchcode,
                ' v4 exposed as process, and a scalar Iname read from the master1 column named by
                ' index 7 for the selected item codes.
                Sqlstring = "select dated,refno,refcode,vchcode,vchtype,vchno," & parameters & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,v4 as process,v6,itemcode,mccode,(select " & SqlColumnName(ReportFilters(7)) & " from master1 where code in (" _
                          & MasterData.MasterName2Code(ReportFilters(0), 6) & ")) as Iname"
                ' Machine name comes from master1 by the row's mccode.
                Sqlstring = Sqlstring & ",(select name from master1 where code =vchitemref.mccode) as mcname"
                ' Index 8 picks which quantity field is summed (Mainqty, Altqty or Subqty) and
                ' which master1 field identifies the unit (v1, v4 or v8). The three blocks are
                ' otherwise identical.
                If ReportFilters(8) = "Main" Then
                    ' The subqueries correlate only on process (v4) and refcode, plus the item and
                    ' FilterQuery. Every grouped row for the same reference and process therefore
                    ' carries the same totals, taken across all matching vouchers rather than just
                    ' its own line.
                    Sqlstring = Sqlstring & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                    ' Method-2 rows are summed and negated to give the adjusted quantity; with no
                    ' method-2 rows the sum is NULL, which the row loop shows as a blank cell.
                    Sqlstring = Sqlstring & " ,(select sum(Mainqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                    ' pqty sums every method, so with only methods 1 and 2 present it equals qty
                    ' minus aqty. For example, a method-1 total of 100 and a method-2 total of -30
                    ' give qty 100, aqty 30 and pqty 70.
                    Sqlstring = Sqlstring & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                    ' Wastage is the sum of the v1 field over the same matching rows, whatever
                    ' quantity kind was chosen.
                    Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                    ' Unit name is found in two steps: the item's master1.v1 holds a master code,
                    ' whose name is returned.
                    Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

                ElseIf ReportFilters(8) = "Alternate" Then
                    ' Same three sums as the Main block, but over Altqty.
                    Sqlstring = Sqlstring & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                    Sqlstring = Sqlstring & " ,(select sum(Altqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                    Sqlstring = Sqlstring & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                    Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                    ' The unit for Alternate quantities is taken from the item's master1.v4 code.
                    Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

                ElseIf ReportFilters(8) = "Sub" Then
                    ' Same three sums again, over Subqty.
                    Sqlstring = Sqlstring & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                    Sqlstring = Sqlstring & " ,(select sum(Subqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                    Sqlstring = Sqlstring & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                    Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                    ' The unit for Sub quantities is taken from the item's master1.v8 code.
                    Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

                End If

                ' The outer rows are work order records of work order vouchers for the chosen
                ' process. Index 13 is turned into a code by MasterName2Code with group 206 and
                ' compared with v4.
                Sqlstring = Sqlstring & " from vchitemref where vchtype=" & VchType.WorkOrder & " and rectype=" & RecType.WorkOrderRec & " and v4=" & MasterData.MasterName2Code(ReportFilters(13), 206) & " " & FilterQuery1 & ""
                ' Restricts the outer rows to the single work order number in index 1, quoted
                ' after its apostrophes are doubled.
                Sqlstring = Sqlstring & " and vchno in('" & SqlTextLiteral(ReportFilters(1)) & "')"


                Sqlstring = Sqlstring & " and itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ")"
                ' Every non-aggregated selected column appears in the grouping, including the
                ' parameter fields in this mode. Rows come back in date, reference number and
                ' process order.
                Sqlstring = Sqlstring & " group by vchcode,vchno,vchtype,itemcode,mccode,dated,refno,refcode,v4," & parameters & "v6 order by dated,refno,v4"
                ColCnt = 0
                SubColCnt = 0
                Reportrefcode = -1

                Reportitemcode = FinOjbect
                rst = New ADODB.Recordset
                itmcnt = 1

                ' The recordset is read forward once; RecordCount is used both as the empty check
                ' and as the progress denominator.
                rst = QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
                bki = 1

                ClliengVal = 0
                OpeningVal = 0
                OpeningRate = 0
                OpeningAmt = 0
                mainqty = 0
                alternateqty = 0
                RateVal = 0
                AmtVal = 0
                ' With zero rows nothing is added, but the columns and headers set above remain.
                If rst.RecordCount > 0 Then
                    Do While rst.EOF = False
                        ' Cancellation is checked once per row. Jumping to ReportEnd also skips
                        ' any remaining parameterconfig rows.
                        If AppGlobals.reportAbort Then GoTo ReportEnd
                        ' Progress is the fraction of rows reached so far. With 3 rows the values
                        ' are 33.3, 66.7 and 100, which assignment to the integer Value rounds to
                        ' 33, 67 and 100.
                        PrgressBar.Value = bki / rst.RecordCount * 100
                        bki = bki + 1
                        ' Blanking is needed because the array outlives each row. Without it a
                        ' NULL unit or absent quantity would show the previous row's text. Only
                        ' indexes 0 to 19 are cleared; index 20 is never written.
                        ItemDetails(0) = ""
                        ItemDetails(1) = ""
                        ItemDetails(2) = ""
                        ItemDetails(3) = ""
                        ItemDetails(4) = ""
                        ItemDetails(5) = ""
                        ItemDetails(6) = ""
                        ItemDetails(7) = ""
                        ItemDetails(8) = ""
                        ItemDetails(9) = ""
                        ItemDetails(10) = ""
                        ItemDetails(11) = ""
                        ItemDetails(12) = ""
                        ItemDetails(13) = ""
                        ItemDetails(14) = ""
                        ItemDetails(15) = ""
                        ItemDetails(16) = ""
                        ItemDetails(17) = ""
                        ItemDetails(18) = ""
                        ItemDetails(19) = ""
                        ' ColCnt restarts at 0 and advances once per written cell, so it is both
                        ' the cell index and the footer-total index for the value being written.
                        ColCnt = 0
                        ' Kept aside before the cells are built because the Tag choice at the end
                        ' of the row depends on it; NULL counts as 0.
                        If IsDBNull(rst.Fields("aqty").Value) = False Then
                            alternateqty = rst.Fields("aqty").Value
                        Else
                            alternateqty = 0
                        End If
                        Reportitemcode = rst.Fields("itemcode").Value
                        ' Cell 0 is the date, formatted by the same rule as the header range.
                        If AppGlobals.Comp_CompanyDateType = DbDatePattern Then
                            ItemDetails(ColCnt) = FormatCompanyDate(rst.Fields("dated").Value)
                        Else
                            ItemDetails(ColCnt) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ColCnt = ColCnt + 1
                        ' Cell 1 is the reference number as text; cell 2 is the process name
                        ' looked up from the v4 code.
                        ItemDetails(ColCnt) = CStr(rst.Fields("refno").Value)
                        ColCnt = ColCnt + 1
                        ItemDetails(ColCnt) = MasterData.MasterCode2Name(rst.Fields("process").Value)
                        ColCnt = ColCnt + 1
                        ' Cell 3 stays blank when the unit lookup finds nothing, but ColCnt still
                        ' advances so later cells keep their column.
                        If IsDBNull(rst.Fields("unit").Value) = False Then
                            ItemDetails(ColCnt) = CStr(rst.Fields("unit").Value)
                        End If
                        ColCnt = ColCnt + 1

                        ' Only v6 = 1 shows "Output Goods"; every other v6 value, including 3 and
                        ' 4 from the Issued and Received filters, shows "Input Goods".
                        If rst.Fields("v6").Value = 1 Then
                            ItemDetails(ColCnt) = "Output Goods"

                            ColCnt = ColCnt + 1
                        Else
                            ItemDetails(ColCnt) = "Input Goods"

                            ColCnt = ColCnt + 1

                        End If
                        ' Parameter codes are turned into names and placed one per column, using
                        ' the same configured count that created the P columns.
                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
                            ColCnt = ColCnt + 1
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para2").Value)
                            ColCnt = ColCnt + 1
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para2").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para3").Value)
                            ColCnt = ColCnt + 1
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para2").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para3").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para4").Value)
                            ColCnt = ColCnt + 1
                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para1").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para2").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para3").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para4").Value)
                            ColCnt = ColCnt + 1
                            ItemDetails(ColCnt) = MasterData.MasterParameterCode2Name(rst.Fields("para5").Value)
                            ColCnt = ColCnt + 1
                        End If

                        ' The ordered cell always shows a non-negative magnitude: 12.5 and -12.5
                        ' both display from 12.5, and 0 goes through the else branch unchanged.
                        If rst.Fields("qty").Value > 0 Then
                            ItemDetails(ColCnt) = FormatDecimal(rst.Fields("qty").Value, 2)
                            ' A blank footer slot is seeded with 0 so CDbl can read it. The total
                            ' is then written back as text through FormatDecimal, and the next row
                            ' parses that text again.
                            If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                            ' Adds the same magnitude that was displayed. For example, rows with
                            ' qty 40 and -15 leave a footer built from 40 + 15 = 55.
                            Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("qty").Value), 2)
                            ColCnt = ColCnt + 1
                        Else
                            ItemDetails(ColCnt) = FormatDecimal(rst.Fields("qty").Value * -1, 2)
                            If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("qty").Value * -1), 2)
                            ColCnt = ColCnt + 1
                        End If
                        ' The adjusted cell and its footer total are updated only when aqty is not
                        ' NULL; otherwise the cell is blank and the total is left as it was.
                        If IsDBNull(rst.Fields("aqty").Value) = False Then
                            ItemDetails(ColCnt) = FormatDecimal(rst.Fields("aqty").Value, 2)
                            If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("aqty").Value), 2)
                            ColCnt = ColCnt + 1
                        Else
                            ItemDetails(ColCnt) = ""
                            ColCnt = ColCnt + 1


                        End If
                        ' Pending quantity follows the same NULL rule, and its footer slot sits
                        ' right after the adjusted one.
                        If IsDBNull(rst.Fields("pqty").Value) = False Then
                            ItemDetails(ColCnt) = FormatDecimal(rst.Fields("pqty").Value, 2)
                            If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("pqty").Value), 2)
                            ColCnt = ColCnt + 1
                        Else
                            ItemDetails(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If
                        ' The wastage cell is filled only when its column was added, at the index
                        ' that follows the pending cell.
                        If ReportFilters(12) = "Y" Then
                            ItemDetails(ColCnt) = FormatDecimal(rst.Fields("wqty").Value, 2)

                        End If

                        ' The first array element becomes the item text and the rest become its
                        ' subitems, in column order.
                        LvItm = New ListViewItem(ItemDetails)
                        ' Rows with a non-zero adjusted quantity are tagged for the
                        ' adjustment-detail report; all other rows are tagged with their source
                        ' voucher.
                        If alternateqty <> 0 Then
                            ' The tag is a semicolon-separated list: the key
                            ' "WorkOrderReportAdjdet", the item name, this row's refcode, then
                            ' filter entries 2 to 13 in order. Each field ends with ";", so a
                            ' Split on ";" yields one trailing empty element.
                            LvItm.Tag = "WorkOrderReportAdjdet;" & ReportFilters(0) & ";" & rst.Fields("refcode").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                        Else
                            ' The voucher tag holds vchcode, series code and vchtype, each
                            ' followed by ";".
                            LvItm.Tag = rst.Fields("Vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                        End If
                        MastList.Items.Add(LvItm)
                        rst.MoveNext()
                    Loop
                End If
                ' Moves to the next parameterconfig row, so the whole column setup and query run
                ' again for it.
                recset.MoveNext()
            Loop
        Else
            ' Without parameter mode the layout is the fixed five columns, then the three quantity
            ' columns and optional wastage, so cell indexes here never include P columns.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            End If
            ' As in the parameter branch, the column setup is handed over only once the layout is
            ' final.
            FillColInDB("WorkOrderReportdet", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The header uses the same choice between date range and work order range as the
            ' filter built below.
            If ReportFilters(2) = "Date-Wise" Then
                If AppGlobals.Comp_CompanyDateType = DbDatePattern Then
                    Lbl_Header2.Text = "Date From : " & FormatCompanyDate(ReportFilters(4)) & " To : " & FormatCompanyDate(ReportFilters(6))
                Else
                    Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                End If
            Else
                Lbl_Header2.Text = "From Work Order : " & ReportFilters(3) & " To : " & ReportFilters(5)
            End If

            Lbl_Header3.Text = "Item Name : " & ReportFilters(0) & ""
            Lbl_Header4.Text = "Work Order No. : " & ReportFilters(1)
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                OpeningString1 = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                OpeningString1 = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            Dim QueryColumns(20) As String
            Dim ColIndex As Integer = 0
            ' Index 11 is not "Y" on this branch, so parameters ends up empty and the query below
            ' lists no para fields.
            If ReportFilters(11) = "Y" Then
                parameters = "para1,para2,para3,para4,para5,"
            Else
                parameters = ""
            End If
            ' The filter fragments follow the same rules as in the parameter branch: inclusive
            ' bounds, t3 not '1', and a v6 code taken from the goods-type text.
            If ReportFilters(2) = "Date-Wise" Then
                If ReportFilters(10) = "Output Goods" Then
                    ' "Due" switches the date test from dated to duedate in both the aliased and
                    ' unaliased fragments.
                    If ReportFilters(9) = "Due" Then
                        FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=1 "
                        FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=1 "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=1 "
                        FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=1 "
                    End If
                ElseIf ReportFilters(10) = "Input Goods" Then
                    If ReportFilters(9) = "Due" Then
                        FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=2 "
                        FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=2 "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=2 "
                        FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=2 "
                    End If
                 ElseIf ReportFilters(10) = "Issued" Then
                    If ReportFilters(9) = "Due" Then
                        FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=3 "
                        FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=3 "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=3 "
                        FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=3 "
                    End If
                ElseIf ReportFilters(10) = "Received" Then
                    If ReportFilters(9) = "Due" Then
                        FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=4 "
                        FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=4 "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v.v6=4 "
                        FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  and v6=4 "
                    End If
                Else
                    ' An unrecognised goods-type text leaves the v6 condition out entirely.
                    If ReportFilters(9) = "Due" Then
                        FilterQuery = " and v.t3<>'1' and v.duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                        FilterQuery1 = " and t3<>'1' and duedate>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and duedate<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                    Else
                        FilterQuery = " and v.t3<>'1' and v.dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and v.dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                        FilterQuery1 = " and t3<>'1' and dated>=" & cGetInputDate(CDate(ReportFilters(4))) & "  and dated<=" & cGetInputDate(CDate(ReportFilters(6))) & "  "
                    End If
                End If
            Else
                ' Work order bounds are trimmed, padded to 20 characters on the left and
                ' quote-doubled, as in the date-free branch above.
                If ReportFilters(10) = "Output Goods" Then
                    FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=1 "
                    FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=1 "
                ElseIf ReportFilters(10) = "Input Goods" Then
                    FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=2 "
                    FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=2 "
                ElseIf ReportFilters(10) = "Issued" Then
                    FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=3 "
                    FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=3 "
                ElseIf ReportFilters(10) = "Received" Then
                    FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v.v6=4 "
                    FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  and v6=4 "
                Else
                    FilterQuery = " and v.t3<>'1' and v.vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and v.vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  "
                    FilterQuery1 = " and t3<>'1' and vchno>='" & SqlTextLiteral(Trim(ReportFilters(3)).PadLeft(20, " ")) & "' and vchno<='" & SqlTextLiteral(Trim(ReportFilters(5)).PadLeft(20, " ")) & "'  "
                End If
            End If
            LvItm = New ListViewItem
            ' Same select as the parameter branch but with no para fields, so the GROUP BY below
            ' can list only the voucher, item, machine, date, reference, process and v6 columns.
            Sqlstring = "select dated,refno,refcode,vchcode,vchtype,vchno,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,v4 as process,v6,itemcode,mccode,(select " & SqlColumnName(ReportFilters(7)) & " from master1 where code in (" _
                      & MasterData.MasterName2Code(ReportFilters(0), 6) & ")) as Iname"
            Sqlstring = Sqlstring & ",(select name from master1 where code =vchitemref.mccode) as mcname"
            ' Index 8 again decides the summed quantity field and the master1 field used to find
            ' the unit name.
            If ReportFilters(8) = "Main" Then
                ' Summed over method 1 only, for rows sharing this row's process and refcode
                ' within the item and filter.
                Sqlstring = Sqlstring & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                ' Negated method-2 sum, giving a positive adjusted figure when method-2 quantities
                ' are negative.
                Sqlstring = Sqlstring & " ,(select sum(Mainqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                ' Covers all methods, so it nets ordered against adjusted quantities when only
                ' methods 1 and 2 exist.
                Sqlstring = Sqlstring & " ,(select sum(Mainqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

            ElseIf ReportFilters(8) = "Alternate" Then
                Sqlstring = Sqlstring & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                Sqlstring = Sqlstring & " ,(select sum(Altqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                Sqlstring = Sqlstring & " ,(select sum(Altqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

            ElseIf ReportFilters(8) = "Sub" Then
                Sqlstring = Sqlstring & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=1)as qty"
                Sqlstring = Sqlstring & " ,(select sum(Subqty)*-1 from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode and v.method=2)as aqty"
                Sqlstring = Sqlstring & " ,(select sum(Subqty) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as pqty"
                Sqlstring = Sqlstring & " ,(select sum(v1) from vchitemref as v where v.itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ") and v.rectype=" & RecType.WorkOrderRec & FilterQuery & " and v.v4=vchitemref.v4 and v.refcode=vchitemref.refcode)as wqty,"
                Sqlstring = Sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & "))) as unit "

            End If

            ' Outer rows are limited to work order records of the chosen process and to
            ' FilterQuery1's date or number range.
            Sqlstring = Sqlstring & " from vchitemref where vchtype=" & VchType.WorkOrder & " and rectype=" & RecType.WorkOrderRec & " and v4=" & MasterData.MasterName2Code(ReportFilters(13), 206) & " " & FilterQuery1 & ""

            ' A single quoted work order number; an apostrophe in it is doubled by SqlTextLiteral.
            Sqlstring = Sqlstring & " and vchno in('" & SqlTextLiteral(ReportFilters(1)) & "')"


            Sqlstring = Sqlstring & " and itemcode in (" & MasterData.MasterName2Code(ReportFilters(0), 6) & ")"
            ' The grouping lists the same non-aggregated columns as the select, in a different
            ' order, which does not change the result. Ordering is by date, reference number, then
            ' process.
            Sqlstring = Sqlstring & " group by vchcode,vchno,itemcode,mccode,dated,refno,refcode,vchtype,v4,v6 order by dated,refno,v4"
            ColCnt = 0
            SubColCnt = 0
            Reportrefcode = -1

            Reportitemcode = FinOjbect
            rst = New ADODB.Recordset
            itmcnt = 1


            ' After this point the flow matches the parameter branch, minus the parameter cells.
            rst = QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
            bki = 1

            ClliengVal = 0
            OpeningVal = 0
            OpeningRate = 0
            OpeningAmt = 0
            mainqty = 0
            alternateqty = 0
            RateVal = 0
            AmtVal = 0
            ' An empty result leaves the grid with headers and no rows.
            If rst.RecordCount > 0 Then
                Do While rst.EOF = False
                    ' Leaving the loop here still reaches ReportEnd, because nothing else runs
                    ' after the branch closes.
                    If AppGlobals.reportAbort Then Exit Do
                    ' Each row moves the bar by 100 divided by the row count; with 4 rows it shows
                    ' 25, 50, 75 and 100.
                    PrgressBar.Value = bki / rst.RecordCount * 100
                    bki = bki + 1
                    ' The shared cell array is wiped so a blank field in this row cannot inherit
                    ' the previous row's value.
                    ItemDetails(0) = ""
                    ItemDetails(1) = ""
                    ItemDetails(2) = ""
                    ItemDetails(3) = ""
                    ItemDetails(4) = ""
                    ItemDetails(5) = ""
                    ItemDetails(6) = ""
                    ItemDetails(7) = ""
                    ItemDetails(8) = ""
                    ItemDetails(9) = ""
                    ItemDetails(10) = ""
                    ItemDetails(11) = ""
                    ItemDetails(12) = ""
                    ItemDetails(13) = ""
                    ItemDetails(14) = ""
                    ItemDetails(15) = ""
                    ItemDetails(16) = ""
                    ItemDetails(17) = ""
                    ItemDetails(18) = ""
                    ItemDetails(19) = ""
                    ColCnt = 0
                    ' Read before the cells because it decides the Tag, independent of whether the
                    ' aqty cell ends up blank.
                    If IsDBNull(rst.Fields("aqty").Value) = False Then
                        alternateqty = rst.Fields("aqty").Value
                    Else
                        alternateqty = 0
                    End If
                    Reportitemcode = rst.Fields("itemcode").Value
                    If AppGlobals.Comp_CompanyDateType = DbDatePattern Then
                        ItemDetails(ColCnt) = FormatCompanyDate(rst.Fields("dated").Value)
                    Else
                        ItemDetails(ColCnt) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColCnt = ColCnt + 1
                    ItemDetails(ColCnt) = CStr(rst.Fields("refno").Value)
                    ColCnt = ColCnt + 1
                    ItemDetails(ColCnt) = MasterData.MasterCode2Name(rst.Fields("process").Value)
                    ColCnt = ColCnt + 1
                    ' A NULL unit leaves cell 3 empty while the index still moves on.
                    If IsDBNull(rst.Fields("unit").Value) = False Then
                        ItemDetails(ColCnt) = CStr(rst.Fields("unit").Value)
                    End If
                    ColCnt = ColCnt + 1
                    ' Anything other than v6 = 1 is labelled "Input Goods".
                    If rst.Fields("v6").Value = 1 Then
                        ItemDetails(ColCnt) = "Output Goods"

                        ColCnt = ColCnt + 1
                    Else
                        ItemDetails(ColCnt) = "Input Goods"

                        ColCnt = ColCnt + 1

                    End If

                    ' With no parameter columns, qty lands at index 5, aqty at 6, pqty at 7 and
                    ' wastage at 8, and the footer totals use the same indexes.
                    If rst.Fields("qty").Value > 0 Then
                        ItemDetails(ColCnt) = FormatDecimal(rst.Fields("qty").Value, 2)
                        ' The footer slot is seeded with 0 when blank, then rewritten as formatted
                        ' text holding the running sum.
                        If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                        Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("qty").Value), 2)
                        ColCnt = ColCnt + 1
                    Else
                        ItemDetails(ColCnt) = FormatDecimal(rst.Fields("qty").Value * -1, 2)
                        If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                        Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("qty").Value * -1), 2)
                        ColCnt = ColCnt + 1
                    End If
                    ' A NULL adjusted sum gives a blank cell and leaves its footer total
                    ' unchanged.
                    If IsDBNull(rst.Fields("aqty").Value) = False Then
                        ItemDetails(ColCnt) = FormatDecimal(rst.Fields("aqty").Value, 2)
                        If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                        Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("aqty").Value), 2)
                        ColCnt = ColCnt + 1
                    Else
                        ItemDetails(ColCnt) = ""
                        ColCnt = ColCnt + 1


                    End If
                    ' A NULL pending sum is handled the same way, keeping the wastage cell at the
                    ' next index.
                    If IsDBNull(rst.Fields("pqty").Value) = False Then
                        ItemDetails(ColCnt) = FormatDecimal(rst.Fields("pqty").Value, 2)
                        If Trim(Throw_Total_Footer(ColCnt)) = "" Then Throw_Total_Footer(ColCnt) = 0
                        Throw_Total_Footer(ColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rst.Fields("pqty").Value), 2)
                        ColCnt = ColCnt + 1
                    Else
                        ItemDetails(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If
                    ' Written only when the wastage column exists, so the cell count matches the
                    ' columns.
                    If ReportFilters(12) = "Y" Then
                        ItemDetails(ColCnt) = FormatDecimal(rst.Fields("wqty").Value, 2)

                    End If

                    LvItm = New ListViewItem(ItemDetails)
                    ' A non-zero adjusted quantity routes the row to the adjustment-detail tag
                    ' format; otherwise it points at its own voucher.
                    If alternateqty <> 0 Then
                        LvItm.Tag = "WorkOrderReportAdjdet;" & ReportFilters(0) & ";" & rst.Fields("refcode").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                    Else
                        LvItm.Tag = rst.Fields("Vchcode").Value & ";" & rst.Fields("series").Value & ";" & rst.Fields("vchtype").Value & ";"
                    End If
                    MastList.Items.Add(LvItm)
                    rst.MoveNext()
                Loop
            End If
        End If
' Every path that ends normally comes here, whether the rows finished, the user cancelled, or the
' rerun guard jumped over the work.
ReportEnd:
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True on exit and is never set False in this method. A later run
        ' therefore lists rows only if reportAbort has been set back to False before its loop
        ' starts.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the hidden progress bar and the filled list repaint before control returns to the
        ' caller.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Doubles each apostrophe so text placed between single quotes in the SQL keeps its
    ''' apostrophes as data. For example, A'B becomes A''B. Only quote characters are changed.
    ''' </summary>
    Private Function SqlTextLiteral(ByVal value As Object) As String
        Return CStr(value).Replace("'", "''")
    End Function

End Class
