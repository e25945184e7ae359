' Fills a ListView with a voucher report for vchtype 6. It lays out columns from the filter list,
' runs a counting query, then runs a main query over tran2 lines and cancelled tran1 vouchers.
' Each returned row becomes a Generated, Consumed or Cancelled line. Non-cancelled lines can be
' followed by serial, batch, parameter and MRP detail lines, each fetched with its own query.
' Column totals are added into Throw_Total_Footer at the same index a value takes in its row, so
' the header layout and row layout must stay in step. The reload and abort flags are shared with
' the caller through ByRef arguments and AppGlobals.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.SQLite
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 holds a series name or "--All Series--", and slots
    ''' 1 and 2 the inclusive date range. Slots 3 and 4 hold master1 column names pasted into the
    ''' query for party and item names. Slot 5 switches price and amount columns, slots 6 to 9 the
    ''' serial, batch, parameter and MRP detail lines, slot 11 the optional-field columns and slot
    ''' 12 the unapproved marker. ReportReload and Throw_Total_Footer are written back to the
    ''' caller.
    ''' </summary>
    Public Sub LoadProductionList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Only GeneralDetails.EnableTagSeriesGroup and GeneralDetails.TagSeriesGroup are read from
        ' this structure; together they decide whether an all-series report is narrowed to a
        ' stored list of series codes.
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between VoucherDate and a
        ' dd-MM-yyyy Format for every date shown, in the header labels and in the rows alike.
        Const VoucherDateType As String = CompanyDateTypeAD
        ' Loaded only when one named series is chosen; its OptFld count and the captions in
        ' udtMasterOptionalFld decide which optional columns are added and what they are called.
        Dim tmpvchseries As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Holds the vchcode of the last Generated or Consumed line written, so lines after the
        ' first of the same voucher leave Date, Vch No., Type and Location blank; Cancelled lines
        ' never update it.
        Dim tobedeclared1 As Double

        ' A call made while the refresh box is checked, after an earlier call has set
        ' ReportReload, does no report work. It raises the same AppGlobals flags as the normal end
        ' of the method, hides the progress bar and lets pending window messages run. The list
        ' keeps its current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control returns to the caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Under Option Strict Off the -1 is stored as the text "-1". The value is later pasted
        ' into SQL "seriescode in (...)" clauses, so it must read as a comma-separated list of
        ' codes. It keeps "-1" whenever the lookup below is skipped or finds no row.
        Dim tagseriesgrplst As String = -1

        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim trs As New ADODB.Recordset : trs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim sqltag As String
            ' Reads p1 of the master1 row with mastertype 51 whose code is the configured tag
            ' series group. The text in p1 is used directly as the series code list in both parts
            ' of the count query and of the main query.
            sqltag = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            trs = QueryExecutor.RunSqlQueryReturn(sqltag, 1)
            ' Because of "top 1" at most one row comes back; an empty result leaves the default
            ' list in place.
            If trs.RecordCount > 0 Then
                tagseriesgrplst = trs.Fields("p1").Value
            End If

        End If

        ' Set before any report work, so the caller's flag shows that a load has started. With the
        ' refresh box checked, this flag makes later calls return at the top.
        ReportReload = True
        LableHading.Text = "List of Production Vouchers"

        ' Columns and rows are both rebuilt on every load, because the column set depends on
        ' filters 5, 11 and 12 and on the chosen series.
        MastList.Columns.Clear()
        MastList.Items.Clear()

        MastList.Refresh()

        ' The sentinel starts at 99999999999.99, converted implicitly from the string. The first
        ' row's vchcode is compared against it, so that row counts as a new voucher unless its
        ' vchcode equals that value.
        tobedeclared1 = "99999999999.99"
        Dim tobedeclared2 As Double = "99999999999.99"
        ' The narrow untitled column exists only when filter 12 is "Y". It holds "*" for vouchers
        ' whose v40 is 0 and shifts every later column and every row position by one. Example with
        ' 12 "Y" and 5 "N": Date is column 1, Qty Generated column 6 and Qty Consumed column 8.
        If ReportFilters(12) = "Y" Then MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty Generated", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Price and Amount follow each quantity/unit pair only when filter 5 is "Y". The row code
        ' adds or omits the same two cells under the same test, which keeps each cell position
        ' equal to its column position.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Consumed quantities have their own column group after the generated one, so every line
        ' fills one group and leaves the other blank. Example with filters 12 and 5 both "N": Qty
        ' Generated is column 5 and Qty Consumed is column 7.
        MastList.Columns.Add("Qty Consumed", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Optional-field columns come last. flagopN decides whether field N gets a column and opN
        ' holds its heading. Both start False/Nothing, so a field whose flag is never set gets no
        ' column.
        If ReportFilters(11) = "Y" Then


            Dim flagop1 As Boolean
            Dim flagop2 As Boolean
            Dim flagop3 As Boolean
            Dim flagop4 As Boolean
            Dim flagop5 As Boolean
            Dim flagop6 As Boolean
            Dim flagop7 As Boolean
            Dim flagop8 As Boolean
            Dim flagop9 As Boolean
            Dim flagop10 As Boolean
            Dim flagop11 As Boolean
            Dim flagop12 As Boolean
            Dim flagop13 As Boolean
            Dim flagop14 As Boolean
            Dim flagop15 As Boolean
            Dim flagop16 As Boolean
            Dim flagop17 As Boolean
            Dim flagop18 As Boolean
            Dim flagop19 As Boolean
            Dim flagop20 As Boolean

            Dim op1 As String
            Dim op2 As String
            Dim op3 As String
            Dim op4 As String
            Dim op5 As String
            Dim op6 As String
            Dim op7 As String
            Dim op8 As String
            Dim op9 As String
            Dim op10 As String
            Dim op11 As String
            Dim op12 As String
            Dim op13 As String
            Dim op14 As String
            Dim op15 As String
            Dim op16 As String
            Dim op17 As String
            Dim op18 As String
            Dim op19 As String
            Dim op20 As String

            ' With every series selected there is no single series configuration to read, so all
            ' twenty columns are added under the generic headings Op1 to Op20.
            If ReportFilters(0) = "--All Series--" Then

                flagop1 = True
                flagop2 = True
                flagop3 = True
                flagop4 = True
                flagop5 = True
                flagop6 = True
                flagop7 = True
                flagop8 = True
                flagop9 = True
                flagop10 = True
                flagop11 = True
                flagop12 = True
                flagop13 = True
                flagop14 = True
                flagop15 = True
                flagop16 = True
                flagop17 = True
                flagop18 = True
                flagop19 = True
                flagop20 = True

                op1 = "Op1"
                op2 = "Op2"
                op3 = "Op3"
                op4 = "Op4"
                op5 = "Op5"
                op6 = "Op6"
                op7 = "Op7"
                op8 = "Op8"
                op9 = "Op9"
                op10 = "Op10"
                op11 = "Op11"
                op12 = "Op12"
                op13 = "Op13"
                op14 = "Op14"
                op15 = "Op15"
                op16 = "Op16"
                op17 = "Op17"
                op18 = "Op18"
                op19 = "Op19"
                op20 = "Op20"

            Else
                ' The series name is turned into a code with MasterSeriesName2Code(…, 6), the same
                ' call the queries use, and that series' configuration is loaded; only OptFld and
                ' the optional-field captions are read from it.
                tmpvchseries = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), 6), "OptionalWindow", 0)

                ' OptFld = N switches on flagop1 through flagopN, so OptFld = 3 gives exactly
                ' three optional columns. A value outside 1 to 20 matches no branch and leaves
                ' every flag False, so no optional column is added.
                If tmpvchseries.OptFld = 1 Then

                    flagop1 = True

                ElseIf tmpvchseries.OptFld = 2 Then

                    flagop1 = True
                    flagop2 = True

                ElseIf tmpvchseries.OptFld = 3 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True

                ElseIf tmpvchseries.OptFld = 4 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True

                ElseIf tmpvchseries.OptFld = 5 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True

                ElseIf tmpvchseries.OptFld = 6 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True

                ElseIf tmpvchseries.OptFld = 7 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True

                ElseIf tmpvchseries.OptFld = 8 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True

                ElseIf tmpvchseries.OptFld = 9 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True

                ElseIf tmpvchseries.OptFld = 10 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True

                ElseIf tmpvchseries.OptFld = 11 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True

                ElseIf tmpvchseries.OptFld = 12 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True

                ElseIf tmpvchseries.OptFld = 13 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True

                ElseIf tmpvchseries.OptFld = 14 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True

                ElseIf tmpvchseries.OptFld = 15 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True

                ElseIf tmpvchseries.OptFld = 16 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True
                    flagop16 = True

                ElseIf tmpvchseries.OptFld = 17 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True
                    flagop16 = True
                    flagop17 = True

                ElseIf tmpvchseries.OptFld = 18 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True
                    flagop16 = True
                    flagop17 = True
                    flagop18 = True

                ElseIf tmpvchseries.OptFld = 19 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True
                    flagop16 = True
                    flagop17 = True
                    flagop18 = True
                    flagop19 = True

                ElseIf tmpvchseries.OptFld = 20 Then

                    flagop1 = True
                    flagop2 = True
                    flagop3 = True
                    flagop4 = True
                    flagop5 = True
                    flagop6 = True
                    flagop7 = True
                    flagop8 = True
                    flagop9 = True
                    flagop10 = True
                    flagop11 = True
                    flagop12 = True
                    flagop13 = True
                    flagop14 = True
                    flagop15 = True
                    flagop16 = True
                    flagop17 = True
                    flagop18 = True
                    flagop19 = True
                    flagop20 = True

                End If

                ' Captions are taken by zero-based position, so opN reads element N - 1, and only
                ' for enabled flags; captions of disabled fields are never touched.
                If flagop1 = True Then op1 = tmpvchseries.udtMasterOptionalFld(0).Caption
                If flagop2 = True Then op2 = tmpvchseries.udtMasterOptionalFld(1).Caption
                If flagop3 = True Then op3 = tmpvchseries.udtMasterOptionalFld(2).Caption
                If flagop4 = True Then op4 = tmpvchseries.udtMasterOptionalFld(3).Caption
                If flagop5 = True Then op5 = tmpvchseries.udtMasterOptionalFld(4).Caption
                If flagop6 = True Then op6 = tmpvchseries.udtMasterOptionalFld(5).Caption
                If flagop7 = True Then op7 = tmpvchseries.udtMasterOptionalFld(6).Caption
                If flagop8 = True Then op8 = tmpvchseries.udtMasterOptionalFld(7).Caption
                If flagop9 = True Then op9 = tmpvchseries.udtMasterOptionalFld(8).Caption
                If flagop10 = True Then op10 = tmpvchseries.udtMasterOptionalFld(9).Caption
                If flagop11 = True Then op11 = tmpvchseries.udtMasterOptionalFld(10).Caption
                If flagop12 = True Then op12 = tmpvchseries.udtMasterOptionalFld(11).Caption
                If flagop13 = True Then op13 = tmpvchseries.udtMasterOptionalFld(12).Caption
                If flagop14 = True Then op14 = tmpvchseries.udtMasterOptionalFld(13).Caption
                If flagop15 = True Then op15 = tmpvchseries.udtMasterOptionalFld(14).Caption
                If flagop16 = True Then op16 = tmpvchseries.udtMasterOptionalFld(15).Caption
                If flagop17 = True Then op17 = tmpvchseries.udtMasterOptionalFld(16).Caption
                If flagop18 = True Then op18 = tmpvchseries.udtMasterOptionalFld(17).Caption
                If flagop19 = True Then op19 = tmpvchseries.udtMasterOptionalFld(18).Caption
                If flagop20 = True Then op20 = tmpvchseries.udtMasterOptionalFld(19).Caption

            End If

            ' Columns are added in field order 1 to 20 and only for enabled flags, so the optional
            ' columns sit together right after the fixed columns.
            If flagop1 = True Then MastList.Columns.Add(op1, 100, HorizontalAlignment.Left)
            If flagop2 = True Then MastList.Columns.Add(op2, 100, HorizontalAlignment.Left)
            If flagop3 = True Then MastList.Columns.Add(op3, 100, HorizontalAlignment.Left)
            If flagop4 = True Then MastList.Columns.Add(op4, 100, HorizontalAlignment.Left)
            If flagop5 = True Then MastList.Columns.Add(op5, 100, HorizontalAlignment.Left)
            If flagop6 = True Then MastList.Columns.Add(op6, 100, HorizontalAlignment.Left)
            If flagop7 = True Then MastList.Columns.Add(op7, 100, HorizontalAlignment.Left)
            If flagop8 = True Then MastList.Columns.Add(op8, 100, HorizontalAlignment.Left)
            If flagop9 = True Then MastList.Columns.Add(op9, 100, HorizontalAlignment.Left)
            If flagop10 = True Then MastList.Columns.Add(op10, 100, HorizontalAlignment.Left)
            If flagop11 = True Then MastList.Columns.Add(op11, 100, HorizontalAlignment.Left)
            If flagop12 = True Then MastList.Columns.Add(op12, 100, HorizontalAlignment.Left)
            If flagop13 = True Then MastList.Columns.Add(op13, 100, HorizontalAlignment.Left)
            If flagop14 = True Then MastList.Columns.Add(op14, 100, HorizontalAlignment.Left)
            If flagop15 = True Then MastList.Columns.Add(op15, 100, HorizontalAlignment.Left)
            If flagop16 = True Then MastList.Columns.Add(op16, 100, HorizontalAlignment.Left)
            If flagop17 = True Then MastList.Columns.Add(op17, 100, HorizontalAlignment.Left)
            If flagop18 = True Then MastList.Columns.Add(op18, 100, HorizontalAlignment.Left)
            If flagop19 = True Then MastList.Columns.Add(op19, 100, HorizontalAlignment.Left)
            If flagop20 = True Then MastList.Columns.Add(op20, 100, HorizontalAlignment.Left)

        End If

        ' Details view is needed for the column headers and cells to appear; full-row and
        ' multi-select let the user pick whole lines.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' Called only after every column for this load has been added, so it receives the final
        ' column set.
        Call KeepColumnIndex("ProductionList", MastList)

        ' One 201-element buffer is reused for every line. New ListViewItem(LvItmLst) builds an
        ' item from the whole array, so each line carries 201 entries and only those under
        ' existing columns are visible. LvItmIndx is the next free position while a main line is
        ' being filled.
        Dim LvItmLst(200) As String
        Dim LvItmIndx As Double
        Dim lvitm As System.Windows.Forms.ListViewItem

        ' entryno receives the voucher count from the first query, and ctr stays 0 throughout;
        ' both are written into each main line's Tag.
        Dim entryno As Long = 0
        Dim ctr As Long = 0

        ' Counts vouchers rather than lines. The inner select groups tran2 lines with trantype 1
        ' and vchtype 6 by vchcode, then uses union all to append cancelled tran1 vouchers, also
        ' grouped by vchcode. The outer count over the derived table v gives entryno. Both parts
        ' apply the same approval, series and date filters as the main query.
        Dim sql1 As String = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 6 & " "
        ' When filter 12 is "N", a voucher is kept only if its tran1 row has v40 <> 0 or an
        ' approvalstatus column equal to 0. With "Y" no approval restriction applies, and
        ' unapproved vouchers are flagged in the list instead.
        If ReportFilters(12) = "N" Then sql1 = sql1 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 6 & " )  "
        ' For all series, the tag series list narrows the result only when tag series groups are
        ' enabled; a named series is matched by its single code.
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                sql1 = sql1 & " and seriescode in (" & tagseriesgrplst & ") "
            End If
        Else
            sql1 = sql1 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 6) & "  "
        End If
        ' Both date bounds are inclusive, and both pass through FormatDateTime(…, 0, False) before
        ' being pasted into the SQL text.
        sql1 = sql1 & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "
        sql1 = sql1 & "  group by vchcode "
        sql1 = sql1 & " union all "
        sql1 = sql1 & " select vchcode from tran1 where vchtype=" & 6 & " and cancelled<>0"
        If ReportFilters(12) = "N" Then sql1 = sql1 & " and (v40 <> 0 or approvalstatus=0) "
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                sql1 = sql1 & " and seriescode in (" & tagseriesgrplst & ") "
            End If
        Else
            sql1 = sql1 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 6) & "  "
        End If
        sql1 = sql1 & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "
        sql1 = sql1 & "  group by vchcode ) as v  "

        Dim rs1 As New ADODB.Recordset
        ' The recordset's RecordCount is tested before reading, so an empty result leaves entryno
        ' at 0.
        rs1 = QueryExecutor.RunSqlQueryReturn(sql1, 1)
        If rs1.RecordCount > 0 Then
            entryno = rs1.Fields("entryno").Value
        End If

        Dim sql As String
        ' The first part returns one row per tran2 line, filled by per-row subqueries. srno is one
        ' serial number (top 1) of the voucher, cancel and approvalstatus come from tran1
        ' (approvalstatus is tran1.v40), and unit is the name of the master whose code is the
        ' item's v1. partyName and itemName read the master1 column named by filters 3 and 4.
        sql = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select top 1 serialno from itemserialnumer as i where i.vchcode=tran2.vchcode) as srno,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        sql = sql & " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
        sql = sql & " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(select name from master1 where code in(Select v1 from master1 as m  where m.code=tran2.mastercode1)) as unit,"
        sql = sql & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        sql = sql & "   (select t10 from master1 where code = tran2.v80) as gstno,"
        ' qty is tran2.v1, and its sign later chooses the branch: a positive value makes a
        ' Generated line, zero or negative a Consumed line. price is v43 and amount is v151.
        sql = sql & " v1  as qty , v43 as price,v151  as amount, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus  "
        sql = sql & " from tran2 "
        sql = sql & " where trantype=1  and vchtype=" & 6 & " "
        If ReportFilters(12) = "N" Then sql = sql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 6 & " )  "
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                sql = sql & " and seriescode in (" & tagseriesgrplst & ") "
            End If
        Else
            sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 6) & "  "
        End If
        sql = sql & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "
        sql = sql & " "
        sql = sql & " union all "
        ' The second part adds one placeholder row per cancelled tran1 voucher in range, with zero
        ' quantity, price and amount and "0" for item and unit. Each cancelled voucher therefore
        ' yields a row from tran1 whatever its tran2 lines are.
        sql = sql & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1, 0 as srno,cancelled as cancel,   "
        sql = sql & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
        sql = sql & " '0' as itemName ,'0' as unit,"
        sql = sql & " (select name from master1 where code=tran1.v2) as MC,"
        sql = sql & "   (select t10 from master1 where code = tran1.v1) as gstno,"
        sql = sql & " 0 as qty , 0 as price,0  as amount, v40 as approvalstatus  "
        sql = sql & " from tran1 "
        sql = sql & " where vchtype=" & 6 & " and cancelled<>0"
        If ReportFilters(12) = "N" Then sql = sql & " and (v40 <> 0 or approvalstatus=0) "
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                sql = sql & " and seriescode in (" & tagseriesgrplst & ") "
            End If
        Else
            sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 6) & "  "
        End If
        sql = sql & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "
        ' Ordering by dated, vchno, vchcode, srno keeps all rows of one voucher next to each
        ' other. The tobedeclared1 comparison relies on this to print voucher details only once
        ' per voucher.
        sql = sql & "  order by dated,vchno,vchcode,srno "

        Dim rs As New ADODB.Recordset
        ' A single client call returns the whole report; its RecordCount also serves as the
        ' denominator for the progress bar.
        rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
        Dim vch As String = ""

        ' Lbl_Header4 and Lbl_Header5 are assigned after this call, so the series and date-range
        ' texts below are what remain in them.
        Call GenerateReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' Uses the same date-type test as the rows: VoucherDate when the company type is
        ' CompanyDateTypeAD, otherwise CDate followed by a dd-MM-yyyy Format.
        If AppGlobals.Comp_CompanyDateType = VoucherDateType Then
            Lbl_Header5.Text = "From : " & VoucherDate(ReportFilters(1)) & " To : " & VoucherDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' The footer note explains the "*" cells and maroon lines, which only appear when
        ' unapproved vouchers are included.
        If ReportFilters(12) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Drawing.Color.Maroon
        End If

        ' ProgressCounter starts at 1, so the first row already shows a non-zero share. Example
        ' with 3 rows: 33.3, 66.7 and 100, which become 33, 67 and 100 when stored in the integer
        ' Value.
        ProgressCounter = 1

        ' An empty recordset skips the loop entirely; the list then keeps only its headers, and
        ' the closing flags are still set.
        Do Until rs.EOF

            ' Checked before every row, including the first. This method never sets reportAbort to
            ' False, so rows are added only if it is False when the loop starts. Leaving here
            ' skips the closing steps, so the progress bar stays visible and tmpentercnt is
            ' unchanged.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If

            ' The share is computed against the total row count of the main query, detail lines
            ' not included, so the bar reaches 100 on the last main row.
            PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' Only positions 0 to 30 are blanked for each row. Any higher positions filled by
            ' optional fields are wiped by the Array.Clear that follows each Generated or Consumed
            ' line.
            LvItmLst(0) = ""
            LvItmLst(1) = ""
            LvItmLst(2) = ""
            LvItmLst(3) = ""
            LvItmLst(4) = ""
            LvItmLst(5) = ""
            LvItmLst(6) = ""
            LvItmLst(7) = ""
            LvItmLst(8) = ""
            LvItmLst(9) = ""
            LvItmLst(10) = ""
            LvItmLst(11) = ""
            LvItmLst(12) = ""
            LvItmLst(13) = ""
            LvItmLst(14) = ""
            LvItmLst(15) = ""
            LvItmLst(16) = ""
            LvItmLst(17) = ""
            LvItmLst(18) = ""
            LvItmLst(19) = ""
            LvItmLst(20) = ""
            LvItmLst(21) = ""
            LvItmLst(22) = ""
            LvItmLst(23) = ""
            LvItmLst(24) = ""
            LvItmLst(25) = ""
            LvItmLst(26) = ""
            LvItmLst(27) = ""
            LvItmLst(28) = ""
            LvItmLst(29) = ""
            LvItmLst(30) = ""

            ' Each main line is filled left to right from position 0, in the same order the
            ' columns were added.
            LvItmIndx = 0

            ' cancel comes from tran1.cancelled. A value of 0 gives a normal line that may also
            ' get detail lines; any other value gives a single Cancelled line with no totals,
            ' optional fields or details.
            If rs.Fields("cancel").Value = 0 Then

                ' The marker cell is used whenever filter 12 is "Y", whether or not it gets a
                ' star, so every later cell stays under its column.
                If ReportFilters(12) = "Y" Then
                    If rs.Fields("approvalstatus").Value = 0 Then
                        LvItmLst(LvItmIndx) = "*"
                    End If
                    LvItmIndx = LvItmIndx + 1
                End If

                ' A positive quantity fills the generated group and leaves the consumed group
                ' blank; the Else branch does the reverse.
                If rs.Fields("qty").Value > 0 Then

                    ' Voucher details print only on the first line of each voucher. Example: two
                    ' lines of vchcode 40 followed by one of vchcode 41 give details on the first
                    ' and third lines and blanks on the second.
                    If tobedeclared1 <> rs.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = VoucherDateType Then
                            LvItmLst(LvItmIndx) = VoucherDate(rs.Fields("dated").Value)
                        Else
                            LvItmLst(LvItmIndx) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        LvItmIndx = LvItmIndx + 1
                        ' Trim removes padding around the voucher number; MC has "" appended so
                        ' that a DBNull location becomes an empty cell.
                        LvItmLst(LvItmIndx) = Trim(rs.Fields("vchno").Value)
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = "Generated"
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = rs.Fields("MC").Value & ""
                        LvItmIndx = LvItmIndx + 1
                    Else
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                    End If
                    ' Updated after the comparison, so the next row is judged against this
                    ' voucher.
                    tobedeclared1 = rs.Fields("vchcode").Value


                    LvItmLst(LvItmIndx) = rs.Fields("itemName").Value
                    LvItmIndx = LvItmIndx + 1

                    ' The quantity cell and its running total share LvItmIndx, so each total
                    ' belongs to the column it sums. A blank footer slot is first set to 0, then
                    ' the row's qty is added and the sum is stored as Format_Precision of the
                    ' result. Example: a slot holding 10 plus qty 2.5 stores
                    ' Format_Precision(12.5, 2).
                    LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(LvItmIndx))) = 0 Then
                        Throw_Total_Footer(LvItmIndx) = 0
                    End If
                    Throw_Total_Footer(LvItmIndx) = Format_Precision(CDbl(Throw_Total_Footer(LvItmIndx)) + CDbl(rs.Fields("qty").Value), 2)
                    LvItmIndx = LvItmIndx + 1
                    ' The unit name comes from the main query's subquery on the item's v1.
                    LvItmLst(LvItmIndx) = rs.Fields("unit").Value
                    LvItmIndx = LvItmIndx + 1

                    ' Price is shown but never totalled. Amount is added into its own footer slot
                    ' in the same way as the quantity.
                    If ReportFilters(5) = "Y" Then
                        LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("price").Value, 2)
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("amount").Value, 2)
                        If Len(Trim(Throw_Total_Footer(LvItmIndx))) = 0 Then
                            Throw_Total_Footer(LvItmIndx) = 0
                        End If
                        Throw_Total_Footer(LvItmIndx) = Format_Precision(CDbl(Throw_Total_Footer(LvItmIndx)) + CDbl(rs.Fields("amount").Value), 2)
                        LvItmIndx = LvItmIndx + 1
                    End If
                    ' Blank cells stand in for Qty Consumed and its Unit, plus Price and Amount
                    ' when filter 5 is "Y". This way the optional fields that follow land in the
                    ' first optional column.
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1

                    If ReportFilters(5) = "Y" Then
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                    End If

                    ' Runs one vchotherinfo lookup per line. When a row exists, op1 to op20 are
                    ' each turned into names by MasterOptFldCode2Name and appended, all twenty
                    ' regardless of how many optional columns the header built. When no row exists
                    ' the cells stay blank.
                    If ReportFilters(11) = "Y" Then

                        Dim sqlup As String
                        sqlup = "select * from vchotherinfo where vchcode=" & rs.Fields("vchcode").Value & ""

                        Dim rsop As New ADODB.Recordset
                        rsop = QueryExecutor.RunSqlQueryReturn(sqlup, 1)

                        If rsop.RecordCount > 0 Then

                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op1").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op2").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op3").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op4").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op5").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op6").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op7").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op8").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op9").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op10").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op11").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op12").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op13").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op14").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op15").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op16").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op17").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op18").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op19").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op20").Value)
                            LvItmIndx = LvItmIndx + 1

                        End If

                    End If

                    ' The Tag holds vchcode, SeriesCode, the literal 6, ctr and entryno, each
                    ' followed by ";". Example: vchcode 40 in series 3 with entryno 12 gives
                    ' "40;3;6;0;12;".
                    lvitm = New ListViewItem(LvItmLst)
                    lvitm.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & 6 & ";" & ctr & ";" & entryno & ";"

                    ' Lines of vouchers whose v40 is 0 are drawn in maroon only when filter 12 is
                    ' "Y". With "N", such vouchers are either excluded by the query or kept
                    ' because tran1.approvalstatus is 0, and are then drawn in the default colour.
                    If ReportFilters(12) = "Y" And rs.Fields("approvalstatus").Value = 0 Then
                        lvitm.ForeColor = Drawing.Color.Maroon
                    End If
                    MastList.Items.Add(lvitm)

                Else

                    ' Uses the same first-line-of-voucher test as the generated branch, with Type
                    ' reading "Consumed". A voucher's Type therefore reflects only its first line;
                    ' later lines, generated or consumed, leave it blank.
                    If tobedeclared1 <> rs.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = VoucherDateType Then
                            LvItmLst(LvItmIndx) = VoucherDate(rs.Fields("dated").Value)
                        Else
                            LvItmLst(LvItmIndx) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = Trim(rs.Fields("vchno").Value)
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = "Consumed"
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = rs.Fields("MC").Value & ""
                        LvItmIndx = LvItmIndx + 1
                    Else
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                    End If
                    tobedeclared1 = rs.Fields("vchcode").Value


                    LvItmLst(LvItmIndx) = rs.Fields("itemName").Value
                    LvItmIndx = LvItmIndx + 1
                    ' Blank cells for Qty Generated and Unit, plus Price and Amount when filter 5
                    ' is "Y", move the index to the Qty Consumed column.
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                    If ReportFilters(5) = "Y" Then
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                        LvItmLst(LvItmIndx) = ""
                        LvItmIndx = LvItmIndx + 1
                    End If
                    ' Consumed quantities arrive as zero or negative, so they are multiplied by -1
                    ' for display and for the footer. Example: qty -4 shows Format_Precision(4, 2)
                    ' and adds 4 to the Qty Consumed total.
                    LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("qty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(LvItmIndx))) = 0 Then
                        Throw_Total_Footer(LvItmIndx) = 0
                    End If
                    Throw_Total_Footer(LvItmIndx) = Format_Precision(CDbl(Throw_Total_Footer(LvItmIndx)) + CDbl(rs.Fields("qty").Value * -1), 2)
                    LvItmIndx = LvItmIndx + 1
                    LvItmLst(LvItmIndx) = rs.Fields("unit").Value
                    LvItmIndx = LvItmIndx + 1
                    ' Unlike the generated branch, Amount is shown and totalled only when it is
                    ' not DBNull. Its footer slot is still set to 0 when blank, so the slot holds
                    ' a value even if every amount is null.
                    If ReportFilters(5) = "Y" Then
                        LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("price").Value, 2)
                        LvItmIndx = LvItmIndx + 1
                        If IsDBNull(rs.Fields("amount").Value) = False Then
                            LvItmLst(LvItmIndx) = Format_Precision(rs.Fields("amount").Value, 2)
                        End If
                        If Len(Trim(Throw_Total_Footer(LvItmIndx))) = 0 Then
                            Throw_Total_Footer(LvItmIndx) = 0
                        End If
                        If IsDBNull(rs.Fields("amount").Value) = False Then
                            Throw_Total_Footer(LvItmIndx) = Format_Precision(CDbl(Throw_Total_Footer(LvItmIndx)) + CDbl(rs.Fields("amount").Value), 2)
                        End If
                        LvItmIndx = LvItmIndx + 1
                    End If
                    ' The same per-line optional-field lookup as in the generated branch, appended
                    ' after the consumed group.
                    If ReportFilters(11) = "Y" Then

                        Dim sqlup As String
                        sqlup = "select * from vchotherinfo where vchcode=" & rs.Fields("vchcode").Value & ""

                        Dim rsop As New ADODB.Recordset
                        rsop = QueryExecutor.RunSqlQueryReturn(sqlup, 1)

                        If rsop.RecordCount > 0 Then

                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op1").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op2").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op3").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op4").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op5").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op6").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op7").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op8").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op9").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op10").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op11").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op12").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op13").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op14").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op15").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op16").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op17").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op18").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op19").Value)
                            LvItmIndx = LvItmIndx + 1
                            LvItmLst(LvItmIndx) = MasterData.MasterOptFldCode2Name(rsop.Fields("op20").Value)
                            LvItmIndx = LvItmIndx + 1

                        End If

                    End If

                    ' Tag contents and colour follow the same rules as for generated lines.
                    lvitm = New ListViewItem(LvItmLst)
                    lvitm.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & 6 & ";" & ctr & ";" & entryno & ";"
                    If ReportFilters(12) = "Y" And rs.Fields("approvalstatus").Value = 0 Then lvitm.ForeColor = Drawing.Color.Maroon
                    MastList.Items.Add(lvitm)

                End If

                'end of voucher entries
                Array.Clear(LvItmLst, 0, LvItmLst.Length)

                ' The buffer has just been cleared to Nothing, so each detail block resets the
                ' positions it uses. The serial lookup matches the item, vchtype 6, the voucher,
                ' the date range and the one serial number srno from the main query. Single quotes
                ' in srno are doubled so the text stays inside its SQL string literal.
                If ReportFilters(6) = "Y" Then

                    Dim sqlbt As String
                    sqlbt = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs.Fields("mastercode1").Value & " and serialno='" & Replace(rs.Fields("srno").Value & "", "'", "''") & "' and vchtype=" & 6 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                    sqlbt = sqlbt & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "

                    Dim rsbt As New ADODB.Recordset
                    rsbt = QueryExecutor.RunSqlQueryReturn(sqlbt, 1)

                    ' Detail lines put their text only in position 4. That is the Item Name column
                    ' when the marker column is off, and the Location column when it is on.
                    LvItmLst(0) = ""
                    LvItmLst(1) = ""
                    LvItmLst(2) = ""
                    LvItmLst(3) = ""
                    LvItmLst(4) = ""
                    LvItmLst(5) = ""
                    LvItmLst(6) = ""
                    LvItmLst(7) = ""
                    LvItmLst(8) = ""
                    LvItmLst(9) = ""
                    LvItmLst(10) = ""
                    LvItmLst(11) = ""
                    LvItmLst(12) = ""
                    LvItmLst(13) = ""

                    ' A green heading line is added only when at least one detail row exists; the
                    ' chocolate detail lines follow it.
                    If rsbt.RecordCount > 0 Then
                        LvItmLst(0) = ""
                        LvItmLst(1) = ""
                        LvItmLst(2) = ""
                        LvItmLst(3) = ""
                        LvItmLst(4) = "***** serial no. wise details *****"
                        LvItmLst(5) = ""
                        LvItmLst(6) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(7) = ""
                            LvItmLst(8) = ""
                        End If
                        LvItmLst(9) = ""
                        LvItmLst(10) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(11) = ""
                            LvItmLst(12) = ""
                        End If
                        lvitm = New ListViewItem(LvItmLst)
                        lvitm.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(lvitm)
                    End If

                    Do Until rsbt.EOF

                        LvItmLst(0) = ""
                        LvItmLst(1) = ""
                        LvItmLst(2) = ""
                        LvItmLst(3) = ""
                        LvItmLst(4) = ""
                        LvItmLst(5) = ""
                        LvItmLst(6) = ""
                        LvItmLst(7) = ""
                        LvItmLst(8) = ""
                        LvItmLst(9) = ""
                        LvItmLst(10) = ""
                        LvItmLst(11) = ""
                        LvItmLst(12) = ""
                        LvItmLst(13) = ""

                        If rsbt.Fields("vchtype").Value <> 0 Then

                            LvItmLst(0) = ""
                            LvItmLst(1) = ""
                            LvItmLst(2) = ""
                            LvItmLst(3) = ""
                            ' Serial number, mainqty and v3 are packed into one cell, separated by
                            ' a space, five spaces and a space; only rows with a nonzero vchtype
                            ' produce a line.
                            LvItmLst(4) = rsbt.Fields("serialno").Value & " " & Space(5) & " " & Format_Precision(rsbt.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Format_Precision(rsbt.Fields("v3").Value, 2)
                            LvItmLst(5) = ""
                            LvItmLst(6) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(7) = ""
                                LvItmLst(8) = ""
                            End If
                            LvItmLst(9) = ""
                            LvItmLst(10) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(11) = ""
                                LvItmLst(12) = ""
                            End If
                            lvitm = New ListViewItem(LvItmLst)
                            lvitm.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvitm)

                        End If

                        rsbt.MoveNext()

                    Loop

                End If

                'batchno

                If ReportFilters(7) = "Y" Then

                    ' Batch details follow the serial-block pattern against batchdetails. They
                    ' match the item through mastercode2 and have no serial filter, so every batch
                    ' row of that item in the voucher within the date range is listed.
                    Dim sqlbt As String
                    sqlbt = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs.Fields("mastercode1").Value & " and vchtype=" & 6 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                    sqlbt = sqlbt & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "

                    Dim rsbt As New ADODB.Recordset
                    rsbt = QueryExecutor.RunSqlQueryReturn(sqlbt, 1)

                    LvItmLst(0) = ""
                    LvItmLst(1) = ""
                    LvItmLst(2) = ""
                    LvItmLst(3) = ""
                    LvItmLst(4) = ""
                    LvItmLst(5) = ""
                    LvItmLst(6) = ""
                    LvItmLst(7) = ""
                    LvItmLst(8) = ""
                    LvItmLst(9) = ""

                    LvItmLst(10) = ""


                    ' The heading line follows the same rule as the serial block: it appears only
                    ' when at least one batch row was returned.
                    If rsbt.RecordCount > 0 Then
                        LvItmLst(0) = ""
                        LvItmLst(1) = ""
                        LvItmLst(2) = ""
                        LvItmLst(3) = ""
                        LvItmLst(4) = "***** Batch no. wise details *****"
                        LvItmLst(5) = ""
                        LvItmLst(6) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(7) = ""
                            LvItmLst(8) = ""
                        End If
                        LvItmLst(9) = ""
                        LvItmLst(10) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(11) = ""
                            LvItmLst(12) = ""
                        End If
                        lvitm = New ListViewItem(LvItmLst)
                        lvitm.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(lvitm)
                    End If

                    Do Until rsbt.EOF

                        If rsbt.Fields("vchtype").Value <> 0 Then

                            LvItmLst(0) = ""
                            LvItmLst(1) = ""
                            LvItmLst(2) = ""
                            LvItmLst(3) = ""
                            ' Uses the same single-cell layout as serial lines: batch number,
                            ' mainqty and v3. Unlike the MRP block, negative values are shown
                            ' unchanged.
                            LvItmLst(4) = rsbt.Fields("batchno").Value & " " & Space(5) & " " & Format_Precision(rsbt.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Format_Precision(rsbt.Fields("v3").Value, 2)
                            LvItmLst(5) = ""
                            LvItmLst(6) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(7) = ""
                                LvItmLst(8) = ""
                            End If
                            LvItmLst(9) = ""
                            LvItmLst(10) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(11) = ""
                                LvItmLst(12) = ""
                            End If
                            lvitm = New ListViewItem(LvItmLst)
                            lvitm.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(lvitm)

                        End If

                        rsbt.MoveNext()

                    Loop

                End If

                'paremeter

                If ReportFilters(8) = "Y" Then

                    ' parano receives numberofparameter from the current configuration row; it
                    ' decides how many P segments each parameter line gets.
                    Dim sqlparanos As String
                    Dim parano As Object

                    Dim tmpitemgrp As MasterConfig.udtMasterItemGrp
                    ' The item's parent group code is used to load its group master.
                    ' ParameterConfigType 0 reads the parameterconfig rows stored under
                    ' itemgrpcode -1; any other value reads those stored under the item's own
                    ' parent group.
                    tmpitemgrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs.Fields("mastercode1").Value))
                    If tmpitemgrp.ParameterConfigType = 0 Then
                        sqlparanos = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        sqlparanos = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")"
                    End If

                    Dim rsparanos As New ADODB.Recordset
                    rsparanos = QueryExecutor.RunSqlQueryReturn(sqlparanos, 1)

                    ' The detail query below runs once per configuration row returned, and each
                    ' pass adds its own heading and lines. No configuration row means no parameter
                    ' lines.
                    Do Until rsparanos.EOF

                        LvItmLst(0) = ""
                        LvItmLst(1) = ""
                        LvItmLst(2) = ""
                        LvItmLst(3) = ""
                        LvItmLst(4) = ""
                        LvItmLst(5) = ""
                        LvItmLst(6) = ""
                        LvItmLst(7) = ""
                        LvItmLst(8) = ""

                        parano = rsparanos.Fields("numberofparameter").Value

                        ' munit is the name of the master whose code is the item's v1, the same
                        ' unit lookup the main query uses. Detail rows match the item, the
                        ' voucher, vchtype 6 and the date range.
                        Dim sqlparam As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rs.Fields("mastercode1").Value & ""
                        sqlparam = sqlparam & " and vchcode=" & rs.Fields("Vchcode").Value & " and vchtype=" & 6 & ""
                        sqlparam = sqlparam & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "

                        Dim rsparam As New ADODB.Recordset
                        rsparam = QueryExecutor.RunSqlQueryReturn(sqlparam, 1)

                        ' The heading is added inside the configuration loop, so it appears once
                        ' for each configuration row that has matching detail rows.
                        If rsparam.RecordCount > 0 Then

                            LvItmLst(0) = ""
                            LvItmLst(1) = ""
                            LvItmLst(2) = ""
                            LvItmLst(3) = ""
                            LvItmLst(4) = "***** Parameters wise details *****"
                            LvItmLst(5) = ""
                            LvItmLst(6) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(7) = ""
                                LvItmLst(8) = ""
                            End If
                            LvItmLst(9) = ""
                            LvItmLst(10) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(11) = ""
                                LvItmLst(12) = ""
                            End If
                            lvitm = New ListViewItem(LvItmLst)
                            lvitm.ForeColor = Drawing.Color.Green
                            MastList.Items.Add(lvitm)

                            Do Until rsparam.EOF

                                LvItmLst(0) = ""
                                LvItmLst(1) = ""
                                LvItmLst(2) = ""
                                LvItmLst(3) = ""

                                ' A mainqty of zero or more is printed unchanged; a negative one
                                ' is multiplied by -1, so the quantity formatted is never
                                ' negative. For parano = 2 the text reads P1(caption) : name ,
                                ' P2(caption) : name , Qty : quantity(unit). Captions come from
                                ' parameterconfig p1 to p5, and names from
                                ' MasterParameterCode2Name of para1 to para5.
                                If rsparam.Fields("mainqty").Value >= 0 Then

                                    ' Each branch repeats the previous one with one more P
                                    ' segment, from one segment for parano 1 up to five for parano
                                    ' 5.
                                    If parano = 1 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 2 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 3 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 4 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , P4(" & rsparanos.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para4").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 5 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , P4(" & rsparanos.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para4").Value) & " , P5(" & rsparanos.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para5").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    End If

                                Else

                                    ' These branches mirror the ones above, with mainqty negated
                                    ' before formatting.
                                    If parano = 1 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value * -1, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 2 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value * -1, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 3 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value * -1, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 4 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , P4(" & rsparanos.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para4").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value * -1, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    ElseIf parano = 5 Then
                                        LvItmLst(4) = "P1(" & rsparanos.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para1").Value) & " , P2(" & rsparanos.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para2").Value) & " , P3(" & rsparanos.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para3").Value) & " , P4(" & rsparanos.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para4").Value) & " , P5(" & rsparanos.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsparam.Fields("para5").Value) & " , Qty : " & Format_Precision(rsparam.Fields("mainqty").Value * -1, 2) & "(" & rsparam.Fields("munit").Value & ")"
                                    End If

                                End If

                                LvItmLst(5) = ""
                                LvItmLst(6) = ""
                                If ReportFilters(5) = "Y" Then
                                    LvItmLst(7) = ""
                                    LvItmLst(8) = ""
                                End If
                                LvItmLst(9) = ""
                                LvItmLst(10) = ""
                                If ReportFilters(5) = "Y" Then
                                    LvItmLst(11) = ""
                                    LvItmLst(12) = ""
                                End If
                                lvitm = New ListViewItem(LvItmLst)
                                lvitm.ForeColor = Drawing.Color.Chocolate
                                MastList.Items.Add(lvitm)

                                rsparam.MoveNext()

                            Loop
                        End If

                        rsparanos.MoveNext()

                    Loop

                End If

                'mrp wise

                If ReportFilters(9) = "Y" Then

                    ' MRP details come from itemmrpwisedetails for the item, vchtype 6, the
                    ' voucher and the date range. They use the same green heading and chocolate
                    ' lines as the other detail blocks.
                    Dim sqlmrp As String
                    sqlmrp = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & 6 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                    sqlmrp = sqlmrp & " and dated >= " & FormatDateTime(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateTime(ReportFilters(2), 0, False) & " "

                    Dim rsmrp As New ADODB.Recordset
                    rsmrp = QueryExecutor.RunSqlQueryReturn(sqlmrp, 1)

                    LvItmLst(0) = ""
                    LvItmLst(1) = ""
                    LvItmLst(2) = ""
                    LvItmLst(3) = ""
                    LvItmLst(4) = ""
                    LvItmLst(5) = ""
                    LvItmLst(6) = ""
                    LvItmLst(7) = ""
                    LvItmLst(8) = ""
                    LvItmLst(9) = ""
                    LvItmLst(10) = ""

                    If rsmrp.RecordCount > 0 Then
                        LvItmLst(0) = ""
                        LvItmLst(1) = ""
                        LvItmLst(2) = ""
                        LvItmLst(3) = ""
                        LvItmLst(4) = "***** MRP wise details *****"
                        LvItmLst(5) = ""
                        LvItmLst(6) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(7) = ""
                            LvItmLst(8) = ""
                        End If
                        LvItmLst(9) = ""
                        LvItmLst(10) = ""
                        If ReportFilters(5) = "Y" Then
                            LvItmLst(11) = ""
                            LvItmLst(12) = ""
                        End If
                        lvitm = New ListViewItem(LvItmLst)
                        lvitm.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(lvitm)
                    End If

                    Do Until rsmrp.EOF

                        If rsmrp.Fields("vchtype").Value <> 0 Then

                            LvItmLst(0) = ""
                            LvItmLst(1) = ""
                            LvItmLst(2) = ""
                            LvItmLst(3) = ""

                            ' A negative mainqty is negated for display, and so is v3. v3 is
                            ' appended only when filter 5 is "Y". Example: mainqty -2 with filter
                            ' 5 "N" gives "MRP:" plus the mrp value, spacing and
                            ' Format_Precision(2, 2).
                            If rsmrp.Fields("mainqty").Value >= 0 Then

                                If ReportFilters(5) = "Y" Then
                                    LvItmLst(4) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("v3").Value, 2)
                                Else
                                    LvItmLst(4) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("mainqty").Value, 2)
                                End If

                            Else

                                If ReportFilters(5) = "Y" Then
                                    LvItmLst(4) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("v3").Value * -1, 2)
                                Else
                                    LvItmLst(4) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & Format_Precision(rsmrp.Fields("mainqty").Value * -1, 2)
                                End If

                            End If

                            LvItmLst(5) = ""
                            LvItmLst(6) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(7) = ""
                                LvItmLst(8) = ""
                            End If
                            LvItmLst(9) = ""
                            LvItmLst(10) = ""
                            If ReportFilters(5) = "Y" Then
                                LvItmLst(11) = ""
                                LvItmLst(12) = ""
                            End If
                            lvitm = New ListViewItem(LvItmLst)
                            lvitm.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(lvitm)

                        End If

                        rsmrp.MoveNext()

                    Loop

                End If

                'mrp

            Else

                ' The marker cell is skipped without a star. The line then shows the date, the
                ' voucher number and "Cancelled" and leaves every other fixed column blank.
                If ReportFilters(12) = "Y" Then
                    LvItmIndx = LvItmIndx + 1
                End If

                If AppGlobals.Comp_CompanyDateType = VoucherDateType Then
                    LvItmLst(LvItmIndx) = VoucherDate(rs.Fields("dated").Value)
                Else
                    LvItmLst(LvItmIndx) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = Trim(rs.Fields("vchno").Value)
                LvItmIndx = LvItmIndx + 1
                ' No footer total, optional field or Tag is written for a cancelled line, and
                ' tobedeclared1 keeps the previous voucher's code.
                LvItmLst(LvItmIndx) = "Cancelled"
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                If ReportFilters(5) = "Y" Then
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                End If
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                LvItmLst(LvItmIndx) = ""
                LvItmIndx = LvItmIndx + 1
                If ReportFilters(5) = "Y" Then
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                    LvItmLst(LvItmIndx) = ""
                    LvItmIndx = LvItmIndx + 1
                End If

                ' Cancelled lines are drawn in chocolate. They bypass the Array.Clear and all
                ' detail blocks, which run only for non-cancelled rows.
                lvitm = New ListViewItem(LvItmLst)
                lvitm.ForeColor = Drawing.Color.Chocolate
                MastList.Items.Add(lvitm)

            End If

            rs.MoveNext()
        Loop
        ' Normal completion sets the same AppGlobals flags as the early exit, hides the progress
        ' bar and lets the window repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
