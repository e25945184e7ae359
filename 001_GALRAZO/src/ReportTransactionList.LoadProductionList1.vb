' Fills a ListView with production voucher lines read through ADODB queries, steered by
' ReportFilters: series name at 0, date range at 1 and 2, master1 column names at 3 and 4, and "Y"
' flags at 5, 7 and 11. Columns are built first. A count query then sets the voucher total, and a
' second query returns tran2 lines plus cancelled tran1 headers in date order. Each line becomes a
' row whose Qty and Amount are added into Throw_Total_Footer at that column's index, followed by
' coloured serial, batch, parameter and MRP sub-rows. AppGlobals.reportAbort is read on every row
' and set on completion.
Imports ADODB

Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportReload acts as a run-once latch together with RefreshReport. The guard below returns
    ''' when both are set, and this method sets ReportReload to True before filling, so a caller
    ''' must clear it to get a fresh fill while the box is checked. Throw_Total_Footer must reach
    ''' past the highest Qty or Amount column index, since totals are written by column position. A
    ''' blank slot there is first set to 0 and then summed.
    ''' </summary>
    Sub LoadProductionList1(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim VchSeries As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim Master1 As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ExecuteQueryObject As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim BusinessLogics As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Compared with AppGlobals.Comp_CompanyDateType wherever a date is shown. When they are
        ' equal, dates go through EngToOtherDate; otherwise they are formatted day-month-year with
        ' two-digit day and month.
        Const EngMonths As String = CompanyDateTypeAD
        ' Loaded only when one named series is chosen, and read only under that same condition
        ' when the caption columns are built.
        Dim tmpVchSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Both conditions must hold to skip the run. The early exit performs the same closing
        ' steps as the end of the method, so the grid keeps whatever it showed before and only the
        ' progress bar is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Assigned the number -1 on the next line, which becomes the text "-1" by implicit
        ' conversion. It is spliced unquoted into "seriescode in (...)" clauses, so whatever
        ' replaces it must be a comma-separated list of numeric series codes. When the tag series
        ' group option is off, it is never used.
        Dim tagseriesgroup As String
        tagseriesgroup = -1
        If BusinessLogics.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim TSG As ADODB.Recordset
            TSG = New ADODB.Recordset
            TSG.CursorLocation = CursorLocationEnum.adUseClient
            Dim SQLQuery1 As String
            ' Reads p1 from the first master1 row of type 51 whose code is the configured group.
            ' If no row comes back, tagseriesgroup keeps "-1" and the later IN clauses only match
            ' series code -1.
            SQLQuery1 = "select top 1 p1 from master1  where mastertype=51 and code =" & BusinessLogics.GeneralDetails.TagSeriesGroup & " "
            TSG = ExecuteQueryObject.RunSqlQueryReturn(SQLQuery1, 1)
            If TSG.RecordCount > 0 Then
                ' The p1 text is copied as is and later placed inside parentheses, so its own
                ' content decides which series codes all four query parts accept.
                tagseriesgroup = TSG.Fields("p1").Value
            End If
        End If
        ' Twenty switches, one per optional field column, all False unless the chosen series sets
        ' them below.
        Dim StrOP1 As Boolean = False
        Dim StrOP2 As Boolean = False
        Dim StrOP3 As Boolean = False
        Dim StrOP4 As Boolean = False
        Dim StrOP5 As Boolean = False
        Dim StrOP6 As Boolean = False
        Dim StrOP7 As Boolean = False
        Dim StrOP8 As Boolean = False
        Dim StrOP9 As Boolean = False
        Dim StrOP10 As Boolean = False
        Dim StrOP11 As Boolean = False
        Dim StrOP12 As Boolean = False
        Dim StrOP13 As Boolean = False
        Dim StrOP14 As Boolean = False
        Dim StrOP15 As Boolean = False
        Dim StrOP16 As Boolean = False
        Dim StrOP17 As Boolean = False
        Dim StrOP18 As Boolean = False
        Dim StrOP19 As Boolean = False
        Dim StrOP20 As Boolean = False
        ' With "--All Series--" none of the switches are set and tmpVchSeriesConfig stays
        ' unloaded. The caption columns then use the generic Op1 to Op20 headings instead.
        If ReportFilters.Item(0) <> "--All Series--" Then
            tmpVchSeriesConfig = VchSeries.LoadVoucherSeriesConfig(Master1.MasterSeriesName2Code(ReportFilters.Item(0), BillPrefixes.ProductionVoucher), "OptionalWindow", 0)
            ' OptFld N switches on flags 1 through N, giving one column per configured field.
            ' Example: OptFld = 3 sets StrOP1, StrOP2 and StrOP3, so three caption columns are
            ' added from udtMasterOptionalFld(0) to udtMasterOptionalFld(2). Zero, a negative
            ' value or anything above 20 matches no branch and leaves all twenty flags False.
            If tmpVchSeriesConfig.OptFld = 1 Then
                StrOP1 = True
            ElseIf tmpVchSeriesConfig.OptFld = 2 Then
                StrOP1 = True
                StrOP2 = True
            ElseIf tmpVchSeriesConfig.OptFld = 3 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
            ElseIf tmpVchSeriesConfig.OptFld = 4 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
            ElseIf tmpVchSeriesConfig.OptFld = 5 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
            ElseIf tmpVchSeriesConfig.OptFld = 6 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
            ElseIf tmpVchSeriesConfig.OptFld = 7 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
            ElseIf tmpVchSeriesConfig.OptFld = 8 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
            ElseIf tmpVchSeriesConfig.OptFld = 9 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
            ElseIf tmpVchSeriesConfig.OptFld = 10 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
            ElseIf tmpVchSeriesConfig.OptFld = 11 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
            ElseIf tmpVchSeriesConfig.OptFld = 12 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
            ElseIf tmpVchSeriesConfig.OptFld = 13 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
            ElseIf tmpVchSeriesConfig.OptFld = 14 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
            ElseIf tmpVchSeriesConfig.OptFld = 15 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
            ElseIf tmpVchSeriesConfig.OptFld = 16 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
                StrOP16 = True
            ElseIf tmpVchSeriesConfig.OptFld = 17 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
                StrOP16 = True
                StrOP17 = True
            ElseIf tmpVchSeriesConfig.OptFld = 18 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
                StrOP16 = True
                StrOP17 = True
                StrOP18 = True
            ElseIf tmpVchSeriesConfig.OptFld = 19 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
                StrOP16 = True
                StrOP17 = True
                StrOP18 = True
                StrOP19 = True
            ElseIf tmpVchSeriesConfig.OptFld = 20 Then
                StrOP1 = True
                StrOP2 = True
                StrOP3 = True
                StrOP4 = True
                StrOP5 = True
                StrOP6 = True
                StrOP7 = True
                StrOP8 = True
                StrOP9 = True
                StrOP10 = True
                StrOP11 = True
                StrOP12 = True
                StrOP13 = True
                StrOP14 = True
                StrOP15 = True
                StrOP16 = True
                StrOP17 = True
                StrOP18 = True
                StrOP19 = True
                StrOP20 = True
            End If
        End If
        ' Set before any row is added. Even a run stopped by reportAbort therefore leaves the
        ' latch set, and the next call with RefreshReport checked returns at the top.
        ReportReload = True
        LableHading.Text = "List of Production Vouchers"
        ' Columns and rows are both cleared because the column set changes with the flags. The
        ' slot numbers used for ListArr and Throw_Total_Footer assume only the columns added
        ' below.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        ' Hold the vchcode of the last consumed line and of the last generated line. The starting
        ' value is assigned from a string and converted to Double. It only has to differ from
        ' every real vchcode, so that the first line of each kind opens a voucher header.
        Dim CurTran, PrevTran As Double
        CurTran = "99999999999.99"
        PrevTran = "99999999999.99"

        ' The column order fixed here must match the ListArr slot order used for each row: 0 Date,
        ' 1 Vch No, 2 Type, 3 Location, then the optional tax number, Item Name, Qty, Unit, the
        ' optional Price and Amount, and the optional fields. Example with flag 7 off and flag 5
        ' on: Item Name is 4, Qty 5, Unit 6, Price 7 and Amount 8.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 330, HorizontalAlignment.Left)
        ' Flag 7 adds one tax number column whose heading depends on the company country. Its cell
        ' is filled from master1.t10 of the party in both line branches of the row loop.
        If ReportFilters.Item(7) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If (ReportFilters.Item(5)) = "N" And (ReportFilters.Item(7)) = "N" And ReportFilters.Item(5) = "N" And ReportFilters.Item(7) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Flag 5 adds Price and Amount. The same flag also turns on the serial number and
        ' parameter sub-rows, and the display of cancelled vouchers further down.
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Flag 11 adds the optional field columns. The row loop writes twenty slots from
        ' vchotherinfo whenever a row exists there. With OptFld = 3, only op1 to op3 fall under a
        ' heading and the rest sit in slots past the last column.
        If ReportFilters.Item(11) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If StrOP1 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(0).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP2 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(1).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP3 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(2).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP4 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(3).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP5 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(4).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP6 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(5).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP7 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(6).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP8 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(7).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP9 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(8).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP10 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(9).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP11 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(10).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP12 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(11).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP13 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(12).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP14 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(13).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP15 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(14).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP16 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(15).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP17 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(16).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP18 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(17).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP19 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(18).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
                If StrOP20 = True Then
                    MastList.Columns.Add(tmpVchSeriesConfig.udtMasterOptionalFld(19).Caption, 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                ' With all series selected, no series captions are loaded, so twenty generic
                ' headings are added in the same order as the op1 to op20 values written for each
                ' row.
                MastList.Columns.Add("Op1", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, System.Windows.Forms.HorizontalAlignment.Right)

                MastList.Columns.Add("Op11", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, System.Windows.Forms.HorizontalAlignment.Right)

            End If
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called after the last column is added, so it receives the complete column set for this
        ' run under the key ProductionList.
        FormatReportListLayout("ProductionList", MastList)

        ' Holds one row of cell texts, with 201 slots, all cleared at the start of each row. The
        ' ListViewItem receives every slot, and slots beyond the defined columns are not displayed.
        Dim ListArr(200) As String
        ' Gtot is the voucher total from the count query below. Gtot1 counts consumed-line voucher
        ' headers as they are emitted. Both go into every main row's Tag.
        Dim Gtot1, Gtot As Int64
        Gtot = 0
        Gtot1 = 0
        Dim SqlQuery As String

        Dim rsEntryNos As New ADODB.Recordset
        ' Counts vouchers rather than lines: tran2 lines grouped by vchcode, plus cancelled tran1
        ' vouchers grouped by vchcode. UNION ALL keeps a code once for each part it appears in.
        ' Example: vouchers 10 and 11 with lines in tran2, plus cancelled voucher 12 found only in
        ' tran1, give entryno 3.
        SqlQuery = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " _
                 & " and vchtype=" & BillPrefixes.ProductionVoucher & " "
        ' The series filter is repeated in all four query parts with the same rule. A named series
        ' becomes an equality on its code. All series either adds the tag group list or adds no
        ' series filter at all.
        If ReportFilters.Item(0) = "--All Series--" Then
            If BusinessLogics.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery = SqlQuery & " and seriescode in (" & tagseriesgroup & ") "
            End If
        Else
            SqlQuery = SqlQuery & " and seriescode = " & Master1.MasterSeriesName2Code(ReportFilters.Item(0), BillPrefixes.ProductionVoucher) & "  "
        End If
        ' The mydateformat result is spliced directly after the dated comparisons, so it must be a
        ' literal the database accepts. Both bounds are inclusive, and the same pair is reused in
        ' every detail query below.
        SqlQuery = SqlQuery & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "
        SqlQuery = SqlQuery & "  group by vchcode "
        SqlQuery = SqlQuery & " union all "
        SqlQuery = SqlQuery & " select vchcode from tran1 where vchtype=" & BillPrefixes.ProductionVoucher & " and cancelled<>0"
        If ReportFilters.Item(0) = "--All Series--" Then
            If BusinessLogics.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery = SqlQuery & " and seriescode in (" & tagseriesgroup & ") "
            End If
        Else
            SqlQuery = SqlQuery & " and seriescode = " & Master1.MasterSeriesName2Code(ReportFilters.Item(0), BillPrefixes.ProductionVoucher) & "  "
        End If
        SqlQuery = SqlQuery & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "
        SqlQuery = SqlQuery & "  group by vchcode ) as v  "
        rsEntryNos = ExecuteQueryObject.RunSqlQueryReturn(SqlQuery, 1)
        ' If the count returns no row, Gtot stays 0 and every Tag carries 0 as its last value.
        If rsEntryNos.RecordCount > 0 Then
            Gtot = rsEntryNos.Fields("entryno").Value
        End If

        ' The first part returns one row per tran2 line. It looks up the cancel flag from the
        ' line's tran1 header, and uses correlated subqueries for the party through v80, the item,
        ' the unit code, the MC name through mastercode2 and the tax number. ReportFilters items 3
        ' and 4 are spliced in as the master1 column to show for party and item.
        SqlQuery = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        SqlQuery = SqlQuery & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.v80)) as partyName,"
        SqlQuery = SqlQuery & " (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        SqlQuery = SqlQuery & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        SqlQuery = SqlQuery & "   (select t10 from master1 where code = tran2.v80) as gstno,"
        SqlQuery = SqlQuery & " v1  as qty , v43 as price,v151  as amount"
        SqlQuery = SqlQuery & " from tran2 "
        SqlQuery = SqlQuery & " where trantype=1  and vchtype=" & BillPrefixes.ProductionVoucher & " "
        If ReportFilters.Item(0) = "--All Series--" Then
            If BusinessLogics.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery = SqlQuery & " and seriescode in (" & tagseriesgroup & ") "
            End If
        Else
            SqlQuery = SqlQuery & " and seriescode = " & Master1.MasterSeriesName2Code(ReportFilters.Item(0), BillPrefixes.ProductionVoucher) & "  "
        End If
        SqlQuery = SqlQuery & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "
        SqlQuery = SqlQuery & " "
        SqlQuery = SqlQuery & " union all "
        ' The second part adds one row per cancelled tran1 voucher, with zero item, quantity and
        ' amounts, so cancelled vouchers appear even without lines. Its column list must keep the
        ' same order and count as the first part for UNION ALL to line up.
        SqlQuery = SqlQuery & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
        SqlQuery = SqlQuery & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
        SqlQuery = SqlQuery & " '0' as itemName ,0 as unit,"
        SqlQuery = SqlQuery & " (select name from master1 where code=tran1.v2) as MC,"
        SqlQuery = SqlQuery & "   (select t10 from master1 where code = tran1.v1) as gstno,"
        SqlQuery = SqlQuery & " 0 as qty , 0 as price,0  as amount"
        SqlQuery = SqlQuery & " from tran1 "
        SqlQuery = SqlQuery & " where vchtype=" & BillPrefixes.ProductionVoucher & " and cancelled<>0"
        If ReportFilters.Item(0) = "--All Series--" Then
            If BusinessLogics.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery = SqlQuery & " and seriescode in (" & tagseriesgroup & ") "
            End If
        Else
            SqlQuery = SqlQuery & " and seriescode = " & Master1.MasterSeriesName2Code(ReportFilters.Item(0), BillPrefixes.ProductionVoucher) & "  "
        End If
        SqlQuery = SqlQuery & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "
        ' Ordering by dated, then vchno, then vchcode places rows with the same date, number and
        ' code next to each other. The CurTran and PrevTran header logic relies on that grouping.
        SqlQuery = SqlQuery & "  order by dated,vchno,vchcode "
        Dim rsList As New ADODB.Recordset
        rsList = ExecuteQueryObject.RunSqlQueryReturn(SqlQuery, 1)

        Dim tmp As String
        tmp = ""
        ' Lbl_Header4 and Lbl_Header5 are assigned right after this call, so the texts set here
        ' are the ones that remain for this run.
        Call AssignFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        If AppGlobals.Comp_CompanyDateType = EngMonths Then
            Lbl_Header5.Text = "From : " & EngToOtherDate(CDate(ReportFilters.Item(1))) & " To : " & EngToOtherDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        Dim indx As Double
        Dim ChkIndx1 As Int64

        ' The bar value is the current row number over RecordCount, scaled to 100. Example: with 4
        ' rows the bar reads 25, 50, 75 and then 100. With no rows the loop body never runs, so no
        ' division takes place.
        ProgressCounter = 1
        Do While Not (rsList.EOF)
            ' reportAbort is not cleared in this method, so it must be False on entry or the loop
            ' stops on its first row. Leaving here skips the closing steps after the loop.
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = ProgressCounter / rsList.RecordCount * 100
            ProgressCounter = ProgressCounter + 1

            ' Every slot is emptied per record so a main row cannot show cells left from the
            ' previous record or its sub-rows.
            ListArr(0) = ""
            ListArr(1) = ""
            ListArr(2) = ""
            ListArr(3) = ""
            ListArr(4) = ""
            ListArr(5) = ""
            ListArr(6) = ""
            ListArr(7) = ""
            ListArr(8) = ""
            ListArr(9) = ""
            ListArr(10) = ""
            For ClearIndex As Integer = 11 To UBound(ListArr)
                ListArr(ClearIndex) = ""
            Next

            indx = 0

            ' Rows with a nonzero cancel flag take the Else branch, whether they came from a tran2
            ' line or a cancelled tran1 header. They never reach the totals.
            If rsList.Fields("cancel").Value = 0 Then
                ' A negative quantity marks a consumed line; zero or positive marks a generated
                ' one. Each kind tracks its own last voucher code, so one voucher can show both a
                ' Consumed MC header and a Generated MC header.
                If rsList.Fields("qty").Value < 0 Then
                    ' On the first consumed line of a voucher, Gtot1 rises and the date, number
                    ' and type are written. Example: consumed lines from vouchers 7, 7 and 9 give
                    ' Gtot1 values 1, 1 and 2, with headers on the first and third rows.
                    If CurTran <> rsList.Fields("vchcode").Value Then
                        Gtot1 = Gtot1 + 1
                        If AppGlobals.Comp_CompanyDateType = EngMonths Then
                            ListArr(0) = EngToOtherDate(CDate(rsList.Fields("dated").Value))
                        Else
                            ListArr(0) = Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ListArr(1) = Trim(rsList.Fields("vchno").Value)
                        ListArr(2) = "Consumed MC"
                        indx = 3
                        ' For consumed lines, Location shows the master1 name of mastercode2. It
                        ' is appended to an empty string so a Null becomes empty text.
                        ListArr(indx) = rsList.Fields("MC").Value & ""
                        indx = indx + 1
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(rsList.Fields("gstno").Value) = False Then
                                ListArr(indx) = rsList.Fields("gstno").Value
                                indx = indx + 1
                            Else
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                        End If
                    Else
                        ' Later consumed lines of the same voucher leave date, number and type
                        ' empty, and put a single space in Location and in the tax number slot.
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        indx = 3
                        ListArr(indx) = " "
                        indx = indx + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                    End If
                    ' Updated on every consumed line, so only a change of vchcode between consumed
                    ' lines opens a new header.
                    CurTran = rsList.Fields("vchcode").Value
                    ListArr(indx) = rsList.Fields("itemName").Value
                    ChkIndx1 = indx
                    indx = indx + 1
                    ' Consumed quantities are stored negative and shown positive, passed through
                    ' NumDecPoint with the inventory quantity decimals.
                    ListArr(indx) = NumDecPoint(rsList.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                    ' The footer slot at the Qty column index is primed with 0 when blank, then
                    ' the positive quantity is added. Consumed and generated quantities therefore
                    ' sum together. Example: a slot holding 10 and a line of -3 becomes
                    ' ModNumber(13, 2).
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = ModNumber(CDbl(Throw_Total_Footer(indx)) + CDbl(rsList.Fields("qty").Value * -1), 2)
                    indx = indx + 1
                    ' The unit cell converts the item's master1.v1 code to a name through
                    ' MasterCode2Name.
                    ListArr(indx) = Master1.MasterCode2Name(rsList.Fields("unit").Value)
                    indx = indx + 1
                    ' Price and Amount go into the two slots right after Unit. Amount is totalled
                    ' in Throw_Total_Footer the same way as Qty, at its own column index.
                    If ReportFilters.Item(5) = "Y" Then
                        ListArr(indx) = ModNumber(rsList.Fields("price").Value, InventorySettings.ItemPriceDecimal)
                        indx = indx + 1
                        ListArr(indx) = ModNumber(rsList.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                        Throw_Total_Footer(indx) = ModNumber(CDbl(Throw_Total_Footer(indx)) + CDbl(rsList.Fields("amount").Value), 2)
                        indx = indx + 1
                    End If
                    ' Reads vchotherinfo once per line, so every line of a voucher repeats the
                    ' same twenty values. If no row exists, the slots keep the empty strings set
                    ' at the top of the loop.
                    If ReportFilters.Item(11) = "Y" Then
                        Dim OpSQL As String
                        Dim rsOp As New ADODB.Recordset
                        OpSQL = "select * from vchotherinfo where vchcode=" & rsList.Fields("vchcode").Value & ""
                        rsOp = ExecuteQueryObject.RunSqlQueryReturn(OpSQL, 1)
                        If rsOp.RecordCount > 0 Then
                            ListArr(indx) = rsOp.Fields("op1").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op2").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op3").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op4").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op5").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op6").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op7").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op8").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op9").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op10").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op11").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op12").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op13").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op14").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op15").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op16").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op17").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op18").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op19").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op20").Value
                            indx = indx + 1
                        End If
                    End If
                    Dim lvItm As ListViewItem
                    lvItm = New ListViewItem(ListArr)
                    ' Tag is a semicolon list of vchcode, SeriesCode, the literal 6, Gtot1 and
                    ' Gtot, each followed by a semicolon. Example: vchcode 120, series 4, Gtot1 3
                    ' and Gtot 10 give "120;4;6;3;10;". Sub-rows added below carry no Tag.
                    lvItm.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";" & 6 & ";" & Gtot1 & ";" & Gtot & ";"
                    MastList.Items.Add(lvItm)
                Else
                    ' The first generated line of a voucher writes the date, number and Generated
                    ' MC. Unlike the consumed branch, it does not raise Gtot1, so its Tag carries
                    ' the count left by the last consumed header.
                    If PrevTran <> rsList.Fields("vchcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = EngMonths Then
                            ListArr(0) = EngToOtherDate(CDate(rsList.Fields("dated").Value))
                        Else
                            ListArr(0) = Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ListArr(1) = Trim(rsList.Fields("vchno").Value)
                        ListArr(2) = "Generated MC"
                        indx = 3
                        ' Generated lines show the party from tran2.v80 in Location, and a Null
                        ' party is written as empty text.
                        If IsDBNull(rsList.Fields("partyName").Value) = False Then
                            ListArr(indx) = rsList.Fields("partyName").Value
                            indx = indx + 1
                        Else
                            ListArr(indx) = ""
                            indx = indx + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(rsList.Fields("gstno").Value) = False Then
                                ListArr(indx) = rsList.Fields("gstno").Value
                                indx = indx + 1
                            Else
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                        End If

                    Else
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        indx = 3
                        ListArr(indx) = " "
                        indx = indx + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If

                    End If
                    ' Updated on every generated line, independently of CurTran, so consumed lines
                    ' never reset the generated header check.
                    PrevTran = rsList.Fields("vchcode").Value
                    ListArr(indx) = rsList.Fields("itemName").Value
                    ChkIndx1 = indx
                    indx = indx + 1
                    ' Generated quantities are shown and totalled as stored, without the sign
                    ' change used for consumed lines.
                    ListArr(indx) = NumDecPoint(rsList.Fields("qty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                    Throw_Total_Footer(indx) = ModNumber(CDbl(Throw_Total_Footer(indx)) + CDbl(rsList.Fields("qty").Value), 2)
                    indx = indx + 1
                    ListArr(indx) = Master1.MasterCode2Name(rsList.Fields("unit").Value)
                    indx = indx + 1
                    If ReportFilters.Item(5) = "Y" Then
                        ListArr(indx) = ModNumber(rsList.Fields("price").Value, InventorySettings.ItemPriceDecimal)
                        indx = indx + 1
                        ListArr(indx) = ModNumber(rsList.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(indx))) = 0 Then Throw_Total_Footer(indx) = 0
                        Throw_Total_Footer(indx) = ModNumber(CDbl(Throw_Total_Footer(indx)) + CDbl(rsList.Fields("amount").Value), 2)
                        indx = indx + 1
                    End If
                    If ReportFilters.Item(11) = "Y" Then
                        Dim OpSQL As String
                        Dim rsOp As New ADODB.Recordset
                        OpSQL = "select * from vchotherinfo where vchcode=" & rsList.Fields("vchcode").Value & ""
                        rsOp = ExecuteQueryObject.RunSqlQueryReturn(OpSQL, 1)
                        If rsOp.RecordCount > 0 Then
                            ListArr(indx) = rsOp.Fields("op1").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op2").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op3").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op4").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op5").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op6").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op7").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op8").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op9").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op10").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op11").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op12").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op13").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op14").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op15").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op16").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op17").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op18").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op19").Value
                            indx = indx + 1
                            ListArr(indx) = rsOp.Fields("op20").Value
                            indx = indx + 1
                        End If
                    End If
                    Dim lvItm As ListViewItem
                    lvItm = New ListViewItem(ListArr)
                    lvItm.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";" & 6 & ";" & Gtot1 & ";" & Gtot & ";"
                    MastList.Items.Add(lvItm)

                End If
                ' Serial number sub-rows are tied to flag 5. The query selects this line's item
                ' and voucher under voucher type 6 within the report dates. A green heading row
                ' appears only when at least one row comes back.
                If ReportFilters.Item(5) = "Y" Then
                    Dim sqlBatchDet As String
                    sqlBatchDet = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 6 & " and vchcode=" & rsList.Fields("vchcode").Value & ""
                    sqlBatchDet = sqlBatchDet & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "

                    Dim rsBatch As New ADODB.Recordset
                    rsBatch = ExecuteQueryObject.RunSqlQueryReturn(sqlBatchDet, 1)
                    If rsBatch.RecordCount > 0 Then
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        ' Cells are padded so the heading text lands under Item Name. With flags 7
                        ' and 5 both on, slots 3 and 4 hold spaces and the text goes to slot 5,
                        ' which is Item Name's index in that layout. With flag 7 off, the text
                        ' goes to slot 4.
                        indx = 3
                        If ReportFilters.Item(7) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        ListArr(indx) = "***** serial no. wise details *****"
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                        End If
                        Dim lvItm As ListViewItem
                        lvItm = New ListViewItem(ListArr)
                        lvItm.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(lvItm)
                    End If

                    Do While Not (rsBatch.EOF)
                        ' Rows with vchtype 0 are skipped, and each remaining row is drawn in
                        ' chocolate.
                        If rsBatch.Fields("vchtype").Value <> 0 Then
                            ListArr(0) = ""
                            ListArr(1) = ""
                            ListArr(2) = ""
                            indx = 3
                            If ReportFilters.Item(7) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If

                            ' Negative stored quantities and values are negated, so the text
                            ' always shows magnitudes. Example: serial S1 with mainqty -2 and v3
                            ' -150 shows S1, then ModNumber of 2, then ModNumber of 150, with a
                            ' block of seven spaces between each part.
                            If rsBatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = rsBatch.Fields("serialno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ModNumber(rsBatch.Fields("v3").Value, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = rsBatch.Fields("serialno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value, 2)
                                    indx = indx + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = rsBatch.Fields("serialno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ModNumber(rsBatch.Fields("v3").Value * -1, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = rsBatch.Fields("serialno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value * -1, 2)
                                    indx = indx + 1
                                End If
                            End If

                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = ""
                                indx = indx + 1
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                            Dim lvItm As ListViewItem
                            lvItm = New ListViewItem(ListArr)
                            lvItm.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(lvItm)
                        End If
                        rsBatch.MoveNext()
                    Loop
                End If

                ' Batch sub-rows are tied to flag 7 and follow the serial row pattern. The item is
                ' matched against batchdetails.mastercode2 rather than itemcode.
                If ReportFilters.Item(7) = "Y" Then
                    Dim sqlBatchDet As String
                    sqlBatchDet = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 6 & " and vchcode=" & rsList.Fields("vchcode").Value & ""
                    sqlBatchDet = sqlBatchDet & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "

                    Dim rsBatch As New ADODB.Recordset
                    rsBatch = ExecuteQueryObject.RunSqlQueryReturn(sqlBatchDet, 1)
                    If rsBatch.RecordCount > 0 Then
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        indx = 3
                        If ReportFilters.Item(7) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        ListArr(indx) = "***** Batch no. wise details *****"
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                        End If
                        Dim lvItm As ListViewItem
                        lvItm = New ListViewItem(ListArr)
                        lvItm.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(lvItm)
                    End If

                    Do While Not (rsBatch.EOF)
                        If rsBatch.Fields("vchtype").Value <> 0 Then
                            ListArr(0) = ""
                            ListArr(1) = ""
                            ListArr(2) = ""
                            indx = 3
                            If ReportFilters.Item(7) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If

                            ' Same sign rule as the serial rows: the batch quantity and value are
                            ' shown as magnitudes.
                            If rsBatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ModNumber(rsBatch.Fields("v3").Value, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value, 2)
                                    indx = indx + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ModNumber(rsBatch.Fields("v3").Value * -1, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & ModNumber(rsBatch.Fields("mainqty").Value * -1, 2)
                                    indx = indx + 1
                                End If
                            End If

                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = ""
                                indx = indx + 1
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                            Dim lvItm As ListViewItem
                            lvItm = New ListViewItem(ListArr)
                            lvItm.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(lvItm)
                        End If
                        rsBatch.MoveNext()
                    Loop
                End If

                ' Parameter sub-rows are tied to flag 5. The record of the item's parent group
                ' decides which parameterconfig rows supply the labels and how many parameters
                ' each line spells out.
                If ReportFilters.Item(5) = "Y" Then
                    Dim ItemGrp As MasterConfig.udtMasterItemGrp
                    Dim ParaT As String
                    Dim RsSQL As String
                    Dim NoofPara As Object
                    ItemGrp = MasterSettings.LoadItemGrpMaster(Master1.MasterCode2ParGrpCode(rsList.Fields("mastercode1").Value))
                    ' A ParameterConfigType of 0 reads the configuration stored under itemgrpcode
                    ' -1. Any other value reads the configuration for the item's own parent group.
                    If ItemGrp.ParameterConfigType = 0 Then
                        ParaT = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ParaT = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")"
                    End If

                    Dim prsBatch As New ADODB.Recordset
                    prsBatch = ExecuteQueryObject.RunSqlQueryReturn(ParaT, 1)
                    ' For every configuration row, the item's parameter detail lines for this
                    ' voucher are queried again. Each configuration row therefore adds its own
                    ' heading and detail rows when details exist.
                    Do While Not (prsBatch.EOF)
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        ListArr(3) = ""
                        ListArr(4) = ""
                        ListArr(5) = ""
                        ListArr(6) = ""
                        ListArr(7) = ""
                        ListArr(8) = ""
                        ' NoofPara picks how many of para1 to para5 are named. Example: NoofPara
                        ' 2, with labels Size and Colour and codes naming L and Red, gives
                        ' "P1(Size) : L , P2(Colour) : Red , Qty : " followed by the quantity and
                        ' "(Pcs)". Values outside 1 to 5 write no text, and the following blank
                        ' cells move into that slot.
                        NoofPara = prsBatch.Fields("numberofparameter").Value
                        ' munit is the master1 name of the item's v1 unit code, the same on every
                        ' detail row of the item.
                        RsSQL = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsList.Fields("mastercode1").Value & ""
                        RsSQL = RsSQL & " and vchcode=" & rsList.Fields("Vchcode").Value & " and vchtype=" & 6 & ""
                        RsSQL = RsSQL & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "
                        Dim rsBc As New ADODB.Recordset
                        rsBc = ExecuteQueryObject.RunSqlQueryReturn(RsSQL, 1)
                        If rsBc.RecordCount > 0 Then
                            ListArr(0) = ""
                            ListArr(1) = ""
                            ListArr(2) = ""
                            indx = 3
                            If ReportFilters.Item(7) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If
                            ListArr(indx) = "***** Parameters wise details *****"
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = ""
                                indx = indx + 1
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                            Dim lvItm As ListViewItem
                            lvItm = New ListViewItem(ListArr)
                            lvItm.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(lvItm)
                            Do While Not (rsBc.EOF)
                                ListArr(0) = ""
                                ListArr(1) = ""
                                ListArr(2) = ""
                                indx = 3
                                If ReportFilters.Item(7) = "Y" Then
                                    ListArr(indx) = " "
                                    indx = indx + 1
                                End If
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = " "
                                    indx = indx + 1
                                End If
                                ' Negative parameter quantities are shown negated, matching the
                                ' serial and batch rows.
                                If rsBc.Fields("mainqty").Value >= 0 Then
                                    If NoofPara = 1 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 2 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 3 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 4 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , P4(" & prsBatch.Fields("p4").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para4").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 5 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , P4(" & prsBatch.Fields("p4").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para4").Value) & " , P5(" & prsBatch.Fields("p5").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para5").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    End If
                                Else
                                    If NoofPara = 1 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value * -1, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 2 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value * -1, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 3 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value * -1, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 4 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , P4(" & prsBatch.Fields("p4").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para4").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value * -1, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    ElseIf NoofPara = 5 Then
                                        ListArr(indx) = "P1(" & prsBatch.Fields("p1").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para1").Value) & " , P2(" & prsBatch.Fields("p2").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para2").Value) & " , P3(" & prsBatch.Fields("p3").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para3").Value) & " , P4(" & prsBatch.Fields("p4").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para4").Value) & " , P5(" & prsBatch.Fields("p5").Value & ")" & " : " & Master1.MasterParameterCode2Name(rsBc.Fields("para5").Value) & " , Qty : " & ModNumber(rsBc.Fields("mainqty").Value * -1, 2) & "(" & rsBc.Fields("munit").Value & ")"
                                        indx = indx + 1
                                    End If
                                End If

                                ListArr(indx) = ""
                                indx = indx + 1
                                ListArr(indx) = ""
                                indx = indx + 1
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = ""
                                    indx = indx + 1
                                    ListArr(indx) = ""
                                    indx = indx + 1
                                End If
                                ' The heading row's lvItm variable is reused, but a new
                                ' ListViewItem is built for each detail row, so rows never share
                                ' one instance.
                                lvItm = New ListViewItem(ListArr)
                                lvItm.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(lvItm)
                                rsBc.MoveNext()
                            Loop
                        End If
                        prsBatch.MoveNext()
                    Loop
                End If
                ' MRP sub-rows are tied to flag 7 and follow the serial row layout, with an "MRP:"
                ' prefix before the stored mrp value.
                If ReportFilters.Item(7) = "Y" Then
                    Dim sqlMrpDet As String
                    sqlMrpDet = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 6 & " and vchcode=" & rsList.Fields("vchcode").Value & ""
                    sqlMrpDet = sqlMrpDet & " and dated >= " & mydateformat(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & mydateformat(CDate(ReportFilters.Item(2)), 0, False) & " "

                    Dim rsMrp As New ADODB.Recordset
                    rsMrp = ExecuteQueryObject.RunSqlQueryReturn(sqlMrpDet, 1)
                    If rsMrp.RecordCount > 0 Then
                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        indx = 3
                        If ReportFilters.Item(7) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = " "
                            indx = indx + 1
                        End If
                        ListArr(indx) = "***** MRP wise details *****"
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                        If ReportFilters.Item(5) = "Y" Then
                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                        End If
                        Dim lvItm As ListViewItem
                        lvItm = New ListViewItem(ListArr)
                        lvItm.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(lvItm)
                    End If

                    Do While Not (rsMrp.EOF)
                        If rsMrp.Fields("vchtype").Value <> 0 Then
                            ListArr(0) = ""
                            ListArr(1) = ""
                            ListArr(2) = ""
                            indx = 3
                            If ReportFilters.Item(7) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = " "
                                indx = indx + 1
                            End If

                            ' Same sign rule as the other sub-rows: the MRP quantity and value are
                            ' shown as magnitudes.
                            If rsMrp.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & ModNumber(rsMrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ModNumber(rsMrp.Fields("v3").Value, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & ModNumber(rsMrp.Fields("mainqty").Value, 2)
                                    indx = indx + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    ListArr(indx) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & ModNumber(rsMrp.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ModNumber(rsMrp.Fields("v3").Value * -1, 2)
                                    indx = indx + 1
                                Else
                                    ListArr(indx) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & ModNumber(rsMrp.Fields("mainqty").Value * -1, 2)
                                    indx = indx + 1
                                End If
                            End If

                            ListArr(indx) = ""
                            indx = indx + 1
                            ListArr(indx) = ""
                            indx = indx + 1
                            If ReportFilters.Item(5) = "Y" Then
                                ListArr(indx) = ""
                                indx = indx + 1
                                ListArr(indx) = ""
                                indx = indx + 1
                            End If
                            Dim lvItm As ListViewItem
                            lvItm = New ListViewItem(ListArr)
                            lvItm.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(lvItm)
                        End If
                        rsMrp.MoveNext()
                    Loop
                End If
            Else

                ' Cancelled rows appear only when flag 5 is on; otherwise the record is read and
                ' passed over. The row shows the date, the number and the word Cancelled. It has
                ' no Tag and does not change the footer totals.
                If ReportFilters.Item(5) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = EngMonths Then
                        ListArr(0) = EngToOtherDate(CDate(rsList.Fields("dated").Value))
                    Else
                        ListArr(0) = Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ListArr(1) = Trim(rsList.Fields("vchno").Value)
                    ListArr(2) = "Cancelled"
                    indx = 3
                    ListArr(indx) = ""
                    indx = indx + 1
                    ListArr(indx) = ""
                    indx = indx + 1
                    ListArr(indx) = ""
                    indx = indx + 1
                    ListArr(indx) = ""
                    indx = indx + 1
                    ListArr(indx) = ""
                    indx = indx + 1
                    If ReportFilters.Item(5) = "Y" Then
                        ListArr(indx) = ""
                        indx = indx + 1
                        ListArr(indx) = ""
                        indx = indx + 1
                    End If
                    Dim lvItm As ListViewItem
                    lvItm = New ListViewItem(ListArr)
                    lvItm.ForeColor = System.Drawing.Color.Chocolate
                    MastList.Items.Add(lvItm)
                End If

            End If
            ' Advancing only after all sub-queries for the line keeps each line's sub-rows
            ' directly below it.
            rsList.MoveNext()
        Loop
        ' The closing steps match the early exit at the top: both flags become True and the
        ' progress bar is hidden. DoEvents then lets pending UI messages run before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
