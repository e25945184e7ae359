' Builds a purchase return register in a ListView from tran2 voucher lines of voucher type 10 with
' trantype 1 or 1001, filtered by item selection, sales type, series and an inclusive date range,
' all read from ReportFilters. The method first lays out the columns. Their set and order depend
' on the location, price/amount and optional-field switches. It then runs one grouped detail query
' and turns each row into a list item, adding quantity, price and amount into Throw_Total_Footer
' at the same column index the cell uses. Under each line it can add serial, batch, parameter and
' MRP sub-rows from their own tables, reusing one row buffer. Progress, abort and redraw go
' through shared AppGlobals flags, the progress bar and BeginUpdate/EndUpdate, and every path ends
' at the ReportEnd label.
Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position. (0) is the item selection mode: ONE, ALL, GROUP, SELECTED
    ''' or CATEGORY. (1) is a group name and (2) is an item or category name. (3) and (4) are the
    ''' sales-type mode and name. (5) is the series name. (6) and (7) are the from and to dates,
    ''' parsed with CDate. (8) is the master1 column used for the item name. (9) adds the location
    ''' column, (10) price and amount, (11) serial rows, (12) batch rows, (13) parameter rows, (14)
    ''' MRP rows and (16) optional fields, each when "Y".
    ''' </summary>
    Public Sub loadInvRegStdPurchaseReturnRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Filled only when optional fields are on and a single series is chosen. It supplies how
        ' many optional fields that series uses and their captions.
        Dim SeriesOptFldConfig As ConfigurationInfo.udtVoucherSeriesConfig
        ' With the refresh box checked and a build already recorded in ReportReload, the call
        ' rebuilds nothing. It sets the shared abort state, so a row loop that checks
        ' AppGlobals.reportAbort stops, and then falls through to ReportEnd.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller sees that a build has started. A later call
            ' with RefreshReport checked then takes the abort-only branch above.
            ReportReload = True
            LableHading.Text = "Purchase Return Register"
            ' Both items and columns are dropped because the column set is rebuilt from the
            ' current filter switches on every run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            loadfooterheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' First query: a derived table of item code and srno pairs from return lines, with the
            ' item name as pname, ordered by srno and then pname. It uses the same filters as the
            ' detail query built further down.
            Dim LStr = "select * from (select mastercode1,srno,(select name from master1 where code=tran2.mastercode1) as pname"
            LStr = LStr & " from tran2 where trantype in (1,1001)   and vchtype=10  "
            Dim rsMain As ADODB.Recordset
            ' Each mode narrows mastercode1 in its own way, and each then adds the sales-type
            ' condition when ReportFilters(3) is "ONE". A mode value other than these five adds
            ' neither condition, because the sales-type check sits inside each branch.
            If ReportFilters(0) = "ONE" Then
                ' ONE converts the item name with type 6 and places the result inside IN (...).
                ' That is the same master type the GROUP branch requires of items.
                LStr = LStr & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                ' The sales type is matched against v3 of the voucher header row in tran1, not
                ' against the line in tran2. Every line of a voucher therefore passes or fails
                ' together.
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "ALL" Then
                LStr = LStr & " "
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP keeps items of master type 6 whose parentgrp is among the codes found for
                ' the group name with type 5. Only masters whose parentgrp equals one of those
                ' codes qualify.
                LStr = LStr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and m.mastertype=6)"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is spliced into IN (...) as it stands, so it must
                ' already hold a comma-separated list of item codes.
                LStr = LStr & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' CATEGORY links items through mastercategory and compares catecode with "=", so
                ' the lookup for ReportFilters(2) has to yield exactly one code.
                LStr = LStr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            End If
            ' The literal "--All Series--" is the sentinel for no series filter and must match the
            ' filter text exactly. Any other text is looked up as a series name with type 10.
            If ReportFilters(5) = "--All Series--" Then
                LStr = LStr & ""
            Else
                LStr = LStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            ' Both bounds use >= and <=, so lines dated on the from date and on the to date are
            ' both included.
            LStr = LStr & "  and dated >= " & EntryDateString(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & EntryDateString(CDate(ReportFilters(7)), 0, False) & "  "
            ' Grouping collapses repeated item and srno pairs into one row. The alias v lets the
            ' outer query order by the computed pname.
            LStr = LStr & " group by mastercode1,srno ) as v order by srno,pname"
            rsMain = New ADODB.Recordset
            rsMain = QueryExecutor.RunSqlQueryReturn(LStr, 1)

            Dim SelectedMasterList(rsMain.RecordCount) As String
            Dim SelectedMasterCounter As Integer = 0
            If rsMain.RecordCount > 0 Then
                For SelectedMasterCounter = 0 To rsMain.RecordCount - 1
                    SelectedMasterList(SelectedMasterCounter) = rsMain.Fields("pname").Value
                    rsMain.MoveNext()
                Next
            End If

            ' The fixed columns come first. With location and price both on, the layout is Date 0,
            ' Vch No 1, Party 2, Item 3, Location 4, Sales Type 5, Quantity 6, Unit 7, Price 8,
            ' Amount 9, and optional fields from 10. With both off, Sales Type is 4, Quantity 5,
            ' Unit 6, and optional fields start at 7.
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' Location is inserted at index 4 only when ReportFilters(9) is "Y", which shifts
            ' every later column by one. The row builder tracks this with the running index
            ' itmcnt.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Sales Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' Price and Amount are added or left out together. The row builder fills both under
            ' the same flag, so the footer indices stay aligned.
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' The flags start False and the captions start unset. Each flag decides three things
            ' together: a column, a subquery in the detail SQL and a cell in every row.
            Dim OptionalField1 As Boolean
            Dim OptionalField2 As Boolean
            Dim OptionalField3 As Boolean
            Dim OptionalField4 As Boolean
            Dim OptionalField5 As Boolean
            Dim OptionalField6 As Boolean
            Dim OptionalField7 As Boolean
            Dim OptionalField8 As Boolean
            Dim OptionalField9 As Boolean
            Dim OptionalField10 As Boolean
            Dim OptionalField11 As Boolean
            Dim OptionalField12 As Boolean
            Dim OptionalField13 As Boolean
            Dim OptionalField14 As Boolean
            Dim OptionalField15 As Boolean
            Dim OptionalField16 As Boolean
            Dim OptionalField17 As Boolean
            Dim OptionalField18 As Boolean
            Dim OptionalField19 As Boolean
            Dim OptionalField20 As Boolean
            Dim Op1 As String
            Dim Op2 As String
            Dim Op3 As String
            Dim Op4 As String
            Dim Op5 As String
            Dim Op6 As String
            Dim Op7 As String
            Dim Op8 As String
            Dim Op9 As String
            Dim Op10 As String
            Dim Op11 As String
            Dim Op12 As String
            Dim Op13 As String
            Dim Op14 As String
            Dim Op15 As String
            Dim Op16 As String
            Dim Op17 As String
            Dim Op18 As String
            Dim Op19 As String
            Dim Op20 As String
            ' When ReportFilters(16) is not "Y", all twenty flags stay False. No opf subquery is
            ' added, no optional column appears, and the row loop skips every optional cell.
            If ReportFilters(16) = "Y" Then

                ' With all series there is no single series configuration to read captions from.
                ' Every field is enabled and headed with the generic names Op1 to Op20.
                If ReportFilters(5) = "--All Series--" Then
                    OptionalField1 = True
                    OptionalField2 = True
                    OptionalField3 = True
                    OptionalField4 = True
                    OptionalField5 = True
                    OptionalField6 = True
                    OptionalField7 = True
                    OptionalField8 = True
                    OptionalField9 = True
                    OptionalField10 = True
                    OptionalField11 = True
                    OptionalField12 = True
                    OptionalField13 = True
                    OptionalField14 = True
                    OptionalField15 = True
                    OptionalField16 = True
                    OptionalField17 = True
                    OptionalField18 = True
                    OptionalField19 = True
                    OptionalField20 = True
                    Op1 = "Op1"
                    Op2 = "Op2"
                    Op3 = "Op3"
                    Op4 = "Op4"
                    Op5 = "Op5"
                    Op6 = "Op6"
                    Op7 = "Op7"
                    Op8 = "Op8"
                    Op9 = "Op9"
                    Op10 = "Op10"
                    Op11 = "Op11"
                    Op12 = "Op12"
                    Op13 = "Op13"
                    Op14 = "Op14"
                    Op15 = "Op15"
                    Op16 = "Op16"
                    Op17 = "Op17"
                    Op18 = "Op18"
                    Op19 = "Op19"
                    Op20 = "Op20"
                Else
                    ' OptFld = N enables the first N fields in order. For example, OptFld 3 turns
                    ' on fields 1 to 3 and leaves 4 to 20 off. A value of 0, or one above 20,
                    ' matches no branch, so no optional column is added.
                    SeriesOptFldConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(5), 9), "OptionalWindow", 0)
                    If SeriesOptFldConfig.OptFld = 1 Then
                        OptionalField1 = True
                    ElseIf SeriesOptFldConfig.OptFld = 2 Then
                        OptionalField1 = True
                        OptionalField2 = True
                    ElseIf SeriesOptFldConfig.OptFld = 3 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                    ElseIf SeriesOptFldConfig.OptFld = 4 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                    ElseIf SeriesOptFldConfig.OptFld = 5 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                    ElseIf SeriesOptFldConfig.OptFld = 6 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                    ElseIf SeriesOptFldConfig.OptFld = 7 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                    ElseIf SeriesOptFldConfig.OptFld = 8 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                    ElseIf SeriesOptFldConfig.OptFld = 9 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                    ElseIf SeriesOptFldConfig.OptFld = 10 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                    ElseIf SeriesOptFldConfig.OptFld = 11 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                    ElseIf SeriesOptFldConfig.OptFld = 12 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                    ElseIf SeriesOptFldConfig.OptFld = 13 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                    ElseIf SeriesOptFldConfig.OptFld = 14 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                    ElseIf SeriesOptFldConfig.OptFld = 15 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                    ElseIf SeriesOptFldConfig.OptFld = 16 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                        OptionalField16 = True
                    ElseIf SeriesOptFldConfig.OptFld = 17 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                        OptionalField16 = True
                        OptionalField17 = True
                    ElseIf SeriesOptFldConfig.OptFld = 18 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                        OptionalField16 = True
                        OptionalField17 = True
                        OptionalField18 = True
                    ElseIf SeriesOptFldConfig.OptFld = 19 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                        OptionalField16 = True
                        OptionalField17 = True
                        OptionalField18 = True
                        OptionalField19 = True
                    ElseIf SeriesOptFldConfig.OptFld = 20 Then
                        OptionalField1 = True
                        OptionalField2 = True
                        OptionalField3 = True
                        OptionalField4 = True
                        OptionalField5 = True
                        OptionalField6 = True
                        OptionalField7 = True
                        OptionalField8 = True
                        OptionalField9 = True
                        OptionalField10 = True
                        OptionalField11 = True
                        OptionalField12 = True
                        OptionalField13 = True
                        OptionalField14 = True
                        OptionalField15 = True
                        OptionalField16 = True
                        OptionalField17 = True
                        OptionalField18 = True
                        OptionalField19 = True
                        OptionalField20 = True
                    End If
                    ' Captions come from the zero-based udtMasterOptionalFld array, where field k
                    ' uses element k-1. Only enabled fields are read, so the array needs to hold
                    ' just the first OptFld entries.
                    If OptionalField1 = True Then Op1 = SeriesOptFldConfig.udtMasterOptionalFld(0).Caption
                    If OptionalField2 = True Then Op2 = SeriesOptFldConfig.udtMasterOptionalFld(1).Caption
                    If OptionalField3 = True Then Op3 = SeriesOptFldConfig.udtMasterOptionalFld(2).Caption
                    If OptionalField4 = True Then Op4 = SeriesOptFldConfig.udtMasterOptionalFld(3).Caption
                    If OptionalField5 = True Then Op5 = SeriesOptFldConfig.udtMasterOptionalFld(4).Caption
                    If OptionalField6 = True Then Op6 = SeriesOptFldConfig.udtMasterOptionalFld(5).Caption
                    If OptionalField7 = True Then Op7 = SeriesOptFldConfig.udtMasterOptionalFld(6).Caption
                    If OptionalField8 = True Then Op8 = SeriesOptFldConfig.udtMasterOptionalFld(7).Caption
                    If OptionalField9 = True Then Op9 = SeriesOptFldConfig.udtMasterOptionalFld(8).Caption
                    If OptionalField10 = True Then Op10 = SeriesOptFldConfig.udtMasterOptionalFld(9).Caption
                    If OptionalField11 = True Then Op11 = SeriesOptFldConfig.udtMasterOptionalFld(10).Caption
                    If OptionalField12 = True Then Op12 = SeriesOptFldConfig.udtMasterOptionalFld(11).Caption
                    If OptionalField13 = True Then Op13 = SeriesOptFldConfig.udtMasterOptionalFld(12).Caption
                    If OptionalField14 = True Then Op14 = SeriesOptFldConfig.udtMasterOptionalFld(13).Caption
                    If OptionalField15 = True Then Op15 = SeriesOptFldConfig.udtMasterOptionalFld(14).Caption
                    If OptionalField16 = True Then Op16 = SeriesOptFldConfig.udtMasterOptionalFld(15).Caption
                    If OptionalField17 = True Then Op17 = SeriesOptFldConfig.udtMasterOptionalFld(16).Caption
                    If OptionalField18 = True Then Op18 = SeriesOptFldConfig.udtMasterOptionalFld(17).Caption
                    If OptionalField19 = True Then Op19 = SeriesOptFldConfig.udtMasterOptionalFld(18).Caption
                    If OptionalField20 = True Then Op20 = SeriesOptFldConfig.udtMasterOptionalFld(19).Caption
                End If

                ' Optional columns follow the fixed ones in field order, each 100 wide. The row
                ' loop fills opf cells in the same order, so the two sequences must change
                ' together.
                If OptionalField1 Then MastList.Columns.Add(Op1, 100, HorizontalAlignment.Left)
                If OptionalField2 Then MastList.Columns.Add(Op2, 100, HorizontalAlignment.Left)
                If OptionalField3 Then MastList.Columns.Add(Op3, 100, HorizontalAlignment.Left)
                If OptionalField4 Then MastList.Columns.Add(Op4, 100, HorizontalAlignment.Left)
                If OptionalField5 Then MastList.Columns.Add(Op5, 100, HorizontalAlignment.Left)
                If OptionalField6 Then MastList.Columns.Add(Op6, 100, HorizontalAlignment.Left)
                If OptionalField7 Then MastList.Columns.Add(Op7, 100, HorizontalAlignment.Left)
                If OptionalField8 Then MastList.Columns.Add(Op8, 100, HorizontalAlignment.Left)
                If OptionalField9 Then MastList.Columns.Add(Op9, 100, HorizontalAlignment.Left)
                If OptionalField10 Then MastList.Columns.Add(Op10, 100, HorizontalAlignment.Left)
                If OptionalField11 Then MastList.Columns.Add(Op11, 100, HorizontalAlignment.Left)
                If OptionalField12 Then MastList.Columns.Add(Op12, 100, HorizontalAlignment.Left)
                If OptionalField13 Then MastList.Columns.Add(Op13, 100, HorizontalAlignment.Left)
                If OptionalField14 Then MastList.Columns.Add(Op14, 100, HorizontalAlignment.Left)
                If OptionalField15 Then MastList.Columns.Add(Op15, 100, HorizontalAlignment.Left)
                If OptionalField16 Then MastList.Columns.Add(Op16, 100, HorizontalAlignment.Left)
                If OptionalField17 Then MastList.Columns.Add(Op17, 100, HorizontalAlignment.Left)
                If OptionalField18 Then MastList.Columns.Add(Op18, 100, HorizontalAlignment.Left)
                If OptionalField19 Then MastList.Columns.Add(Op19, 100, HorizontalAlignment.Left)
                If OptionalField20 Then MastList.Columns.Add(Op20, 100, HorizontalAlignment.Left)
            End If

            CurLayout(MastList)
            ' Columns and sub-items are only shown in Details view. Full-row selection lets a
            ' click anywhere on a row select the whole voucher line.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            SaveLastListViewColumnOrder("InvRegStdPurchaseReturnRegister", MastList)
            ' VB sizes the array by upper bound, so arr has Columns.Count + 1 slots. With the
            ' fewest columns (seven) that is eight slots, which is why the parameter section can
            ' always clear arr(0) to arr(7).
            Dim arr(MastList.Columns.Count) As String
            Dim itmcnt As Integer
            itmcnt = 0
            ' Detail query: qty and amt are sums of v145 and v151 over each group. AccountName is
            ' the name of v1 on the voucher's tran1 header.
            LStr = "select dated,vchcode,vchno,mastercode1,sum(v145) as qty,sum(v151) as amt,seriescode,srno,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName"
            ' ReportFilters(8) is spliced in as a master1 column name and picks which item field
            ' shows as Item Name. mcname is the name of mastercode2 and feeds the Location column.
            ' unit is v4's name, restricted to master type 8.
            LStr = LStr & "," & "(select " & ReportFilters(8) & " from master1 where code=tran2.mastercode1) as IName,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 as m where m.code=tran2.v4 and m.mastertype=8) as unit "
            LStr = LStr & ",(select t.v3 from tran1 as t where t.vchcode=tran2.vchcode) as SalePurType"
            ' vchaproval is v40 of the tran1 header with the same voucher and series. It only
            ' changes the row colour, and only when optional fields are on.
            LStr = LStr & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"

            ' An opfN subquery is added only for an enabled field, and the loop reads "opfN" only
            ' under the same flag. A field that is off is therefore never read from the recordset.
            If OptionalField1 = True Then LStr = LStr & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
            If OptionalField2 = True Then LStr = LStr & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
            If OptionalField3 = True Then LStr = LStr & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
            If OptionalField4 = True Then LStr = LStr & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
            If OptionalField5 = True Then LStr = LStr & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
            If OptionalField6 = True Then LStr = LStr & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
            If OptionalField7 = True Then LStr = LStr & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
            If OptionalField8 = True Then LStr = LStr & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
            If OptionalField9 = True Then LStr = LStr & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
            If OptionalField10 = True Then LStr = LStr & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
            If OptionalField11 = True Then LStr = LStr & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
            If OptionalField12 = True Then LStr = LStr & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
            If OptionalField13 = True Then LStr = LStr & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
            If OptionalField14 = True Then LStr = LStr & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
            If OptionalField15 = True Then LStr = LStr & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
            If OptionalField16 = True Then LStr = LStr & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
            If OptionalField17 = True Then LStr = LStr & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
            If OptionalField18 = True Then LStr = LStr & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
            If OptionalField19 = True Then LStr = LStr & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
            If OptionalField20 = True Then LStr = LStr & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"

            ' This filter block repeats the first query's conditions and must stay identical to
            ' them, so that both queries cover the same lines.
            LStr = LStr & " from tran2 where trantype in (1,1001)    and vchtype=10  "
            If ReportFilters(0) = "ONE" Then
                LStr = LStr & " and mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "ALL" Then
                LStr = LStr & " "
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "GROUP" Then
                LStr = LStr & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and m.mastertype=6)"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "SELECTED" Then
                LStr = LStr & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                LStr = LStr & " and mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                If ReportFilters(3) = "ONE" Then LStr = LStr & " and  vchcode in(select vchcode from tran1 as t where t.v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & "))"
            End If
            If ReportFilters(5) = "--All Series--" Then
                LStr = LStr & ""
            Else
                LStr = LStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            LStr = LStr & "   and dated >= " & EntryDateString(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & EntryDateString(CDate(ReportFilters(7)), 0, False) & "  "
            ' srno, mastercode2 and v4 are in the GROUP BY, so each voucher line stays its own row
            ' even when one voucher holds the same item twice. For example, an item on srno 1 and
            ' srno 2 of one voucher gives two rows, ordered by date, then voucher number.
            LStr = LStr & "    group by dated,vchcode,vchno,mastercode1,seriescode ,mastercode2,v4,srno  order by dated,vchno,vchcode"

            loadfooterheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The header line mirrors the item selection mode. An unknown mode leaves Lbl_Header2
            ' as loadfooterheader left it.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Item Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category  : " & ReportFilters(2)
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters(5)
            ' Company date type decides the format: EntryDateDisplay when it equals thisDateType,
            ' otherwise a fixed day-month-year pattern. Each row's Date cell follows the same
            ' rule.
            If AppGlobals.Comp_CompanyDateType = thisDateType Then
                Lbl_Header5.Text = "From : " & EntryDateDisplay(ReportFilters(6)) & " To : " & EntryDateDisplay(ReportFilters(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            Dim rsDet As ADODB.Recordset
            rsDet = New ADODB.Recordset
            rsDet = QueryExecutor.RunSqlQueryReturn(LStr, 1)
            ' The counter starts at 1 and is read before it is incremented, so with 4 rows the bar
            ' shows 25, 50, 75 and 100. The Double result is converted when assigned, so row 1 of
            ' 3 gives 33.33, shown as 33. An empty result never enters the loop, so RecordCount is
            ' never a zero divisor here.
            ProgressCounter = 1
            ' Repainting stays off while items are added. The matching EndUpdate is at ReportEnd,
            ' which both normal completion and an abort reach.
            MastList.BeginUpdate()
            While rsDet.EOF = False
                ' An abort jumps past the remaining rows and past totalingpurchase, so no final
                ' totals are computed. This method leaves reportAbort True on exit, so a later run
                ' shows rows only if the flag is set back to False before it starts.
                If AppGlobals.reportAbort Then GoTo ReportEnd
                PrgressBar.Value = (ProgressCounter / rsDet.RecordCount) * 100

                ProgressCounter = ProgressCounter + 1
                ' Each cell is blanked first, because arr is shared with the previous row and its
                ' sub-rows. Cells this row does not fill, such as Price when qty is 0, would
                ' otherwise show stale text.
                For i As Integer = 0 To MastList.Columns.Count - 1
                    arr(i) = ""
                Next i
                If AppGlobals.Comp_CompanyDateType = thisDateType Then
                    arr(0) = EntryDateDisplay(rsDet.Fields("dated").Value)
                Else
                    arr(0) = Format(rsDet.Fields("dated").Value, "dd-MM-yyyy")
                End If
                arr(1) = Trim(rsDet.Fields("vchno").Value)
                arr(2) = rsDet.Fields("AccountName").Value
                arr(3) = rsDet.Fields("Iname").Value
                ' itmcnt is the running column index from here on. For example, with location on,
                ' Sales Type goes to 5 and Quantity to 6; with it off they go to 4 and 5.
                itmcnt = 4
                If ReportFilters(9) = "Y" Then
                    arr(itmcnt) = rsDet.Fields("mcname").Value
                    itmcnt = itmcnt + 1
                End If
                ' A voucher whose header has no sales type shows "___" instead of a looked-up
                ' name. The column is filled either way, so later cells keep their positions.
                If IsDBNull(rsDet.Fields("SalePurType").Value) Then
                    arr(itmcnt) = "___"
                    itmcnt = itmcnt + 1
                Else
                    arr(itmcnt) = MasterData.MasterCode2Name(rsDet.Fields("SalePurType").Value)
                    itmcnt = itmcnt + 1
                End If
                ' The summed quantity is negated for display. A stored sum of -5 appears as 5,
                ' formatted with the configured quantity decimals.
                arr(itmcnt) = LedAmt(rsDet.Fields("qty").Value * -1, InventorySettings.QtyDecimal)

                ' A slot that is Nothing or blank is set to 0 before adding, because Trim of
                ' Nothing gives "" and the following CDbl needs a number.
                If Len(Trim(Throw_Total_Footer(itmcnt))) = 0 Then
                    Throw_Total_Footer(itmcnt) = 0
                End If
                ' The footer is indexed by the same column index as the cell, so totals land under
                ' their columns. Throw_Total_Footer must be long enough for the highest index
                ' used, 9 when both location and price are on. The sum goes through Dis_Amount
                ' with 2 decimals and is stored back as text, which the next row parses again with
                ' CDbl.
                Throw_Total_Footer(itmcnt) = Dis_Amount(CDbl(Throw_Total_Footer(itmcnt)) + CDbl(rsDet.Fields("qty").Value * -1), 2)
                itmcnt = itmcnt + 1
                arr(itmcnt) = rsDet.Fields("unit").Value
                itmcnt = itmcnt + 1
                If ReportFilters(10) = "Y" Then
                    ' Price is the amount divided by the negated quantity. For example, amt 500
                    ' and qty -5 give 500 / 5 = 100. A zero quantity leaves the cell blank and
                    ' adds nothing to the price total.
                    If rsDet.Fields("qty").Value <> 0 Then arr(itmcnt) = Dis_Amount(rsDet.Fields("amt").Value / (rsDet.Fields("qty").Value * -1), 2)
                    If Len(Trim(Throw_Total_Footer(itmcnt))) = 0 Then
                        Throw_Total_Footer(itmcnt) = 0
                    End If
                    ' The price footer is a plain sum of per-row prices, not amount divided by
                    ' total quantity. For example, rows priced 100 and 50 give 150.
                    If rsDet.Fields("qty").Value <> 0 Then Throw_Total_Footer(itmcnt) = Dis_Amount(CDbl(Throw_Total_Footer(itmcnt)) + CDbl(rsDet.Fields("amt").Value / (rsDet.Fields("qty").Value * -1)), 2)
                    itmcnt = itmcnt + 1
                    ' The amount cell uses the currency decimal setting, while its footer total is
                    ' kept at 2 decimals.
                    arr(itmcnt) = Dis_Amount(rsDet.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(itmcnt))) = 0 Then
                        Throw_Total_Footer(itmcnt) = 0
                    End If
                    Throw_Total_Footer(itmcnt) = Dis_Amount(CDbl(Throw_Total_Footer(itmcnt)) + CDbl(rsDet.Fields("amt").Value), 2)
                    itmcnt = itmcnt + 1
                End If
                ' Each optional cell holds the name for the stored code. A null value leaves the
                ' cell blank, but itmcnt still advances, so later optional fields stay under their
                ' own columns.
                If OptionalField1 = True Then
                    If IsDBNull(rsDet.Fields("opf1").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf1").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField2 = True Then
                    If IsDBNull(rsDet.Fields("opf2").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf2").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField3 = True Then
                    If IsDBNull(rsDet.Fields("opf3").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf3").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField4 = True Then
                    If IsDBNull(rsDet.Fields("opf4").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf4").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField5 = True Then
                    If IsDBNull(rsDet.Fields("opf5").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf5").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField6 = True Then
                    If IsDBNull(rsDet.Fields("opf6").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf6").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField7 = True Then
                    If IsDBNull(rsDet.Fields("opf7").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf7").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField8 = True Then
                    If IsDBNull(rsDet.Fields("opf8").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf8").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField9 = True Then
                    If IsDBNull(rsDet.Fields("opf9").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf9").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField10 = True Then
                    If IsDBNull(rsDet.Fields("opf10").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf10").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField11 = True Then
                    If IsDBNull(rsDet.Fields("opf11").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf11").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField12 = True Then
                    If IsDBNull(rsDet.Fields("opf12").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf12").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField13 = True Then
                    If IsDBNull(rsDet.Fields("opf13").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf13").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField14 = True Then
                    If IsDBNull(rsDet.Fields("opf14").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf14").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField15 = True Then
                    If IsDBNull(rsDet.Fields("opf15").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf15").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField16 = True Then
                    If IsDBNull(rsDet.Fields("opf16").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf16").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField17 = True Then
                    If IsDBNull(rsDet.Fields("opf17").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf17").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField18 = True Then
                    If IsDBNull(rsDet.Fields("opf18").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf18").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField19 = True Then
                    If IsDBNull(rsDet.Fields("opf19").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf19").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If
                If OptionalField20 = True Then
                    If IsDBNull(rsDet.Fields("opf20").Value) = False Then
                        arr(itmcnt) = MasterData.MasterOptFldCode2Name(rsDet.Fields("opf20").Value)
                    End If
                    itmcnt = itmcnt + 1
                End If

                ' All three branches add the same item with the same tag. The only difference is
                ' maroon text for vouchers whose v40 is 0, which is applied only when optional
                ' fields are on.
                If ReportFilters(16) = "Y" Then
                    If rsDet.Fields("vchaproval").Value = 0 Then
                        Dim LstItm As ListViewItem = New ListViewItem(arr)
                        ' The tag is voucher code, then series code, each followed by ";". For
                        ' example, "1520;3;". Sub-rows added below carry no tag.
                        LstItm.Tag = rsDet.Fields("Vchcode").Value & ";" & rsDet.Fields("seriescode").Value & ";"
                        LstItm.ForeColor = Color.Maroon
                        MastList.Items.Add(LstItm)
                    Else
                        Dim LstItm As ListViewItem = New ListViewItem(arr)
                        LstItm.Tag = rsDet.Fields("Vchcode").Value & ";" & rsDet.Fields("seriescode").Value & ";"
                        MastList.Items.Add(LstItm)
                    End If
                Else
                    Dim LstItm As ListViewItem = New ListViewItem(arr)
                    LstItm.Tag = rsDet.Fields("Vchcode").Value & ";" & rsDet.Fields("seriescode").Value & ";"
                    MastList.Items.Add(LstItm)
                End If

                ' Serial rows match the item code, voucher type 10 and voucher code, with no date
                ' condition, unlike the batch, parameter and MRP sections.
                If ReportFilters(11) = "Y" Then
                    Dim sstr As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsDet.Fields("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsDet.Fields("vchcode").Value & ""

                    Dim rsser As New ADODB.Recordset
                    rsser = QueryExecutor.RunSqlQueryReturn(sstr, 1)

                    ' A green heading row is shown only if serials exist. It reuses arr: the first
                    ' three cells are blanked and the heading goes into the Item Name cell.
                    If rsser.RecordCount > 0 Then
                        arr(0) = ""
                        arr(1) = ""
                        arr(2) = ""

                        arr(3) = "***** serial no. wise details *****"

                        itmcnt = 4
                        If ReportFilters(9) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        arr(itmcnt) = " "
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1

                        If ReportFilters(10) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim LstItm As ListViewItem = New ListViewItem(arr)
                        LstItm.ForeColor = Color.Green
                        MastList.Items.Add(LstItm)
                    End If
                    While rsser.EOF = False
                        ' Serial rows whose vchtype is 0 produce no list row but are still stepped
                        ' past.
                        If rsser.Fields("vchtype").Value <> 0 Then
                            arr(0) = ""
                            arr(1) = ""
                            arr(2) = ""
                            ' The quantity is formatted, then parsed back with CDbl to test its
                            ' sign. A negative one has both the quantity and v3 negated, so
                            ' mainqty -2 and v3 -150 show as 2 and 150.
                            If CDbl(LedAmt(rsser.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then
                                If ReportFilters(11) = "Y" Then
                                    ' Serial number, quantity and value are separated by seven
                                    ' spaces each (space, Space(5), space), all in the Item Name
                                    ' cell.
                                    arr(3) = rsser.Fields("serialno").Value & " " & Space(5) & " " & LedAmt(rsser.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsser.Fields("v3").Value, 2)
                                Else
                                    arr(3) = rsser.Fields("serialno").Value & " " & Space(5) & " " & LedAmt(rsser.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(11) = "Y" Then
                                    arr(3) = rsser.Fields("serialno").Value & " " & Space(5) & " " & LedAmt(rsser.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsser.Fields("v3").Value * -1, 2)
                                Else
                                    arr(3) = rsser.Fields("serialno").Value & " " & Space(5) & " " & LedAmt(rsser.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If

                            itmcnt = 4
                            If ReportFilters(9) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            arr(itmcnt) = " "
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1

                            If ReportFilters(10) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim LstItm As ListViewItem = New ListViewItem(arr)
                            LstItm.ForeColor = Color.Chocolate
                            MastList.Items.Add(LstItm)
                        End If
                        rsser.MoveNext()
                    End While
                End If

                ' Batches are matched on item code, voucher type 10, voucher code and itemsrno =
                ' srno, so only the batches of this exact line appear. The report's date range
                ' applies as well.
                If ReportFilters(12) = "Y" Then
                    Dim str As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsDet.Fields("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsDet.Fields("vchcode").Value & "  and itemsrno =  " & rsDet.Fields("srno").Value
                    str = str & "  and dated >= " & EntryDateString(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & EntryDateString(CDate(ReportFilters(7)), 0, False) & "  "
                    Dim rsbatch As New ADODB.Recordset
                    rsbatch = QueryExecutor.RunSqlQueryReturn(str, 1)

                    ' The green heading row appears only when at least one batch row exists.
                    If rsbatch.RecordCount > 0 Then
                        arr(0) = ""
                        arr(1) = ""
                        arr(2) = ""

                        arr(3) = "***** Batch wise details *****"
                        itmcnt = 4
                        If ReportFilters(9) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        arr(itmcnt) = " "
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1

                        If ReportFilters(10) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        Dim LstItm As ListViewItem = New ListViewItem(arr)
                        LstItm.ForeColor = Color.Green
                        MastList.Items.Add(LstItm)
                    End If
                    While rsbatch.EOF = False
                        If rsbatch.Fields("vchtype").Value <> 0 Then
                            arr(0) = ""
                            arr(1) = ""
                            arr(2) = ""
                            ' Same sign rule as the serial rows: a negative formatted quantity
                            ' flips both the quantity and v3 so they show in positive form.
                            If CDbl(LedAmt(rsbatch.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then
                                ' ReportFilters(11), the serial switch, also decides whether a
                                ' batch row shows its v3 value after the quantity.
                                If ReportFilters(11) = "Y" Then
                                    arr(3) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & LedAmt(rsbatch.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsbatch.Fields("v3").Value, 2)
                                Else
                                    arr(3) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & LedAmt(rsbatch.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(11) = "Y" Then
                                    arr(3) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & LedAmt(rsbatch.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsbatch.Fields("v3").Value * -1, 2)
                                Else
                                    arr(3) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & LedAmt(rsbatch.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If

                            itmcnt = 4
                            If ReportFilters(9) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            arr(itmcnt) = " "
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1

                            If ReportFilters(10) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim LstItm As ListViewItem = New ListViewItem(arr)
                            LstItm.ForeColor = Color.Chocolate
                            MastList.Items.Add(LstItm)
                        End If
                        rsbatch.MoveNext()
                    End While
                End If
                ' Parameter rows need the item's group settings to find the parameter captions,
                ' then the per-voucher parameter values.
                If ReportFilters(13) = "Y" Then
                    'Parameter
                    Dim mNarrationStr As String
                    Dim mNoOfPara As Object

                    ' A group whose ParameterConfigType is 0 uses the configuration stored under
                    ' itemgrpcode -1. Any other type uses the configuration of the item's own
                    ' parent group.
                    If MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsDet.Fields("mastercode1").Value)).ParameterConfigType = 0 Then
                        mNarrationStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        mNarrationStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsDet.Fields("mastercode1").Value & ")"
                    End If
                    Dim rsPara As New ADODB.Recordset
                    rsPara = QueryExecutor.RunSqlQueryReturn(mNarrationStr, 1)
                    ' One block is produced per configuration row. If several rows match, the same
                    ' parameter details are listed once for each.
                    While rsPara.EOF = False
                        ' These fixed indices 0 to 7 always exist, because arr has at least eight
                        ' slots. Blanking them clears the main-row cells before the heading is
                        ' written.
                        arr(0) = ""
                        arr(1) = ""
                        arr(2) = ""
                        arr(3) = ""
                        arr(4) = ""
                        arr(5) = ""
                        arr(6) = ""
                        arr(7) = ""

                        ' numberofparameter selects how many P labels the text below shows, from 1
                        ' to 5.
                        mNoOfPara = rsPara.Fields("numberofparameter").Value
                        ' Parameter values are matched on item, voucher, voucher type 10 and the
                        ' report's date range. munit is the name of the item master's v1, shown
                        ' after each quantity.
                        Dim parastr As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsDet.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsDet.Fields("mastercode1").Value & ""
                        parastr = parastr & " and vchcode=" & rsDet.Fields("Vchcode").Value & " and vchtype=" & 10 & " "
                        parastr = parastr & "  and dated >= " & EntryDateString(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & EntryDateString(CDate(ReportFilters(7)), 0, False) & "  "
                        Dim rspara1 As New ADODB.Recordset
                        rspara1 = QueryExecutor.RunSqlQueryReturn(parastr, 1)
                        ' The green heading is added only when parameter values exist for this
                        ' configuration row.
                        If rspara1.RecordCount > 0 Then
                            arr(0) = ""
                            arr(1) = ""
                            arr(2) = ""

                            arr(3) = "***** Parameter wise details *****"
                            itmcnt = 4
                            If ReportFilters(9) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            arr(itmcnt) = " "
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1

                            If ReportFilters(10) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim LstItm As ListViewItem = New ListViewItem(arr)
                            LstItm.ForeColor = Color.Green
                            MastList.Items.Add(LstItm)
                            While rspara1.EOF = False
                                arr(0) = ""
                                arr(1) = ""
                                arr(2) = ""
                                If CDbl(LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then
                                    ' With two parameters captioned Size and Colour, a row reads
                                    ' "P1(Size) : L , P2(Colour) : Red , Qty : 3(Pcs)". The para
                                    ' codes are turned into names and the captions come from the
                                    ' configuration row.
                                    If mNoOfPara = 1 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 2 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 3 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 4 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para4").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 5 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para5").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    End If

                                Else
                                    ' Negative quantities are negated so every parameter row shows
                                    ' a positive amount.
                                    If mNoOfPara = 1 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 2 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 3 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 4 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para4").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    ElseIf mNoOfPara = 5 Then
                                        arr(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara1.Fields("para5").Value) & " , Qty : " & LedAmt(rspara1.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & "(" & rspara1.Fields("munit").Value & ")"
                                    End If
                                End If

                                ' The cells after Item Name are blanked up to the Amount column,
                                ' mirroring the main-row layout so the text stays in the Item Name
                                ' column.
                                itmcnt = 4
                                If ReportFilters(9) = "Y" Then
                                    arr(itmcnt) = ""
                                    itmcnt = itmcnt + 1
                                End If
                                arr(itmcnt) = " "
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1

                                If ReportFilters(10) = "Y" Then
                                    arr(itmcnt) = ""
                                    itmcnt = itmcnt + 1
                                    arr(itmcnt) = ""
                                    itmcnt = itmcnt + 1
                                End If
                                refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                                Dim LstItm1 As ListViewItem = New ListViewItem(arr)
                                LstItm1.ForeColor = Color.Chocolate
                                MastList.Items.Add(LstItm1)
                                rspara1.MoveNext()
                            End While
                        End If
                        ' The parameter query reruns for each configuration row, because the
                        ' captions it combines with come from that row.
                        rsPara.MoveNext()
                    End While
                End If

                ' MRP rows match item, voucher type 10, voucher code and the report's date range.
                ' They are shown under the same heading and sub-row pattern as serials and
                ' batches.
                If ReportFilters(14) = "Y" Then
                    Dim str As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsDet.Fields("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsDet.Fields("vchcode").Value & ""
                    str = str & "  and dated >= " & EntryDateString(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & EntryDateString(CDate(ReportFilters(7)), 0, False) & "  "

                    Dim rsmrp As New ADODB.Recordset
                    rsmrp = QueryExecutor.RunSqlQueryReturn(str, 1)
                    If rsmrp.RecordCount > 0 Then
                        arr(0) = ""
                        arr(1) = ""
                        arr(2) = ""

                        arr(3) = "***** MRP wise details *****"
                        itmcnt = 4
                        If ReportFilters(9) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        arr(itmcnt) = " "
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1
                        arr(itmcnt) = ""
                        itmcnt = itmcnt + 1

                        If ReportFilters(10) = "Y" Then
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                        End If
                        refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim LstItm As ListViewItem = New ListViewItem(arr)
                        LstItm.ForeColor = Color.Green
                        MastList.Items.Add(LstItm)
                    End If
                    ' Rows with vchtype 0 are skipped. Each remaining MRP row shows "MRP:" with
                    ' the price, then the quantity made positive.
                    While rsmrp.EOF = False
                        If rsmrp.Fields("vchtype").Value <> 0 Then
                            arr(0) = ""
                            arr(1) = ""
                            arr(2) = ""
                            If CDbl(LedAmt(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal)) >= 0 Then
                                ' As with batches, the serial switch decides whether the v3 value
                                ' is appended.
                                If ReportFilters(11) = "Y" Then
                                    arr(3) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & LedAmt(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsmrp.Fields("v3").Value, 2)
                                Else
                                    arr(3) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & LedAmt(rsmrp.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(11) = "Y" Then
                                    arr(3) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & LedAmt(rsmrp.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Dis_Amount(rsmrp.Fields("v3").Value * -1, 2)
                                Else
                                    arr(3) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & LedAmt(rsmrp.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If

                            itmcnt = 4
                            If ReportFilters(9) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            arr(itmcnt) = " "
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1
                            arr(itmcnt) = ""
                            itmcnt = itmcnt + 1

                            If ReportFilters(10) = "Y" Then
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                                arr(itmcnt) = ""
                                itmcnt = itmcnt + 1
                            End If
                            refreshlin(MastList, arr, rsDet.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim LstItm As ListViewItem = New ListViewItem(arr)
                            LstItm.ForeColor = Color.Chocolate
                            MastList.Items.Add(LstItm)
                        End If
                        rsmrp.MoveNext()
                    End While
                End If
                ' The main recordset advances only after all sub-row sections for the current line
                ' are done.
                rsDet.MoveNext()
            End While
            ' Runs only when the loop finished without an abort. Throw_Total_Footer is ByRef, so
            ' the array returned here replaces the caller's.
            Throw_Total_Footer = totalingpurchase(MastList, Throw_Total_Footer)
        End If
' Shared exit for the abort-only branch, an aborted build and a completed build.
ReportEnd:
        ' Redraw resumes here, so every item added during the build appears at once.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        ' Every exit leaves reportAbort True and tmpentercnt True, the same state the abort-only
        ' branch sets at the start.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
