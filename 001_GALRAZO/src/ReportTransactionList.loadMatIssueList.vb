' Fills a details-view ListView with a listing of material-issue voucher lines. It reads its
' options by position from ReportFilters, builds the columns, counts the matching vouchers and
' runs one SQL query for the line items, then walks that recordset one row at a time. A voucher's
' first line carries its date, number and party cells, and its later lines leave those cells
' blank. Each line can be followed by coloured serial, batch, parameter and MRP detail rows, each
' from its own lookup query. Quantity and amount totals are summed into Throw_Total_Footer by
' column position, and the class-level flags reportAbort and tmpentercnt, together with the
' ReportReload argument, decide whether a call builds the report or only cancels it.
Partial Public Class ReportTransactionList


    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is a series name or "--All Series--", and 1 and 2
    ''' are the inclusive from and to dates. Slots 3 and 4 are master1 column names spliced into the
    ''' party and item subqueries. A "Y" in 5, 6, 7, 12 and 14 adds the material centre, price and
    ''' amount, tax number, work order and process group, and optional-field columns. A "Y" in 8 to
    ''' 11 adds serial, batch, parameter and MRP detail rows, and a "Y" in 13 adds cancelled
    ''' vouchers to the listing.
    ''' </summary>
    Public Sub loadMatIssueList( _
                           ByRef LableHading As Label, _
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
        ' Shared settings and services are copied into locals once. Every SQL statement below runs
        ' through ExecuteQuery.RunSqlQueryReturn, and code-to-name conversions go through
        ' MasterService.
        Dim MasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim bo As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' ItemPriceDecimal is the second argument to MakeValid for the Price cell only; amounts
        ' use CurrencyDecimalPlace and the Qty cell uses QtyDecimal.
        Dim ItemPriceDecimal As Integer = AppGlobals.InventorySettings.ItemPriceDecimal
        ' Comp_CompanyDateType is compared with this constant in two places, the header date range
        ' and each voucher's date cell. On a match the dates go through
        ' Conversion_Gregorian_to_M_Date; otherwise they are formatted as dd-MM-yyyy.
        Const CompanyDateType2 As String = CompanyDateTypeAD
        ' Loaded only when a single series is chosen. Its OptFld count and its
        ' udtMasterOptionalFld captions decide which optional-field columns are added.
        Dim tmpSIDetailReport As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Holds the 1-based index of the recordset row being processed, for the progress bar.
        Dim tmpPerformCalc As Long

        ' Cancel path. It is taken when the refresh box is ticked and a report is already loaded;
        ' ReportReload is set True further down on every build. The call then only raises
        ' reportAbort and tmpentercnt, hides the progress bar and pumps messages, and leaves the
        ' current columns, rows and labels as they are. If either condition is false, the call
        ' does a fresh build.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            ' reportAbort is the flag the row loop checks before reading each row.
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages, including the repaint of the hidden progress
            ' bar, be processed before the call returns.
            Application.DoEvents()
        Else

            ' The default series list is the text "-1". With tag grouping enabled but no group row
            ' found, the filter therefore becomes seriescode in (-1).
            Dim strCompanySeries As String = CStr(-1)
            '====================== tag series group code =========================
            If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim tmpSerierGrp As New ADODB.Recordset
                tmpSerierGrp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' The group code is concatenated straight into the SQL text.
                Dim strSerierGrpCode As String = "select top 1 p1 from master1  where mastertype=51 and code =" & bo.GeneralDetails.TagSeriesGroup & " "
                tmpSerierGrp = ExecuteQuery.RunSqlQueryReturn(strSerierGrpCode, 1)
                ' Only the first row's p1 is used, because the query asks for top 1. That text is
                ' pasted verbatim inside IN ( ) in all four queries, so it has to read as a
                ' comma-separated list of values comparable with seriescode.
                If tmpSerierGrp.RecordCount > 0 Then
                    strCompanySeries = tmpSerierGrp.Fields("p1").Value
                End If
            End If
            '====================== tag series group code =========================
            Dim OptFldCode1 As Boolean, OptFldCode2 As Boolean, OptFldCode3 As Boolean, OptFldCode4 As Boolean
            Dim OptFldCode5 As Boolean, OptFldCode6 As Boolean, OptFldCode7 As Boolean, OptFldCode8 As Boolean
            Dim OptFldCode9 As Boolean, OptFldCode10 As Boolean, OptFldCode11 As Boolean, OptFldCode12 As Boolean
            Dim OptFldCode13 As Boolean, OptFldCode14 As Boolean, OptFldCode15 As Boolean, OptFldCode16 As Boolean
            Dim OptFldCode17 As Boolean, OptFldCode18 As Boolean, OptFldCode19 As Boolean, OptFldCode20 As Boolean
            ' The chosen series name is turned into a code with MasterSeriesName2Code(..., 11),
            ' and that code selects the voucher series configuration read with the
            ' "OptionalWindow" key.
            If ReportFilters(0) <> "--All Series--" Then
                tmpSIDetailReport = Configuration.LoadVoucherSeriesConfig(MasterService.MasterSeriesName2Code(ReportFilters(0), 11), "OptionalWindow", 0)
                '------- Master Optional Fields --------------
                If tmpSIDetailReport.OptFld = 1 Then
                    OptFldCode1 = True
                ElseIf tmpSIDetailReport.OptFld = 2 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                ElseIf tmpSIDetailReport.OptFld = 3 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                ElseIf tmpSIDetailReport.OptFld = 4 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                ElseIf tmpSIDetailReport.OptFld = 5 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                ElseIf tmpSIDetailReport.OptFld = 6 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                ElseIf tmpSIDetailReport.OptFld = 7 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                ElseIf tmpSIDetailReport.OptFld = 8 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                ElseIf tmpSIDetailReport.OptFld = 9 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                ElseIf tmpSIDetailReport.OptFld = 10 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                ElseIf tmpSIDetailReport.OptFld = 11 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                ElseIf tmpSIDetailReport.OptFld = 12 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                ElseIf tmpSIDetailReport.OptFld = 13 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                ElseIf tmpSIDetailReport.OptFld = 14 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                ElseIf tmpSIDetailReport.OptFld = 15 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                ElseIf tmpSIDetailReport.OptFld = 16 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                    OptFldCode16 = True
                ElseIf tmpSIDetailReport.OptFld = 17 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                    OptFldCode16 = True
                    OptFldCode17 = True
                ElseIf tmpSIDetailReport.OptFld = 18 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                    OptFldCode16 = True
                    OptFldCode17 = True
                    OptFldCode18 = True
                ElseIf tmpSIDetailReport.OptFld = 19 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                    OptFldCode16 = True
                    OptFldCode17 = True
                    OptFldCode18 = True
                    OptFldCode19 = True
                ElseIf tmpSIDetailReport.OptFld = 20 Then
                    OptFldCode1 = True
                    OptFldCode2 = True
                    OptFldCode3 = True
                    OptFldCode4 = True
                    OptFldCode5 = True
                    OptFldCode6 = True
                    OptFldCode7 = True
                    OptFldCode8 = True
                    OptFldCode9 = True
                    OptFldCode10 = True
                    OptFldCode11 = True
                    OptFldCode12 = True
                    OptFldCode13 = True
                    OptFldCode14 = True
                    OptFldCode15 = True
                    OptFldCode16 = True
                    OptFldCode17 = True
                    OptFldCode18 = True
                    OptFldCode19 = True
                    OptFldCode20 = True
                End If
            End If
            ' Marking the report as loaded here is what sends the next call down the cancel path
            ' when RefreshReport is ticked.
            ReportReload = True
            LableHading.Text = "List of Delivery Note Vouchers"
            ' Columns and rows are both cleared before rebuilding. The column set below therefore
            ' fully replaces the layout of any previous run, and old rows cannot sit under new
            ' headers.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' tmpvchcode holds the voucher code of the previous recordset row. The large starting
            ' value makes the first row count as a new voucher unless a real voucher code equals
            ' it.
            Dim tmpvchcode As Double
            tmpvchcode = CDbl("99999999999.99")

            ' The column order from here through the optional fields is the contract for every
            ' row. Each row writes its cells in exactly this sequence, and Throw_Total_Footer uses
            ' the same positions, so adding or moving a column means changing the cell writes in
            ' every row branch as well.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            ' The work order and process group columns sit between Vch No and Party Name. Turning
            ' on ReportFilters(12) therefore shifts every later column, and its footer total slot,
            ' two places to the right.
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("W.O. No", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' Both captions show the same gstno value, the t10 field of the party's master1 row;
            ' only the column title and width depend on Comp_Country.
            If ReportFilters(7) = "Y" Then
                If Comp_Country <> "India" Then
                    MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            End If
            ' The Material Centre column shows the name of the master1 row given by
            ' tran2.mastercode2, or by tran1.v2 for cancelled placeholder rows.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' Both branches add the same Item Name column, so the detail-row filters 8 to 11 leave
            ' the column set unchanged. Their caption rows and detail texts are written into this
            ' Item Name column.
            If ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" And ReportFilters(11) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If


            ' Worked positions with filters 12, 7 and 5 off and 6 on: Date 0, Vch No 1, Party Name
            ' 2, Item Name 3, Qty 4, Unit 5, Price 6, Amount 7. Quantity totals then go to
            ' Throw_Total_Footer(4) and amount totals to slot 7.
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Price and Amount are added together. The row code writes both cells under the same
            ' filter, so they stay paired.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            '------------ Store Optional field -------------
            If ReportFilters(14) = "Y" Then
                ' tmpSIDetailReport is read only inside this branch, which matches the condition
                ' under which it was loaded.
                If ReportFilters(0) <> "--All Series--" Then
                    If OptFldCode1 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode2 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode3 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode4 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode5 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode6 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode7 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode8 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode9 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode10 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode11 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode12 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode13 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode14 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode15 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode16 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode17 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode18 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode19 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If OptFldCode20 = True Then
                        MastList.Columns.Add(tmpSIDetailReport.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' Without a single series there is no configuration to name the fields, so all
                    ' twenty slots get generic headers.
                    MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Details view is what makes the columns and subitems visible. Full-row selection
            ' covers the blank continuation cells too, so clicking any part of a line selects it.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            ' Applied after every column exists and before any row is added, under the key
            ' "MatIssueList".
            loadListViewSetting("MatIssueList", MastList)

            ' One reusable buffer of 201 slots, indexes 0 to 200, feeds every ListViewItem, so
            ' each row is created with 201 texts; texts past the last column are not displayed.
            ' ListArrayCount is the next slot to write and is reset to 0 at the start of each row.
            Dim ListArray(200) As String
            Dim ListArrayCount As Double
            Dim ListItem As ListViewItem
            ' EntryCnt receives the voucher total from the count query. RecCnt numbers vouchers as
            ' the first line of each one is met. Both are copied into every main row's Tag; for
            ' example, the third of 40 vouchers ends its Tag with "3;40;".
            Dim EntryCnt As Long = 0
            Dim RecCnt As Long = 0
            Dim strNoofRecord As String
            Dim rsNoOfRecord As ADODB.Recordset
            ' Counts distinct voucher codes. The tran2 part gives one code per voucher with item
            ' lines, and the tran1 part gives one per cancelled voucher; UNION ALL adds the two
            ' lists inside the derived table v before counting. The cancelled part is always
            ' included, whatever ReportFilters(13) says.
            strNoofRecord = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & VchType.MatrialIssue & " "
            ' Series filter, repeated identically in all four query parts. A named series matches
            ' its own code. All series with tag grouping matches the group's list, and all series
            ' without it excludes series code 1291. The copies have to be changed together, or the
            ' count and the rows will disagree.
            If ReportFilters(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    strNoofRecord += " and seriescode in (" & strCompanySeries & ") "
                End If
                If bo.GeneralDetails.EnableTagSeriesGroup = False Then
                    strNoofRecord += " and seriescode <> 1291  "
                End If
            Else
                ' MasterSeriesName2Code is called again in each query part rather than once, with
                ' the same name and the same 11.
                strNoofRecord += " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 11) & "  "
            End If
            ' Both date bounds are inclusive and converted by getDateForDB. The same expression is
            ' used in every query, so the main rows and all detail lookups share one date range.
            strNoofRecord += " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "
            ' GROUP BY vchcode collapses a voucher's item lines into one row, so each voucher is
            ' counted once within this part.
            strNoofRecord += "  group by vchcode "
            strNoofRecord += " union all "
            ' The cancelled part reads tran1 rows of the same voucher type whose cancelled value
            ' is non-zero, restricted by the same series and date filters.
            strNoofRecord += " select vchcode from tran1 where vchtype=" & VchType.MatrialIssue & " and cancelled<>0"
            If ReportFilters(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    strNoofRecord += " and seriescode in (" & strCompanySeries & ") "
                End If
                If bo.GeneralDetails.EnableTagSeriesGroup = False Then
                    strNoofRecord += " and seriescode <> 1291  "
                End If
            Else
                strNoofRecord += " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 11) & "  "
            End If
            strNoofRecord += " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "
            ' The derived table needs the alias v for the outer count to select from it.
            strNoofRecord += "  group by vchcode ) as v  "
            rsNoOfRecord = New ADODB.Recordset
            rsNoOfRecord = ExecuteQuery.RunSqlQueryReturn(strNoofRecord, 1)
            ' An aggregate count without GROUP BY returns one row even when nothing matches,
            ' giving 0. The RecordCount check only guards against an empty recordset.
            If rsNoOfRecord.RecordCount > 0 Then
                EntryCnt = rsNoOfRecord.Fields("entryno").Value
            End If

            Dim strSQLQuery As String
            ' Main query: one row per tran2 item line with trantype 1 and the material-issue
            ' voucher type. Scalar subqueries look up the cancelled flag from tran1, the party and
            ' item texts, the item's unit code (master1.v1 of the item), the material centre name
            ' and the party's t10. Qty, price and amount come from the tran2 columns v1, v43 and
            ' v151.
            strSQLQuery = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            ' ReportFilters(3) and (4) are spliced in as column names, so they must name master1
            ' columns; they decide which master1 field is shown for the party and the item.
            strSQLQuery += " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
            strSQLQuery += " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            strSQLQuery += " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            strSQLQuery += "  (select t10 from master1 where code = tran2.v80) as gstno,"
            strSQLQuery += " v1  as qty , v43 as price,v151  as amount"
            strSQLQuery += " from tran2 "
            ' The series and date filters that follow are the same ones used in the count query.
            strSQLQuery += " where trantype=1  and vchtype = " & VchType.MatrialIssue & ""

            If ReportFilters(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    strSQLQuery += " and seriescode in (" & strCompanySeries & ") "
                End If
                If bo.GeneralDetails.EnableTagSeriesGroup = False Then
                    strSQLQuery += " and seriescode <> 1291  "
                End If
            Else
                strSQLQuery += " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 11) & "  "
            End If
            strSQLQuery += " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "

            ' When cancelled vouchers are requested, each cancelled tran1 voucher adds one
            ' placeholder row. It has srno and mastercode1 0, cancel 1, item text '0', and unit,
            ' qty, price and amount all 0. Its party comes from tran1.v1 and its material centre
            ' from tran1.v2. The UNION ALL needs both parts to have the same column count and
            ' order.
            If ReportFilters(13) = "Y" Then
                strSQLQuery += " union all "
                strSQLQuery += " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,1 as cancel,   "
                strSQLQuery += " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
                ' The placeholder item text is '0', so a cancelled voucher shows "0" under Item
                ' Name and 0 under Qty.
                strSQLQuery += " '0' as itemName ,0 as unit,"
                strSQLQuery += " (select name from master1 where code=tran1.v2) as MC,"
                strSQLQuery += "   (select t10 from master1 where code = tran1.v1) as gstno,"
                strSQLQuery += " 0 as qty , 0 as price,0  as amount"
                strSQLQuery += " from tran1 "
                strSQLQuery += " where vchtype=" & VchType.MatrialIssue & " and cancelled<>0 "

                If ReportFilters(0) = "--All Series--" Then
                    If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                        strSQLQuery += " and seriescode in (" & strCompanySeries & ") "
                    End If
                    If bo.GeneralDetails.EnableTagSeriesGroup = False Then
                        strSQLQuery += " and seriescode <> 1291  "
                    End If
                Else
                    strSQLQuery += " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), 11) & "  "
                End If
                strSQLQuery += " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "
            End If

            ' Ordering by date, voucher number, voucher code and srno keeps every line of a
            ' voucher adjacent and in line order. The tmpvchcode comparison depends on this to
            ' print a voucher's header cells only once.
            strSQLQuery += "  ) as v order by dated,vchno,vchcode,srno "

            Dim rstGetMatIssueList As New ADODB.Recordset
            ' Reused for each row's work order lookup.
            Dim rstGetMatIssueList1 As New ADODB.Recordset
            rstGetMatIssueList = ExecuteQuery.RunSqlQueryReturn(strSQLQuery, 1)

            ' Strwonolist and strprorgrp collect the work order numbers and process group names
            ' for the current row and are emptied at the start of each row.
            Dim Strwonolist, strprorgrp As String
            Strwonolist = "" : strprorgrp = ""
            ' Header and footer labels are filled first. Lbl_Header4 and Lbl_Header5 are written
            ' afterwards, so the series name and the date range are the texts they end up showing.
            DisplayReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
            ' The range shows the same two filter dates as the queries, either converted for the
            ' company date type or formatted as dd-MM-yyyy.
            If Comp_CompanyDateType = CompanyDateType2 Then
                Lbl_Header5.Text = "From : " & Conversion_Gregorian_to_M_Date(ReportFilters(1)) & " To : " & Conversion_Gregorian_to_M_Date(ReportFilters(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            ' Starting at 1 makes the progress value reach 100 on the last row.
            tmpPerformCalc = 1

            While Not rstGetMatIssueList.EOF
                ' reportAbort is a class-level flag checked before each row. Exit Sub keeps the
                ' rows already added and skips hiding the progress bar. Both the cancel path and a
                ' finished run set the flag True, so it must be False when a build starts, or no
                ' row is read.
                If reportAbort = True Then
                    Exit Sub
                End If
                ' Percent of rows handled. With 3 rows the values are 33.33, 66.67 and 100, which
                ' the Integer Value property receives as 33, 67 and 100.
                PrgressBar.Value = (tmpPerformCalc / rstGetMatIssueList.RecordCount) * 100
                tmpPerformCalc += 1

                Strwonolist = "" : strprorgrp = ""
                ' The work order lookup runs for every recordset row, although its text is shown
                ' only on a voucher's first line.
                If ReportFilters(12) = "Y" Then
                    ' It takes the vchitemref rows with method 1 whose refcode appears on method 2
                    ' rows of this voucher. It returns each distinct vchno with the parentgrp of
                    ' the mastertype 206 master1 row named by v.v4.
                    rstGetMatIssueList1 = ExecuteQuery.RunSqlQueryReturn("select  distinct  vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchtype=" & VchType.MatrialIssue & " and vchcode=" & rstGetMatIssueList.Fields("vchcode").Value & ")", 1)
                    If rstGetMatIssueList1.RecordCount > 0 Then
                        While Not rstGetMatIssueList1.EOF
                            ' Each match appends its trimmed vchno between a leading space and " ;
                            ' ". Example: matches W1 and W2 give " W1 ;  W2 ; ", which is trimmed
                            ' to "W1 ;  W2 ;" when shown. Process group codes become names and are
                            ' joined the same way.
                            Strwonolist = Strwonolist & " " & Trim(rstGetMatIssueList1.Fields("vchno").Value) & " ; "
                            strprorgrp = strprorgrp & " " & MasterService.MasterCode2Name(rstGetMatIssueList1.Fields("processgrp").Value) & " ; "
                            rstGetMatIssueList1.MoveNext()
                        End While
                    End If
                End If
                ' Slots 0 to 9 are blanked and writing restarts at slot 0; the rest of the buffer
                ' is cleared after the main row is added.
                ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = "" : ListArray(9) = "" : ListArrayCount = 0
                ' A changed voucher code marks the first line of a voucher. RecCnt increases, and
                ' the date, number, work order, party, tax number and material centre cells are
                ' filled. Later lines of the same voucher take the Else branch and write blanks in
                ' the same positions, so the item cells stay under the right columns.
                If tmpvchcode <> rstGetMatIssueList.Fields("vchcode").Value Then
                    RecCnt = RecCnt + 1
                    If Comp_CompanyDateType = CompanyDateType2 Then
                        ListArray(ListArrayCount) = Conversion_Gregorian_to_M_Date(rstGetMatIssueList.Fields("dated").Value)
                    Else
                        ListArray(ListArrayCount) = Format(rstGetMatIssueList.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ListArrayCount = ListArrayCount + 1
                    ' The voucher number is trimmed before display.
                    ListArray(ListArrayCount) = Trim(rstGetMatIssueList.Fields("vchno").Value)
                    ListArrayCount = ListArrayCount + 1
                    If ReportFilters(12) = "Y" Then
                        ' An empty work order list still writes two blank cells, so Party Name
                        ' keeps its column.
                        If Not IsDBNull(Trim(Strwonolist)) Then
                            If Len(Trim(Strwonolist)) = 0 Then
                                ListArray(ListArrayCount) = ""
                                ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = ""
                                ListArrayCount = ListArrayCount + 1
                            Else
                                ' The work order list and the process group list are written as a
                                ' pair, in the order the lookup returned them.
                                ListArray(ListArrayCount) = Trim(Strwonolist)
                                ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = Trim(strprorgrp)
                                ListArrayCount = ListArrayCount + 1
                            End If
                        Else
                            ListArray(ListArrayCount) = ""
                            ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = ""
                            ListArrayCount = ListArrayCount + 1
                        End If
                    End If
                    ' Null party and tax number values become empty text instead of reaching the
                    ' array as DBNull.
                    If Not IsDBNull(rstGetMatIssueList.Fields("partyName").Value) Then
                        ListArray(ListArrayCount) = rstGetMatIssueList.Fields("partyName").Value
                    Else
                        ListArray(ListArrayCount) = ""
                    End If
                    ListArrayCount = ListArrayCount + 1
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(rstGetMatIssueList.Fields("gstno").Value) Then
                            ListArray(ListArrayCount) = rstGetMatIssueList.Fields("gstno").Value
                        Else
                            ListArray(ListArrayCount) = ""
                        End If
                        ListArrayCount = ListArrayCount + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        ' Concatenating with "" gives text even when MC is DBNull.
                        ListArray(ListArrayCount) = rstGetMatIssueList.Fields("MC").Value & ""
                        ListArrayCount = ListArrayCount + 1
                    End If
                Else
                    ' For continuation lines, the date, number and work order cells are "" while
                    ' party, tax number and material centre get a single space. The number of
                    ' cells written equals the first-line branch for the same filters.
                    ListArray(ListArrayCount) = ""
                    ListArrayCount = ListArrayCount + 1
                    ListArray(ListArrayCount) = ""
                    ListArrayCount = ListArrayCount + 1
                    If ReportFilters(12) = "Y" Then
                        ListArray(ListArrayCount) = ""
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = ""
                        ListArrayCount = ListArrayCount + 1
                    End If
                    ListArray(ListArrayCount) = " "
                    ListArrayCount = ListArrayCount + 1
                    If ReportFilters(7) = "Y" Then
                        ListArray(ListArrayCount) = " "
                        ListArrayCount = ListArrayCount + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        ListArray(ListArrayCount) = " "
                        ListArrayCount = ListArrayCount + 1
                    End If
                End If
                ' Updated after the comparison, so the next row is compared with this one.
                tmpvchcode = rstGetMatIssueList.Fields("vchcode").Value

                ListArray(ListArrayCount) = rstGetMatIssueList.Fields("itemName").Value
                ListArrayCount = ListArrayCount + 1
                ' Quantities are shown and totalled as positive numbers: a value above 0 is used
                ' as it is, and anything else is negated. Example: lines with qty -5 and -3 show 5
                ' and 3, and the Qty footer slot goes from empty to 5 to 8, each sum passed
                ' through MakeValid with 2.
                If rstGetMatIssueList.Fields("qty").Value > 0 Then

                    ListArray(ListArrayCount) = Conversion(rstGetMatIssueList.Fields("qty").Value, QtyDecimal)
                    ' An empty footer slot is set to 0 first. The + with a Double then converts
                    ' the stored text back to a number before adding.
                    If Len(Trim(Throw_Total_Footer(ListArrayCount))) = 0 Then Throw_Total_Footer(ListArrayCount) = 0
                    ' Each slot of Throw_Total_Footer is the running total for the column at the
                    ' same position. Nothing in this method clears it before the first addition.
                    Throw_Total_Footer(ListArrayCount) = MakeValid(Throw_Total_Footer(ListArrayCount) + CDbl(rstGetMatIssueList.Fields("qty").Value), 2)
                    ListArrayCount = ListArrayCount + 1
                Else
                    ListArray(ListArrayCount) = Conversion(rstGetMatIssueList.Fields("qty").Value * -1, QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(ListArrayCount))) = 0 Then Throw_Total_Footer(ListArrayCount) = 0
                    Throw_Total_Footer(ListArrayCount) = MakeValid(Throw_Total_Footer(ListArrayCount) + CDbl(rstGetMatIssueList.Fields("qty").Value * -1), 2)
                    ListArrayCount = ListArrayCount + 1
                End If
                ' The unit cell turns the master1.v1 code of the item into its name; cancelled
                ' placeholder rows pass 0.
                ListArray(ListArrayCount) = MasterService.MasterCode2Name(rstGetMatIssueList.Fields("unit").Value)
                ListArrayCount = ListArrayCount + 1
                If ReportFilters(6) = "Y" Then
                    ' Price is formatted but not totalled. Amount is totalled in its own footer
                    ' slot without the sign change applied to quantity. Example: amounts 100 and
                    ' 250.5 bring the Amount slot to 350.5, as returned by MakeValid with 2.
                    ListArray(ListArrayCount) = MakeValid(rstGetMatIssueList.Fields("price").Value, ItemPriceDecimal)
                    ListArrayCount = ListArrayCount + 1
                    ListArray(ListArrayCount) = MakeValid(rstGetMatIssueList.Fields("amount").Value, CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ListArrayCount))) = 0 Then Throw_Total_Footer(ListArrayCount) = 0
                    Throw_Total_Footer(ListArrayCount) = MakeValid(Throw_Total_Footer(ListArrayCount) + CDbl(rstGetMatIssueList.Fields("amount").Value), 2)
                    ListArrayCount = ListArrayCount + 1
                End If

                '------------ Store Optional field -------------
                If ReportFilters(14) = "Y" Then
                    Dim strOPField As String = "select * from vchotherinfo where vchcode=" & rstGetMatIssueList.Fields("vchcode").Value & ""
                    Dim rsOPField As New ADODB.Recordset
                    rsOPField = ExecuteQuery.RunSqlQueryReturn(strOPField, 1)
                    If rsOPField.RecordCount > 0 Then
                        ' op1 to op20 are placed in order after the last fixed cell. With a single
                        ' series, only the first OptFld of them sit under captioned columns; with
                        ' all series they line up with Op1 to Op20.
                        ListArray(ListArrayCount) = rsOPField.Fields("op1").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op2").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op3").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op4").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op5").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op6").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op7").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op8").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op9").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op10").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op11").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op12").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op13").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op14").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op15").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op16").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op17").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op18").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op19").Value
                        ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = rsOPField.Fields("op20").Value
                        ListArrayCount = ListArrayCount + 1
                    End If
                End If

                ' The main row's Tag packs the voucher code, series code, voucher type, RecCnt and
                ' EntryCnt, each followed by ";". Lines of the same voucher share one RecCnt, and
                ' the detail rows added below get no Tag.
                ListItem = New ListViewItem(ListArray)
                ListItem.Tag = rstGetMatIssueList.Fields("Vchcode").Value & ";" & rstGetMatIssueList.Fields("SeriesCode").Value & ";" & VchType.MatrialIssue & ";" & RecCnt & ";" & EntryCnt & ";"
                MastList.Items.Add(ListItem)
                ' Blanking the whole buffer here keeps this row's texts out of the detail rows
                ' built next.
                For clearIdx As Integer = 0 To ListArray.Length - 1
                    ListArray(clearIdx) = ""
                Next

                'Serial No Entry
                If ReportFilters(8) = "Y" Then
                    ' Serial rows are matched on item code, the line's srno (VchItemSN), voucher
                    ' type, voucher code and the report's date range.
                    Dim strItemSerial As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rstGetMatIssueList.Fields("mastercode1").Value & " and VchItemSN=" & rstGetMatIssueList.Fields("srno").Value & " and vchtype=" & VchType.MatrialIssue & " and vchcode=" & rstGetMatIssueList.Fields("vchcode").Value & ""
                    strItemSerial += " and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    strItemSerial = strItemSerial & ""
                    Dim rsItemSerial As New ADODB.Recordset
                    ' When at least one serial row exists, a green caption row is added first. Its
                    ' leading cells repeat the blank pattern of a continuation line, so the
                    ' caption falls in the Item Name column.
                    rsItemSerial = ExecuteQuery.RunSqlQueryReturn(strItemSerial, 1)
                    ListArrayCount = 0
                    If rsItemSerial.RecordCount > 0 Then
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(12) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        End If
                        ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(7) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        ' After the caption come blanks for Qty and Unit and, with prices on,
                        ' Price and Amount. This gives the same cell count as a main row without
                        ' optional fields.
                        ListArray(ListArrayCount) = "***** serial no. wise details *****" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(6) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        End If
                        ListItem = New ListViewItem(ListArray)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)


                    End If
                    ' Each serial row whose vchtype is not 0 becomes a chocolate-coloured row. Its
                    ' Item Name cell holds the serial number, the quantity and, with prices on,
                    ' v3, joined by a space, Space(5) and a space, which makes seven spaces.
                    ' Example: serial SN1 with mainqty -2 reads SN1, seven spaces, then MakeValid
                    ' of 2.
                    While Not rsItemSerial.EOF
                        ListArrayCount = 0

                        If rsItemSerial.Fields("vchtype").Value <> 0 Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(12) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(7) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            ' Negative mainqty and v3 values are negated, so serial quantities
                            ' read positive like the main Qty column; zero and positive values
                            ' stay as they are.
                            If rsItemSerial.Fields("mainqty").Value >= 0 Then

                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = rsItemSerial.Fields("serialno").Value & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("mainqty").Value, 2) & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("v3").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = rsItemSerial.Fields("serialno").Value & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("mainqty").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = rsItemSerial.Fields("serialno").Value & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("v3").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = rsItemSerial.Fields("serialno").Value & " " & Space(5) & " " & MakeValid(rsItemSerial.Fields("mainqty").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            End If
                            ' Trailing blanks keep the detail row the same width as its caption
                            ' row.
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(6) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListItem = New ListViewItem(ListArray)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsItemSerial.MoveNext()
                    End While
                End If

                'Batch No Entry
                If ReportFilters(9) = "Y" Then
                    ' Batch rows follow the serial pattern. They match batchdetails on mastercode2
                    ' equal to the line's item code and itemsrno equal to its srno, plus the
                    ' voucher type, voucher code and date range.
                    Dim strbatchnolist As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rstGetMatIssueList.Fields("mastercode1").Value & " and itemsrno=" & rstGetMatIssueList.Fields("srno").Value & " and vchtype=" & VchType.MatrialIssue & " and vchcode=" & rstGetMatIssueList.Fields("vchcode").Value & " "
                    strbatchnolist += "and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    strbatchnolist = strbatchnolist & ""
                    Dim rsbatchnolist As New ADODB.Recordset
                    rsbatchnolist = ExecuteQuery.RunSqlQueryReturn(strbatchnolist, 1)
                    ListArrayCount = 0
                    If rsbatchnolist.RecordCount > 0 Then
                        ' Green caption row under Item Name, built with the same blank prefix as
                        ' the serial caption.
                        ListArray(0) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(12) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        End If
                        ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(7) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        ListArray(ListArrayCount) = "***** Batch no. wise details *****" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(6) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        End If
                        ListItem = New ListViewItem(ListArray)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)
                    End If
                    While Not rsbatchnolist.EOF
                        ListArrayCount = 0

                        ' Rows with vchtype 0 are skipped, although the caption row has already
                        ' been added once any batch row exists.
                        If rsbatchnolist.Fields("vchtype").Value <> 0 Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(12) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(7) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            ' Same sign rule as serial rows: negative mainqty and v3 values are
                            ' negated before formatting.
                            If rsbatchnolist.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = rsbatchnolist.Fields("batchno").Value & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("mainqty").Value, 2) & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("v3").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = rsbatchnolist.Fields("batchno").Value & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("mainqty").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = rsbatchnolist.Fields("batchno").Value & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("v3").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = rsbatchnolist.Fields("batchno").Value & " " & Space(5) & " " & MakeValid(rsbatchnolist.Fields("mainqty").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            End If
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(6) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListItem = New ListViewItem(ListArray)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsbatchnolist.MoveNext()
                    End While
                End If

                'Parameter wise details
                If ReportFilters(10) = "Y" Then
                    ' Parameter details: the item's group is found with MasterCode2ParGrpCode and
                    ' loaded, to read its ParameterConfigType.
                    Dim strparalist As String
                    Dim NumberOfPara As Object
                    Dim tmpItemGrp As MasterConfig.udtMasterItemGrp
                    Dim rsparalist As ADODB.Recordset
                    tmpItemGrp = MasterConfig.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(rstGetMatIssueList.Fields("mastercode1").Value))
                    ' A ParameterConfigType of 0 reads the parameterconfig rows stored under
                    ' itemgrpcode -1, and any other value reads those of the item's own parent
                    ' group. Each configuration row supplies the number of parameters and the
                    ' labels p1 to p5.
                    If tmpItemGrp.ParameterConfigType = 0 Then
                        strparalist = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        strparalist = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rstGetMatIssueList.Fields("mastercode1").Value & ")"
                    End If
                    rsparalist = New ADODB.Recordset
                    rsparalist = ExecuteQuery.RunSqlQueryReturn(strparalist, 1)
                    ' The itemparameterdetails query runs once per configuration row found.
                    ' Several matching configuration rows therefore produce the caption and detail
                    ' rows once for each.
                    While Not rsparalist.EOF
                        ListArray(0) = "" : ListArray(1) = "" : ListArray(2) = "" : ListArray(3) = "" : ListArray(4) = "" : ListArray(5) = "" : ListArray(6) = "" : ListArray(7) = "" : ListArray(8) = ""
                        ' NumberOfPara decides how many label and value pairs each detail row
                        ' prints.
                        NumberOfPara = rsparalist.Fields("numberofparameter").Value
                        ' munit is the name of the item's unit: the item's master1.v1 code, then
                        ' that code's name. It is repeated on each detail row.
                        Dim stritemparalist As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rstGetMatIssueList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rstGetMatIssueList.Fields("mastercode1").Value & ""
                        stritemparalist = stritemparalist & " and itemsrno=" & rstGetMatIssueList.Fields("srno").Value & " and vchcode=" & rstGetMatIssueList.Fields("Vchcode").Value & " and vchtype=" & VchType.MatrialIssue & ""
                        stritemparalist = stritemparalist & " and dated >= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(2)), 0, False) & " "

                        Dim rsitemparalist As New ADODB.Recordset
                        rsitemparalist = ExecuteQuery.RunSqlQueryReturn(stritemparalist, 1)
                        ' The caption is added only when this configuration row has details for
                        ' the line.
                        If rsitemparalist.RecordCount > 0 Then
                            ListArrayCount = 0
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(12) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(7) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            ListArray(ListArrayCount) = "***** Parameters wise details *****" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(6) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListItem = New ListViewItem(ListArray)
                            ListItem.ForeColor = Color.Green
                            MastList.Items.Add(ListItem)

                            While Not rsitemparalist.EOF
                                ListArrayCount = 0
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                If ReportFilters(12) = "Y" Then
                                    ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                    ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                End If
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                                If ReportFilters(7) = "Y" Then
                                    ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                                End If

                                ' Each detail row's Item Name cell lists one "Pn(label) : value"
                                ' pair per configured parameter, followed by the quantity and
                                ' unit; only NumberOfPara values 1 to 5 are handled. Example:
                                ' NumberOfPara 2 with labels Size and Colour, parameter codes
                                ' naming L and Red, mainqty -4 and unit Pcs gives "P1(Size) : L ,
                                ' P2(Colour) : Red , Qty : 4(Pcs)", with the 4 as formatted by
                                ' MakeValid with 2.
                                If rsitemparalist.Fields("mainqty").Value >= 0 Then
                                    If NumberOfPara = 1 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 2 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 3 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 4 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , P4(" & rsparalist.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para4").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 5 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , P4(" & rsparalist.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para4").Value) & " , P5(" & rsparalist.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para5").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    End If
                                Else
                                    ' For negative quantities the text is built the same way, with
                                    ' only the quantity negated.
                                    If NumberOfPara = 1 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value * -1, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 2 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value * -1, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 3 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value * -1, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 4 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , P4(" & rsparalist.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para4").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value * -1, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    ElseIf NumberOfPara = 5 Then
                                        ListArray(ListArrayCount) = "P1(" & rsparalist.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para1").Value) & " , P2(" & rsparalist.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para2").Value) & " , P3(" & rsparalist.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para3").Value) & " , P4(" & rsparalist.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para4").Value) & " , P5(" & rsparalist.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsitemparalist.Fields("para5").Value) & " , Qty : " & MakeValid(rsitemparalist.Fields("mainqty").Value * -1, 2) & "(" & rsitemparalist.Fields("munit").Value & ")"
                                        ListArrayCount = ListArrayCount + 1
                                    End If
                                End If
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                    ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                End If
                                ' Parameter rows are chocolate-coloured like the other detail
                                ' rows.
                                ListItem = New ListViewItem(ListArray)
                                ListItem.ForeColor = Color.Chocolate
                                MastList.Items.Add(ListItem)
                                rsitemparalist.MoveNext()
                            End While
                        End If
                        ' Moves to the next configuration row, which repeats the detail query for
                        ' the same line.
                        rsparalist.MoveNext()
                    End While
                End If


                'MRP wise details
                If ReportFilters(11) = "Y" Then
                    ' MRP details follow the serial pattern against itemmrpwisedetails, matched by
                    ' item code, itemsrno, voucher type, voucher code and date range. Each row's
                    ' text starts with "MRP:" and the mrp value.
                    Dim strmrplist As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rstGetMatIssueList.Fields("mastercode1").Value & " and itemsrno=" & rstGetMatIssueList.Fields("srno").Value & " and vchtype=" & VchType.MatrialIssue & " and vchcode=" & rstGetMatIssueList.Fields("vchcode").Value & ""
                    strmrplist += " and dated>= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " and dated<=" & getDateForDB(CDate(ReportFilters(2)), 0, False) & ""
                    strmrplist = strmrplist & ""
                    Dim rsmrplist As New ADODB.Recordset
                    rsmrplist = ExecuteQuery.RunSqlQueryReturn(strmrplist, 1)
                    ' The green caption row is added only when MRP rows exist for the line.
                    If rsmrplist.RecordCount > 0 Then
                        ListArrayCount = 0
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(12) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        End If
                        ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(7) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                        End If
                        ListArray(ListArrayCount) = "***** MRP wise details *****" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                        If ReportFilters(6) = "Y" Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = ""
                        End If
                        ListItem = New ListViewItem(ListArray)
                        ListItem.ForeColor = Color.Green
                        MastList.Items.Add(ListItem)
                    End If
                    While Not rsmrplist.EOF
                        ListArrayCount = 0

                        ' MRP rows with vchtype 0 are skipped, as in the serial and batch
                        ' sections.
                        If rsmrplist.Fields("vchtype").Value <> 0 Then
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(12) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(7) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                ListArray(ListArrayCount) = " " : ListArrayCount = ListArrayCount + 1
                            End If
                            ' Same sign rule: negative mainqty and v3 values are negated so the
                            ' printed figures read positive.
                            If rsmrplist.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = "MRP:" & rsmrplist.Fields("mrp").Value & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("mainqty").Value, 2) & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("v3").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = "MRP:" & rsmrplist.Fields("mrp").Value & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("mainqty").Value, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    ListArray(ListArrayCount) = "MRP:" & rsmrplist.Fields("mrp").Value & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("v3").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                Else
                                    ListArray(ListArrayCount) = "MRP:" & rsmrplist.Fields("mrp").Value & " " & Space(5) & " " & MakeValid(rsmrplist.Fields("mainqty").Value * -1, 2)
                                    ListArrayCount = ListArrayCount + 1
                                End If
                            End If
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            If ReportFilters(6) = "Y" Then
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                                ListArray(ListArrayCount) = "" : ListArrayCount = ListArrayCount + 1
                            End If
                            ListItem = New ListViewItem(ListArray)
                            ListItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListItem)
                        End If
                        rsmrplist.MoveNext()
                    End While
                End If

                ' The main cursor advances only after all of a line's detail rows are added, so
                ' the details sit directly under their own line.
                rstGetMatIssueList.MoveNext()
            End While

            ' A completed run sets the same flags as the cancel path and hides the progress bar.
            ' Because reportAbort is left True, the next build must clear it first.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
