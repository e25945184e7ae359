' Builds the stock journal register in the given ListView. It first lays out the columns from the
' ReportFilters flags, then runs one query over tran2 lines of voucher type 8 in the chosen date
' range and turns each line into a row. Below each row it can add serial, batch, parameter and MRP
' sub-rows, each read by its own per-line query. Columns and row cells follow the same flags in
' the same order, so a cell written at index k lands under the k-th column added. Quantity and
' amount sums build up in Throw_Total_Footer by cell index and go to Store_Last at the end.
Imports ADODB

Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is an ArrayList read by index. 0 is the series name or "--All Series--"; 1 and
    ''' 2 are the date range; 3 is a master1 column used as the item name; 4 adds Location cells and
    ''' 5 adds Price and Amount cells. 6, 8, 7 and 9 add serial, batch, parameter and MRP sub-rows.
    ''' 10 adds optional-field columns, and 11 lets vouchers whose tran1.v40 is 0 into the list. A
    ''' flag counts as on only when it equals "Y"; the filler-column test also checks 4 and 5 for
    ''' "N". ReportReload and Throw_Total_Footer are written back to the caller.
    ''' </summary>
    Public Sub loadInvRegStdStockJournalRegister(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Line counter for the progress bar; it is set to 1 just before the main loop and rises
        ' once per tran2 line, never for sub-rows.
        Dim tmpslcnt As Long
        ' Filled only when one series is chosen and flag 10 is "Y". Its OptFld count and its
        ' udtMasterOptionalFld captions decide which optional columns exist and what they are
        ' called.
        Dim udtVchSeriesConfig As ConfigurationInfo.udtVoucherSeriesConfig

        ' optNfld set True means optional field N gets a column, a subselect in the main query and
        ' a cell on each line with srno of 1000 or more. All start False, so when flag 10 is off,
        ' or a series has an OptFld outside 1 to 20, no optional field is used anywhere.
        Dim opt1fld As Boolean
        Dim opt2fld As Boolean
        Dim opt3fld As Boolean
        Dim opt4fld As Boolean
        Dim opt5fld As Boolean
        Dim opt6fld As Boolean
        Dim opt7fld As Boolean
        Dim opt8fld As Boolean
        Dim opt9fld As Boolean
        Dim opt10fld As Boolean
        Dim opt11fld As Boolean
        Dim opt12fld As Boolean
        Dim opt13fld As Boolean
        Dim opt14fld As Boolean
        Dim opt15fld As Boolean
        Dim opt16fld As Boolean
        Dim opt17fld As Boolean
        Dim opt18fld As Boolean
        Dim opt19fld As Boolean
        Dim opt20fld As Boolean

        ' Column captions for the optional fields. Each one is read only when its matching optNfld
        ' flag is True, so captions of unset fields are never shown.
        Dim opf1 As String
        Dim opf2 As String
        Dim opf3 As String
        Dim opf4 As String
        Dim opf5 As String
        Dim opf6 As String
        Dim opf7 As String
        Dim opf8 As String
        Dim opf9 As String
        Dim opf10 As String
        Dim opf11 As String
        Dim opf12 As String
        Dim opf13 As String
        Dim opf14 As String
        Dim opf15 As String
        Dim opf16 As String
        Dim opf17 As String
        Dim opf18 As String
        Dim opf19 As String
        Dim opf20 As String

        ' The rebuild is skipped when the RefreshReport box is checked and ReportReload is already
        ' True. The list, labels and totals stay as they are; only the end-of-run globals and the
        ' progress bar are reset, which EndProc then does a second time.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            Dim opt1Sel As Boolean = False
            Dim opt2Sel As Boolean = False
            Dim opt3Sel As Boolean = False
            ' Marking the report as loaded sends the next call that has RefreshReport checked into
            ' the skip branch above. That lasts until the caller sets ReportReload back to False.
            ReportReload = True
            LableHading.Text = "Stock Journal Register"
            ' Items and columns are cleared before anything is added, so each rebuild starts from
            ' an empty grid and the column indices below count from zero again.
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            ' Extra WHERE text that limits the main query to the series codes of the report
            ' branch. It stays empty when ReportBranchName is "ALL", or when ReportBranchGroup is
            ' neither "ONE" nor "GROUP"; in both cases series are not restricted by branch.
            Dim tmpadd1 As String = ""
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    ' GetRepItemWiseFor supplies the text inside the IN list. Its second argument
                    ' is False for "ONE" and True for "GROUP", and that is the only difference
                    ' between the two branches. The text starts with " and", so it can be appended
                    ' straight after the date range.
                    tmpadd1 = tmpadd1 & " and seriescode in (" & GetRepItemWiseFor(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    tmpadd1 = tmpadd1 & " and seriescode in (" & GetRepItemWiseFor(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
            ' Fixed columns at indices 0 to 3. Each main row writes its cells in this same order:
            ' date, voucher number, item name and unit.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' The Location column shifts every later column right by one. The row loop writes
            ' MCName at index 4 under the same flag, so the two places must stay in step or every
            ' later cell slides under the wrong heading.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            End If
            ' Without Location, Qty Generated is index 4 and Qty Consumed index 5; with Location
            ' they are 5 and 6. Lines with srno below 1000 fill the first of the two and the rest
            ' fill the second, so each column gets its own footer total.
            MastList.Columns.Add("Qty Generated", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty Consumed", 100, HorizontalAlignment.Right)
            ' Price and Amount follow the two quantity columns. They appear only when flag 5 is
            ' "Y", the same test the row loop uses before writing price and amount cells, so the
            ' layout and the cells agree.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Optional-field columns come after all the fixed ones, so their cells start right
            ' after Amount, or right after Qty Consumed when flag 5 is off.
            If ReportFilters(10) = "Y" Then
                ' With every series listed there is no single series configuration to read, so all
                ' twenty fields are shown under the plain captions Op1 to Op20.
                If ReportFilters(0) = "--All Series--" Then
                    opt1fld = True
                    opt2fld = True
                    opt3fld = True
                    opt4fld = True
                    opt5fld = True
                    opt6fld = True
                    opt7fld = True
                    opt8fld = True
                    opt9fld = True
                    opt10fld = True
                    opt11fld = True
                    opt12fld = True
                    opt13fld = True
                    opt14fld = True
                    opt15fld = True
                    opt16fld = True
                    opt17fld = True
                    opt18fld = True
                    opt19fld = True
                    opt20fld = True
                    opf1 = "Op1"
                    opf2 = "Op2"
                    opf3 = "Op3"
                    opf4 = "Op4"
                    opf5 = "Op5"
                    opf6 = "Op6"
                    opf7 = "Op7"
                    opf8 = "Op8"
                    opf9 = "Op9"
                    opf10 = "Op10"
                    opf11 = "Op11"
                    opf12 = "Op12"
                    opf13 = "Op13"
                    opf14 = "Op14"
                    opf15 = "Op15"
                    opf16 = "Op16"
                    opf17 = "Op17"
                    opf18 = "Op18"
                    opf19 = "Op19"
                    opf20 = "Op20"
                Else
                    ' Loads the configuration of the chosen series. The series name is mapped to a
                    ' code with voucher type 8, the same type the main query filters on.
                    ' "OptionalWindow" and 0 are passed to LoadVoucherSeriesConfig as they stand.
                    udtVchSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), 8), "OptionalWindow", 0)
                    ' OptFld is treated as a count n, and the chain turns on fields 1 to n. For
                    ' example, OptFld = 3 sets opt1fld to opt3fld, giving three extra columns,
                    ' three subselects op1 to op3 and three cells per consumed line. A value of 0,
                    ' or anything above 20, turns on none.
                    If udtVchSeriesConfig.OptFld = 1 Then
                        opt1fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 2 Then
                        opt1fld = True
                        opt2fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 3 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 4 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 5 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 6 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 7 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 8 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 9 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 10 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 11 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 12 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 13 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 14 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 15 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 16 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                        opt16fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 17 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                        opt16fld = True
                        opt17fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 18 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                        opt16fld = True
                        opt17fld = True
                        opt18fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 19 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                        opt16fld = True
                        opt17fld = True
                        opt18fld = True
                        opt19fld = True
                    ElseIf udtVchSeriesConfig.OptFld = 20 Then
                        opt1fld = True
                        opt2fld = True
                        opt3fld = True
                        opt4fld = True
                        opt5fld = True
                        opt6fld = True
                        opt7fld = True
                        opt8fld = True
                        opt9fld = True
                        opt10fld = True
                        opt11fld = True
                        opt12fld = True
                        opt13fld = True
                        opt14fld = True
                        opt15fld = True
                        opt16fld = True
                        opt17fld = True
                        opt18fld = True
                        opt19fld = True
                        opt20fld = True
                    End If
                    ' Field N takes its caption from udtMasterOptionalFld(N - 1), so the
                    ' structure's zero-based list lines up with the one-based flag names.
                    If opt1fld Then opf1 = udtVchSeriesConfig.udtMasterOptionalFld(0).Caption
                    If opt2fld Then opf2 = udtVchSeriesConfig.udtMasterOptionalFld(1).Caption
                    If opt3fld Then opf3 = udtVchSeriesConfig.udtMasterOptionalFld(2).Caption
                    If opt4fld Then opf4 = udtVchSeriesConfig.udtMasterOptionalFld(3).Caption
                    If opt5fld Then opf5 = udtVchSeriesConfig.udtMasterOptionalFld(4).Caption
                    If opt6fld Then opf6 = udtVchSeriesConfig.udtMasterOptionalFld(5).Caption
                    If opt7fld Then opf7 = udtVchSeriesConfig.udtMasterOptionalFld(6).Caption
                    If opt8fld Then opf8 = udtVchSeriesConfig.udtMasterOptionalFld(7).Caption
                    If opt9fld Then opf9 = udtVchSeriesConfig.udtMasterOptionalFld(8).Caption
                    If opt10fld Then opf10 = udtVchSeriesConfig.udtMasterOptionalFld(9).Caption
                    If opt11fld Then opf11 = udtVchSeriesConfig.udtMasterOptionalFld(10).Caption
                    If opt12fld Then opf12 = udtVchSeriesConfig.udtMasterOptionalFld(11).Caption
                    If opt13fld Then opf13 = udtVchSeriesConfig.udtMasterOptionalFld(12).Caption
                    If opt14fld Then opf14 = udtVchSeriesConfig.udtMasterOptionalFld(13).Caption
                    If opt15fld Then opf15 = udtVchSeriesConfig.udtMasterOptionalFld(14).Caption
                    If opt16fld Then opf16 = udtVchSeriesConfig.udtMasterOptionalFld(15).Caption
                    If opt17fld Then opf17 = udtVchSeriesConfig.udtMasterOptionalFld(16).Caption
                    If opt18fld Then opf18 = udtVchSeriesConfig.udtMasterOptionalFld(17).Caption
                    If opt19fld Then opf19 = udtVchSeriesConfig.udtMasterOptionalFld(18).Caption
                    If opt20fld Then opf20 = udtVchSeriesConfig.udtMasterOptionalFld(19).Caption

                End If
                ' Columns are added in flag order 1 to 20. That matches the order of the
                ' subselects in the query and the order of the cells written on consumed lines;
                ' changing the order in one of the three places breaks the pairing of captions and
                ' values.
                If opt1fld Then
                    MastList.Columns.Add(opf1, 100, HorizontalAlignment.Left)
                End If
                If opt2fld Then
                    MastList.Columns.Add(opf2, 100, HorizontalAlignment.Left)
                End If
                If opt3fld Then
                    MastList.Columns.Add(opf3, 100, HorizontalAlignment.Left)
                End If
                If opt4fld Then
                    MastList.Columns.Add(opf4, 100, HorizontalAlignment.Left)
                End If
                If opt5fld Then
                    MastList.Columns.Add(opf5, 100, HorizontalAlignment.Left)
                End If
                If opt6fld Then
                    MastList.Columns.Add(opf6, 100, HorizontalAlignment.Left)
                End If
                If opt7fld Then
                    MastList.Columns.Add(opf7, 100, HorizontalAlignment.Left)
                End If
                If opt8fld Then
                    MastList.Columns.Add(opf8, 100, HorizontalAlignment.Left)
                End If
                If opt9fld Then
                    MastList.Columns.Add(opf9, 100, HorizontalAlignment.Left)
                End If
                If opt10fld Then
                    MastList.Columns.Add(opf10, 100, HorizontalAlignment.Left)
                End If
                If opt11fld Then
                    MastList.Columns.Add(opf11, 100, HorizontalAlignment.Left)
                End If
                If opt12fld Then
                    MastList.Columns.Add(opf12, 100, HorizontalAlignment.Left)
                End If
                If opt13fld Then
                    MastList.Columns.Add(opf13, 100, HorizontalAlignment.Left)
                End If
                If opt14fld Then
                    MastList.Columns.Add(opf14, 100, HorizontalAlignment.Left)
                End If
                If opt15fld Then
                    MastList.Columns.Add(opf15, 100, HorizontalAlignment.Left)
                End If
                If opt16fld Then
                    MastList.Columns.Add(opf16, 100, HorizontalAlignment.Left)
                End If
                If opt17fld Then
                    MastList.Columns.Add(opf17, 100, HorizontalAlignment.Left)
                End If
                If opt18fld Then
                    MastList.Columns.Add(opf18, 100, HorizontalAlignment.Left)
                End If
                If opt19fld Then
                    MastList.Columns.Add(opf19, 100, HorizontalAlignment.Left)
                End If
                If opt20fld Then
                    MastList.Columns.Add(opf20, 100, HorizontalAlignment.Left)
                End If
            End If
            ' Blank right-aligned columns give the parameter sub-rows more visible cells. With
            ' flags 4 and 5 both "N" and no optional columns, there are 6 fixed columns plus 3, so
            ' cells 0 to 8 show. That is room for Unit at N + 3 when a group has up to 5
            ' parameters.
            If ReportFilters(4) = "N" And ReportFilters(5) = "N" And ReportFilters(7) = "Y" Then
                MastList.Columns.Add("", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(4) = "Y" And ReportFilters(5) = "N" And ReportFilters(7) = "Y" Then
                ' With Location on and price off there are 7 fixed columns; one more makes 8, so
                ' cells 0 to 7 show on parameter sub-rows.
                MastList.Columns.Add("", 100, HorizontalAlignment.Right)

            End If
            ' Details view is what shows the columns and subitems at all. FullRowSelect makes a
            ' click anywhere on a row select the whole row, including the main rows whose Tag
            ' holds the voucher keys.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only after every column has been added, so whatever it applies under the
            ' "InvRegStdStockJournalRegister" key works on the final column set.
            LoadListViewSetting("InvRegStdStockJournalRegister", MastList)
            ' List_Arry(28) has 29 cells, indices 0 to 28. Every ListViewItem is built from the
            ' whole array, and only as many cells as there are columns are visible.
            Dim List_Arry(28) As String
            Dim itmx As ListViewItem
            Dim tmpmcode As String = ""
            ' Runs before the two header lines below, so Lbl_Header4 and Lbl_Header5 end up
            ' showing the series and date range whatever this call wrote there. It also receives
            ' Throw_Total_Footer before any line total is added to it.
            LoadReportHeaderFooterLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Shows the series text exactly as chosen, including "--All Series--".
            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
            ' Both header dates come from the same ReportFilters(1) and (2) strings the query
            ' uses. For DateType_AD they go through EngToDate; otherwise they go through CDate and
            ' a dd-MM-yyyy format, the same format used for the dates in the rows.
            If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                Lbl_Header5.Text = "From : " & EngToDate(ReportFilters(1)) & " To : " & EngToDate(ReportFilters(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Dim tmpadd As String

            ' The main query returns one row per tran2 line. Names and voucher values from
            ' master1, tran1 and vchotherinfo are fetched by correlated subselects keyed on a code
            ' or on vchcode, not by joins.
            tmpadd = " select dated,vchcode,seriescode,vchno,vchtype,srno"
            ' ReportFilters(3) is inserted into the SQL text as a master1 column name, so the item
            ' name shown can come from any master1 column the caller picks. It is aliased iName,
            ' and the loop reads it under that alias.
            tmpadd = tmpadd & ",mastercode1,(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as iName"
            ' V4, V7 and V10 hold master1 codes that turn into UnitName, aUnitName and sUnitName;
            ' the row shows UnitName in cell 3.
            tmpadd = tmpadd & ",(select name from master1 where code=tran2.V4) as UnitName,(select name from master1 where code=tran2.V7) as aUnitName ,(select name from master1 where code=tran2.V10) as sUnitName"
            ' mastercode2 resolves to MCName, which the loop writes into the Location column when
            ' flag 4 is "Y".
            tmpadd = tmpadd & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as MCName"
            ' In the loop, v145 is the line quantity with its sign dropped, and v151 is the line
            ' amount used for both Price and Amount.
            tmpadd = tmpadd & ",v145,v146,v147,v151"
            ' Reads tran1.v40 of the line's voucher, aliased vchaproval. When flag 11 is "Y", a
            ' value of 0 turns the main row maroon.
            tmpadd = tmpadd & ",(select v40 from tran1 where  vchcode=tran2.vchcode) as vchaproval"
            ' Each enabled flag adds a subselect aliased opfN, and the loop reads the value back
            ' by that alias under the same flag. A field read in the loop must therefore be added
            ' here too, or the Fields lookup raises an error.
            If opt1fld Then
                tmpadd = tmpadd & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
            End If
            If opt2fld Then
                tmpadd = tmpadd & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
            End If
            If opt3fld Then
                tmpadd = tmpadd & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
            End If
            If opt4fld Then
                tmpadd = tmpadd & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
            End If
            If opt5fld Then
                tmpadd = tmpadd & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
            End If
            If opt6fld Then
                tmpadd = tmpadd & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
            End If
            If opt7fld Then
                tmpadd = tmpadd & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
            End If
            If opt8fld Then
                tmpadd = tmpadd & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
            End If
            If opt9fld Then
                tmpadd = tmpadd & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
            End If
            If opt10fld Then
                tmpadd = tmpadd & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
            End If
            If opt11fld Then
                tmpadd = tmpadd & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
            End If
            If opt12fld Then
                tmpadd = tmpadd & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
            End If
            If opt13fld Then
                tmpadd = tmpadd & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
            End If
            If opt14fld Then
                tmpadd = tmpadd & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
            End If
            If opt15fld Then
                tmpadd = tmpadd & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
            End If
            If opt16fld Then
                tmpadd = tmpadd & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
            End If
            If opt17fld Then
                tmpadd = tmpadd & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
            End If
            If opt18fld Then
                tmpadd = tmpadd & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
            End If
            If opt19fld Then
                tmpadd = tmpadd & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
            End If
            If opt20fld Then
                tmpadd = tmpadd & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
            End If

            ' Only stock journal lines are read: voucher type 8 with trantype 1 or 1001.
            tmpadd = tmpadd & " from tran2 "
            tmpadd = tmpadd & " where vchtype = 8 And trantype in (1,1001) "
            ' Unless flag 11 is "Y", vouchers whose tran1.v40 is 0 are left out here. The maroon
            ' colouring in the loop can therefore only happen when flag 11 is "Y".
            If ReportFilters(11) <> "Y" Then
                tmpadd = tmpadd & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
            End If
            ' Both date bounds are inclusive, and FormatDateConvert formats them from the filter
            ' strings. The serial, batch, parameter and MRP queries below reuse the same bounds.
            ' tmpadd1 is appended as built, including when it is empty.
            tmpadd = tmpadd & "  and dated >= " & FormatDateConvert(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateConvert(CDate(ReportFilters(2)), 0, False) & "  " & tmpadd1
            ' A single series narrows the lines to its code, looked up with voucher type 8 as for
            ' the configuration above.
            If ReportFilters(0) <> "--All Series--" Then
                tmpadd = tmpadd & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
            End If

            ' Sorting by date, voucher number and then vchcode keeps all lines of one voucher next
            ' to each other, in srno order. The loop relies on this to print the date and number
            ' only on a voucher's first line.
            tmpadd = tmpadd & "  order by dated,vchno,vchcode, srno  "
            ' tmpcnt is a Double used as an array index; Visual Basic converts it to an integer
            ' index on each use.
            Dim tmpcnt As Double
            Dim rsList As New Recordset
            ' rsList is walked forward once. Its RecordCount is also used as the divisor of the
            ' progress formula below.
            rsList = QueryExecutor.RunSqlQueryReturn(tmpadd, 1)
            ' Counting from 1 means the first row already moves the progress bar; after the last
            ' row the counter equals RecordCount + 1.
            tmpslcnt = 1
            ' Despite its name, tmpdate holds the vchcode of the previous line. The start value
            ' -999999999 makes the first line compare unequal, so it prints its date and number
            ' unless its vchcode happens to equal that value.
            Dim tmpdate As Double = -999999999
            Dim tmpInvamt As Double = 0
            Dim tmpStAmt As Double = 0
            Dim DRCR As Double
            ' One pass per tran2 line: build the main row, add it, then append any enabled
            ' sub-rows for that line before moving to the next.
            While Not rsList.EOF
                ' Checked before each line. When it is set, the rows already added stay in the
                ' list and the jump skips everything after the loop, including Store_Last.
                If AppGlobals.reportAbort = True Then GoTo EndProc
                ' Percentage of lines reached so far. For example, with 4 lines the bar reads 25,
                ' 50, 75 and 100; the Double result is converted to the Integer Value property.
                PrgressBar.Value = (tmpslcnt / rsList.RecordCount) * 100
                tmpslcnt = tmpslcnt + 1
                ' Cells 0 to 16 are blanked for the new line, because List_Arry is shared by every
                ' main row and every sub-row.
                List_Arry(0) = ""
                List_Arry(1) = ""
                List_Arry(2) = ""
                List_Arry(3) = ""
                List_Arry(4) = ""
                List_Arry(5) = ""
                List_Arry(6) = ""
                List_Arry(7) = ""
                List_Arry(8) = ""
                List_Arry(9) = ""
                List_Arry(10) = ""
                List_Arry(11) = ""
                List_Arry(12) = ""
                List_Arry(13) = ""
                List_Arry(14) = ""
                List_Arry(15) = ""
                List_Arry(16) = ""
                ' tmpcnt is the next cell index to write. Each step writes one cell and advances
                ' it, so the index follows the column layout built above, including the optional
                ' Location, Price and Amount columns.
                tmpcnt = 0
                DRCR = 0
                ' A null v145 counts as 0, and any sign is dropped, so -12.5 becomes 12.5. The
                ' sign never decides which quantity column is used; srno does.
                If Not IsDBNull(rsList.Fields("v145").Value) Then
                    DRCR = rsList.Fields("v145").Value
                End If
                If DRCR < 0 Then
                    DRCR = DRCR * -1
                End If

                ' Only the first line of each voucher shows its date and voucher number; later
                ' lines with the same vchcode get blanks in cells 0 and 1, so the voucher reads as
                ' one block.
                If tmpdate <> rsList.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        List_Arry(tmpcnt) = EngToDate(rsList.Fields("dated").Value)
                    Else
                        List_Arry(tmpcnt) = Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    tmpcnt = tmpcnt + 1
                    ' The voucher number is trimmed before display.
                    List_Arry(tmpcnt) = Trim(rsList.Fields("vchno").Value)
                    tmpcnt = tmpcnt + 1
                Else
                    List_Arry(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                    List_Arry(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                End If
                ' Stored after the test so the next line compares against this one.
                tmpdate = rsList.Fields("vchcode").Value
                ' iName and UnitName go into cells 2 and 3 exactly as the subselects returned
                ' them.
                List_Arry(tmpcnt) = rsList.Fields("iName").Value
                tmpcnt = tmpcnt + 1
                List_Arry(tmpcnt) = rsList.Fields("UnitName").Value
                tmpcnt = tmpcnt + 1
                ' A srno below 1000 puts the quantity under Qty Generated and leaves Qty Consumed
                ' blank; 1000 and above does the reverse. Only the 1000-and-above branch fills the
                ' optional-field cells.
                If rsList.Fields("srno").Value < 1000 Then

                    If ReportFilters(4) = "Y" Then
                        List_Arry(tmpcnt) = rsList.Fields("MCName").Value
                        tmpcnt = tmpcnt + 1
                    End If
                    ' The quantity is passed through Ccur with the inventory quantity decimals
                    ' before display. The footer total uses the same number of decimals.
                    List_Arry(tmpcnt) = Ccur(DRCR, InventorySettings.QtyDecimal)
                    ' A blank footer cell is seeded with "0" so the addition below starts from a
                    ' number.
                    If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                        Throw_Total_Footer(tmpcnt) = CStr(0)
                    End If
                    ' The footer cell holds a string; adding a Double converts it back to a
                    ' number. For example, "10" plus a line quantity of 2.5 gives 12.5 through
                    ' Ccur, stored back under the same index, so every column keeps its own
                    ' running total.
                    Throw_Total_Footer(tmpcnt) = Ccur(Throw_Total_Footer(tmpcnt) + CDbl(DRCR), InventorySettings.QtyDecimal)
                    tmpcnt = tmpcnt + 1

                    ' Qty Consumed stays blank on lines with srno below 1000.
                    List_Arry(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1

                    ' Price and Amount cells exist only under flag 5, matching the columns added
                    ' for it.
                    If ReportFilters(5) = "Y" Then
                        If DRCR <> 0 Then
                            ' Unit price is amount divided by quantity, shown with the quantity
                            ' decimals. For example, V151 = 250 and a quantity of 10 give 25. At
                            ' quantity 0 the cell is left blank and no division happens.
                            List_Arry(tmpcnt) = Ccur((rsList.Fields("V151").Value / DRCR), InventorySettings.QtyDecimal)
                        End If
                        tmpcnt = tmpcnt + 1
                        ' Amount shows V151 with its sign unchanged. Lines of both kinds share the
                        ' same Amount index, so its footer total mixes them. With Location off, a
                        ' generated line of 250 and a consumed line of 100 both add to footer cell
                        ' 7, giving 350.
                        List_Arry(tmpcnt) = Ccur(rsList.Fields("V151").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                            Throw_Total_Footer(tmpcnt) = CStr(0)
                        End If
                        Throw_Total_Footer(tmpcnt) = Ccur(Throw_Total_Footer(tmpcnt) + CDbl(rsList.Fields("V151").Value), InventorySettings.QtyDecimal)
                        tmpcnt = tmpcnt + 1
                    End If

                Else
                    ' Lines with srno of 1000 or more: Location as before, a blank Qty Generated
                    ' cell, then the quantity under Qty Consumed.
                    If ReportFilters(4) = "Y" Then
                        List_Arry(tmpcnt) = rsList.Fields("MCName").Value
                        tmpcnt = tmpcnt + 1
                    End If
                    List_Arry(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                    ' With Location off this is cell 5, while generated lines total at cell 4, so
                    ' the footer keeps the two quantity sums apart. For example, 10 generated and
                    ' 4 consumed show as 10 in cell 4 and 4 in cell 5.
                    List_Arry(tmpcnt) = Ccur(DRCR, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                        Throw_Total_Footer(tmpcnt) = CStr(0)
                    End If
                    Throw_Total_Footer(tmpcnt) = Ccur(Throw_Total_Footer(tmpcnt) + CDbl(DRCR), InventorySettings.QtyDecimal)
                    tmpcnt = tmpcnt + 1
                    ' Same price and amount rule as for generated lines, and the amount total
                    ' lands on the same index.
                    If ReportFilters(5) = "Y" Then
                        If DRCR <> 0 Then
                            List_Arry(tmpcnt) = Ccur((rsList.Fields("V151").Value / DRCR), InventorySettings.QtyDecimal)
                        End If
                        tmpcnt = tmpcnt + 1
                        List_Arry(tmpcnt) = Ccur(rsList.Fields("V151").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                            Throw_Total_Footer(tmpcnt) = CStr(0)
                        End If
                        Throw_Total_Footer(tmpcnt) = Ccur(Throw_Total_Footer(tmpcnt) + CDbl(rsList.Fields("V151").Value), InventorySettings.QtyDecimal)
                        tmpcnt = tmpcnt + 1
                    End If
                    ' Optional fields follow in flag order. A null value leaves the cell untouched
                    ' but still advances the index, so later fields stay under their own columns.
                    ' MasterOptFldCode2Name turns each stored code into a name.
                    If opt1fld = True Then
                        If Not IsDBNull(rsList.Fields("opf1").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf1").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt2fld = True Then
                        If Not IsDBNull(rsList.Fields("opf2").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf2").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt3fld = True Then
                        If Not IsDBNull(rsList.Fields("opf3").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf3").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt4fld = True Then
                        If Not IsDBNull(rsList.Fields("opf4").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf4").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt5fld = True Then
                        If Not IsDBNull(rsList.Fields("opf5").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf5").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt6fld = True Then
                        If Not IsDBNull(rsList.Fields("opf6").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf6").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt7fld = True Then
                        If Not IsDBNull(rsList.Fields("opf7").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf7").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt8fld = True Then
                        If Not IsDBNull(rsList.Fields("opf8").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf8").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt9fld = True Then
                        If Not IsDBNull(rsList.Fields("opf9").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf9").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt10fld = True Then
                        If Not IsDBNull(rsList.Fields("opf10").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf10").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt11fld = True Then
                        If Not IsDBNull(rsList.Fields("opf11").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf11").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt12fld = True Then
                        If Not IsDBNull(rsList.Fields("opf12").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf12").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt13fld = True Then
                        If Not IsDBNull(rsList.Fields("opf13").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf13").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt14fld = True Then
                        If Not IsDBNull(rsList.Fields("opf14").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf14").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt15fld = True Then
                        If Not IsDBNull(rsList.Fields("opf15").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf15").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt16fld = True Then
                        If Not IsDBNull(rsList.Fields("opf16").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf16").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt17fld = True Then
                        If Not IsDBNull(rsList.Fields("opf17").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf17").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt18fld = True Then
                        If Not IsDBNull(rsList.Fields("opf18").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf18").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                    If opt19fld = True Then
                        If Not IsDBNull(rsList.Fields("opf19").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf19").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If

                    If opt20fld = True Then
                        If Not IsDBNull(rsList.Fields("opf20").Value) Then
                            List_Arry(tmpcnt) = MasterData.MasterOptFldCode2Name(rsList.Fields("opf20").Value)
                        End If
                        tmpcnt = tmpcnt + 1
                    End If
                End If
                ' Without flag 11, every listed voucher has a nonzero v40 because of the query
                ' filter, so rows are added in the default colour.
                If ReportFilters(11) <> "Y" Then
                    ' The ListViewItem takes its subitem texts from the array as it is at this
                    ' moment. List_Arry can therefore be overwritten for the next row or sub-row
                    ' without changing this one.
                    itmx = New ListViewItem(List_Arry)
                    ' Tag holds "vchcode;seriescode;" with a trailing separator. Only main rows
                    ' get a Tag; every sub-row added below has none.
                    itmx.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";"
                    MastList.Items.Add(itmx)
                ElseIf rsList.Fields("vchaproval").Value = 0 Then
                    ' With flag 11 "Y", lines of vouchers whose v40 is 0 are shown in maroon, and
                    ' the rest keep the default colour.
                    itmx = New ListViewItem(List_Arry)
                    itmx.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";"
                    itmx.ForeColor = Color.Maroon
                    MastList.Items.Add(itmx)
                Else
                    itmx = New ListViewItem(List_Arry)
                    itmx.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";"
                    MastList.Items.Add(itmx)
                End If
                'Serial No Details
                If ReportFilters(6) = "Y" Then
                    ' Serial sub-rows match on item code, voucher type 8, vchcode and the report
                    ' dates. srno is not part of the match, so an item that appears on several
                    ' lines of one voucher lists the same serials under each of those lines.
                    Dim tmpadd2 As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 8 & " and vchcode=" & rsList.Fields("vchcode").Value & " "
                    tmpadd2 = tmpadd2 & "  and dated >= " & FormatDateConvert(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateConvert(CDate(ReportFilters(2)), 0, False) & "  "
                    Dim rsList2 As New Recordset
                    rsList2 = QueryExecutor.RunSqlQueryReturn(tmpadd2, 1)
                    Dim x1 As Double
                    ' The green heading row is added only when at least one serial row exists. It
                    ' reuses List_Arry, so cells 0 and 1 are blanked and cell 2 takes the heading
                    ' text.
                    If rsList2.RecordCount > 0 Then
                        List_Arry(0) = ""
                        List_Arry(1) = ""
                        List_Arry(2) = "***** serial no. wise details *****"
                        ' x1 walks the cells after cell 2 and blanks a run whose length depends on
                        ' flags 4 and 5. With both off it blanks 3 cells (3 to 5), with only 4 on
                        ' 5 cells, with only 5 on 7 cells, and with both on 9 cells (3 to 11).
                        x1 = 3
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        itmx = New ListViewItem(List_Arry)
                        itmx.ForeColor = Color.Green
                        MastList.Items.Add(itmx)
                    End If

                    ' Each serial row sits under the item name. Cells 0 and 1 are blank, and cell
                    ' 2 carries the serial number, the quantity and, under flag 5, the value, all
                    ' in one text.
                    While Not rsList2.EOF
                        If rsList2.Fields("vchtype").Value <> 0 Then
                            List_Arry(0) = ""
                            List_Arry(1) = ""
                            ' A negative quantity is shown as positive, and under flag 5 v3 is
                            ' negated with it. For example, serial "A1" with mainqty -3 and v3
                            ' -150 shows "A1", seven spaces, the formatted 3, seven spaces, then
                            ' Ccur of 150 with 2 decimals.
                            If rsList2.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    List_Arry(2) = rsList2.Fields("serialno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value, 2)
                                Else
                                    List_Arry(2) = rsList2.Fields("serialno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    List_Arry(2) = rsList2.Fields("serialno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value * -1, 2)
                                Else
                                    List_Arry(2) = rsList2.Fields("serialno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            ' The same blank run as on the heading row, so the quantity, price and
                            ' amount cells of the main row do not repeat on the serial row.
                            x1 = 3
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            ' Detail rows are chocolate under a green heading. A row whose vchtype
                            ' is 0 adds nothing, but the cursor still moves on.
                            itmx = New ListViewItem(List_Arry)
                            itmx.ForeColor = Color.Chocolate
                            MastList.Items.Add(itmx)
                        End If
                        rsList2.MoveNext()
                    End While
                End If
                'Batch wise details
                If ReportFilters(8) = "Y" Then
                    ' Batch sub-rows read batchdetails, where the item column is mastercode2,
                    ' matched against this line's mastercode1. The voucher and date match are the
                    ' same as for serials, and srno is not part of the match either.
                    Dim tmpadd2 As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 8 & " and vchcode=" & rsList.Fields("vchcode").Value & " "
                    tmpadd2 = tmpadd2 & "  and dated >= " & FormatDateConvert(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateConvert(CDate(ReportFilters(2)), 0, False) & "  "
                    Dim rsList2 As New Recordset
                    rsList2 = QueryExecutor.RunSqlQueryReturn(tmpadd2, 1)
                    Dim x1 As Double
                    ' Same heading rule as for serials: the green heading row appears only when
                    ' batch rows exist.
                    If rsList2.RecordCount > 0 Then
                        List_Arry(0) = ""
                        List_Arry(1) = ""
                        List_Arry(2) = "***** Batch wise details *****"
                        x1 = 3
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        itmx = New ListViewItem(List_Arry)
                        itmx.ForeColor = Color.Green
                        MastList.Items.Add(itmx)
                    End If

                    ' Same layout and sign handling as the serial rows, with batchno in place of
                    ' the serial number.
                    While Not rsList2.EOF
                        If rsList2.Fields("vchtype").Value <> 0 Then
                            List_Arry(0) = ""
                            List_Arry(1) = ""
                            If rsList2.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    List_Arry(2) = rsList2.Fields("batchno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value, 2)
                                Else
                                    List_Arry(2) = rsList2.Fields("batchno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    List_Arry(2) = rsList2.Fields("batchno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value * -1, 2)
                                Else
                                    List_Arry(2) = rsList2.Fields("batchno").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            x1 = 3
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            itmx = New ListViewItem(List_Arry)
                            itmx.ForeColor = Color.Chocolate
                            MastList.Items.Add(itmx)
                        End If
                        rsList2.MoveNext()
                    End While
                End If
                'Parameter wise details
                If ReportFilters(7) = "Y" Then
                    ' Parameter sub-rows need the item's group. MasterCode2ParGrpCode maps the
                    ' item code to a group code, LoadItemGrpMaster loads that group, and its
                    ' ParameterConfigType chooses the configuration query.
                    Dim udtGrp As MasterConfig.udtMasterItemGrp
                    udtGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsList.Fields("mastercode1").Value))
                    Dim tmprs As Recordset
                    Dim tmpSql As String
                    ' Type 0 reads the configuration stored under itemgrpcode -1; any other type
                    ' reads the configuration of the item's parent group in master1.
                    If udtGrp.ParameterConfigType = 0 Then
                        tmpSql = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12  from parameterconfig where itemgrpcode in(-1)"
                    Else
                        tmpSql = "select numberofparameter,p1,p2,p3,p4,p5,P6,P7,P8,P9,P10,P11,P12" _
                            & " from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")"
                    End If
                    tmprs = New Recordset
                    tmprs = QueryExecutor.RunSqlQueryReturn(tmpSql, 1)
                    ' numpara stays 0 when no configuration row is found. No branch of the numpara
                    ' chains below then matches, so the caption row and every detail row show only
                    ' blank cells in their colours.
                    Dim numpara As Integer = 0
                    Dim p1 As String
                    Dim p2 As String
                    Dim p3 As String
                    Dim p4 As String
                    Dim p5 As String
                    Dim p6 As String
                    Dim p7 As String
                    Dim p8 As String
                    Dim p9 As String
                    Dim p10 As String
                    Dim p11 As String
                    Dim p12 As String
                    ' Each row read resets p1 to p12 and numpara, so after the loop they hold the
                    ' values of the last configuration row. Null captions become empty strings.
                    While Not tmprs.EOF
                        p1 = ""
                        p2 = ""
                        p3 = ""
                        p4 = ""
                        p5 = ""
                        p6 = ""
                        p7 = ""
                        p8 = ""
                        p9 = ""
                        p10 = ""
                        p11 = ""
                        p12 = ""
                        numpara = tmprs.Fields("numberofparameter").Value
                        If Not IsDBNull(tmprs.Fields("p1").Value) Then
                            p1 = tmprs.Fields("p1").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p2").Value) Then
                            p2 = tmprs.Fields("p2").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p3").Value) Then
                            p3 = tmprs.Fields("p3").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p4").Value) Then
                            p4 = tmprs.Fields("p4").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p5").Value) Then
                            p5 = tmprs.Fields("p5").Value
                        End If

                        If Not IsDBNull(tmprs.Fields("p6").Value) Then
                            p6 = tmprs.Fields("p6").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p7").Value) Then
                            p7 = tmprs.Fields("p7").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p8").Value) Then
                            p8 = tmprs.Fields("p8").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p9").Value) Then
                            p9 = tmprs.Fields("p9").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p10").Value) Then
                            p10 = tmprs.Fields("p10").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p11").Value) Then
                            p11 = tmprs.Fields("p11").Value
                        End If
                        If Not IsDBNull(tmprs.Fields("p12").Value) Then
                            p12 = tmprs.Fields("p12").Value
                        End If
                        tmprs.MoveNext()
                    End While
                    ' The parameter heading is added even when the line has no parameter details,
                    ' unlike the serial, batch and MRP headings. Cells 0 to 16 are blanked first,
                    ' so nothing from the main row shows on it.
                    List_Arry(0) = ""
                    List_Arry(1) = ""
                    List_Arry(2) = ""
                    List_Arry(3) = ""
                    List_Arry(4) = ""
                    List_Arry(5) = ""
                    List_Arry(6) = ""
                    List_Arry(7) = ""
                    List_Arry(8) = ""
                    List_Arry(9) = ""
                    List_Arry(10) = ""
                    List_Arry(11) = ""
                    List_Arry(12) = ""
                    List_Arry(13) = ""
                    List_Arry(14) = ""
                    List_Arry(15) = ""
                    List_Arry(16) = ""
                    List_Arry(2) = "***** Parameter wise details *****"
                    itmx = New ListViewItem(List_Arry)
                    itmx.ForeColor = Color.Green
                    MastList.Items.Add(itmx)


                    ' Blanked again because the heading text sits in cell 2, where the first
                    ' caption goes.
                    List_Arry(0) = ""
                    List_Arry(1) = ""
                    List_Arry(2) = ""
                    List_Arry(3) = ""
                    List_Arry(4) = ""
                    List_Arry(5) = ""
                    List_Arry(6) = ""
                    List_Arry(7) = ""
                    List_Arry(8) = ""
                    List_Arry(9) = ""
                    List_Arry(10) = ""
                    List_Arry(11) = ""
                    List_Arry(12) = ""
                    List_Arry(13) = ""
                    List_Arry(14) = ""
                    List_Arry(15) = ""
                    List_Arry(16) = ""
                    ' For N parameters, captions fill cells 2 to N+1, "Qty" goes to N+2 and "Unit"
                    ' to N+3. For example, with 3 parameters: captions 2 to 4, Qty 5, Unit 6. At
                    ' the maximum of 12, Unit sits at 15, inside List_Arry's 0 to 28.
                    If numpara = 1 Then
                        List_Arry(2) = p1
                        List_Arry(3) = "Qty"
                        List_Arry(4) = "Unit"
                    ElseIf numpara = 2 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = "Qty"
                        List_Arry(5) = "Unit"
                    ElseIf numpara = 3 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = "Qty"
                        List_Arry(6) = "Unit"
                    ElseIf numpara = 4 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = "Qty"
                        List_Arry(7) = "Unit"
                    ElseIf numpara = 5 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = "Qty"
                        List_Arry(8) = "Unit"
                    ElseIf numpara = 6 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = "Qty"
                        List_Arry(9) = "Unit"
                    ElseIf numpara = 7 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = "Qty"
                        List_Arry(10) = "Unit"
                    ElseIf numpara = 8 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = p8
                        List_Arry(10) = "Qty"
                        List_Arry(11) = "Unit"
                    ElseIf numpara = 9 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = p8
                        List_Arry(10) = p9
                        List_Arry(11) = "Qty"
                        List_Arry(12) = "Unit"
                    ElseIf numpara = 10 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = p8
                        List_Arry(10) = p9
                        List_Arry(11) = p10
                        List_Arry(12) = "Qty"
                        List_Arry(13) = "Unit"
                    ElseIf numpara = 11 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = p8
                        List_Arry(10) = p9
                        List_Arry(11) = p10
                        List_Arry(12) = p11
                        List_Arry(13) = "Qty"
                        List_Arry(14) = "Unit"
                    ElseIf numpara = 12 Then
                        List_Arry(2) = p1
                        List_Arry(3) = p2
                        List_Arry(4) = p3
                        List_Arry(5) = p4
                        List_Arry(6) = p5
                        List_Arry(7) = p6
                        List_Arry(8) = p7
                        List_Arry(9) = p8
                        List_Arry(10) = p9
                        List_Arry(11) = p10
                        List_Arry(12) = p11
                        List_Arry(13) = p12
                        List_Arry(14) = "Qty"
                        List_Arry(15) = "Unit"
                    End If
                    ' The caption row is blue. Detail rows below overwrite only cells 2 to N + 3,
                    ' so every other cell keeps the blanks set for the caption row.
                    itmx = New ListViewItem(List_Arry)
                    itmx.ForeColor = Color.Blue
                    MastList.Items.Add(itmx)

                    Dim tmpadd2 As String
                    ' Unlike the other sub-row queries, this one also matches itemsrno to the
                    ' line's srno, so the parameters belong to this one line. munit is the name of
                    ' the master1 record whose code is the item's v1, and it is shown as the unit
                    ' on every detail row.
                    tmpadd2 = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12 , mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsList.Fields("mastercode1").Value & ""
                    tmpadd2 = tmpadd2 & " and itemsrno=" & rsList.Fields("srno").Value & " and vchcode=" & rsList.Fields("Vchcode").Value & " and vchtype=" & 8 & ""
                    tmpadd2 = tmpadd2 & "  and dated >= " & FormatDateConvert(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateConvert(CDate(ReportFilters(2)), 0, False) & "  "

                    Dim rsList2 As New Recordset
                    rsList2 = QueryExecutor.RunSqlQueryReturn(tmpadd2, 1)
                    ' Nothing is withheld here; a line without parameter details simply ends after
                    ' its heading and caption rows.
                    If rsList2.RecordCount > 0 Then
                        While Not rsList2.EOF
                            ' Detail cells mirror the caption row. Parameter names from
                            ' MasterParameterCode2Name fill cells 2 to N + 1, the quantity goes to
                            ' N + 2 and the unit to N + 3. A negative mainqty is shown as
                            ' positive, so with 2 parameters a mainqty of -4 shows 4 in cell 4.
                            If numpara = 1 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(3) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(4) = rsList2.Fields("munit").Value

                            ElseIf numpara = 2 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(4) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(5) = rsList2.Fields("munit").Value

                            ElseIf numpara = 3 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(5) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(6) = rsList2.Fields("munit").Value

                            ElseIf numpara = 4 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(6) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(7) = rsList2.Fields("munit").Value

                            ElseIf numpara = 5 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(7) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(8) = rsList2.Fields("munit").Value

                            ElseIf numpara = 6 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(8) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(9) = rsList2.Fields("munit").Value

                            ElseIf numpara = 7 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(9) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(10) = rsList2.Fields("munit").Value

                            ElseIf numpara = 8 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = MasterData.MasterParameterCode2Name(rsList2.Fields("para8").Value)
                                List_Arry(10) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(10) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(11) = rsList2.Fields("munit").Value

                            ElseIf numpara = 9 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = MasterData.MasterParameterCode2Name(rsList2.Fields("para8").Value)
                                List_Arry(10) = MasterData.MasterParameterCode2Name(rsList2.Fields("para9").Value)
                                List_Arry(11) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(11) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(12) = rsList2.Fields("munit").Value

                            ElseIf numpara = 10 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = MasterData.MasterParameterCode2Name(rsList2.Fields("para8").Value)
                                List_Arry(10) = MasterData.MasterParameterCode2Name(rsList2.Fields("para9").Value)
                                List_Arry(11) = MasterData.MasterParameterCode2Name(rsList2.Fields("para10").Value)
                                List_Arry(12) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(12) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(13) = rsList2.Fields("munit").Value

                            ElseIf numpara = 11 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = MasterData.MasterParameterCode2Name(rsList2.Fields("para8").Value)
                                List_Arry(10) = MasterData.MasterParameterCode2Name(rsList2.Fields("para9").Value)
                                List_Arry(11) = MasterData.MasterParameterCode2Name(rsList2.Fields("para10").Value)
                                List_Arry(12) = MasterData.MasterParameterCode2Name(rsList2.Fields("para11").Value)
                                List_Arry(13) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(13) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(14) = rsList2.Fields("munit").Value

                            ElseIf numpara = 12 Then
                                List_Arry(2) = MasterData.MasterParameterCode2Name(rsList2.Fields("para1").Value)
                                List_Arry(3) = MasterData.MasterParameterCode2Name(rsList2.Fields("para2").Value)
                                List_Arry(4) = MasterData.MasterParameterCode2Name(rsList2.Fields("para3").Value)
                                List_Arry(5) = MasterData.MasterParameterCode2Name(rsList2.Fields("para4").Value)
                                List_Arry(6) = MasterData.MasterParameterCode2Name(rsList2.Fields("para5").Value)
                                List_Arry(7) = MasterData.MasterParameterCode2Name(rsList2.Fields("para6").Value)
                                List_Arry(8) = MasterData.MasterParameterCode2Name(rsList2.Fields("para7").Value)
                                List_Arry(9) = MasterData.MasterParameterCode2Name(rsList2.Fields("para8").Value)
                                List_Arry(10) = MasterData.MasterParameterCode2Name(rsList2.Fields("para9").Value)
                                List_Arry(11) = MasterData.MasterParameterCode2Name(rsList2.Fields("para10").Value)
                                List_Arry(12) = MasterData.MasterParameterCode2Name(rsList2.Fields("para11").Value)
                                List_Arry(13) = MasterData.MasterParameterCode2Name(rsList2.Fields("para12").Value)
                                List_Arry(14) = Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                If rsList2.Fields("mainqty").Value < 0 Then
                                    List_Arry(14) = Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                                List_Arry(15) = rsList2.Fields("munit").Value
                            End If
                            ' Each detail row is chocolate; the cursor then moves on until EOF.
                            itmx = New ListViewItem(List_Arry)
                            itmx.ForeColor = Color.Chocolate
                            MastList.Items.Add(itmx)
                            rsList2.MoveNext()
                        End While
                    End If
                End If
                'MRP wise details
                If ReportFilters(9) = "Y" Then
                    ' MRP sub-rows read itemmrpwisedetails with the same item, voucher type,
                    ' vchcode and date match as the serial rows, and likewise without srno.
                    Dim tmpadd2 As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 8 & " and vchcode=" & rsList.Fields("vchcode").Value & " "
                    tmpadd2 = tmpadd2 & "  and dated >= " & FormatDateConvert(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateConvert(CDate(ReportFilters(2)), 0, False) & "  "
                    Dim rsList2 As New Recordset
                    rsList2 = QueryExecutor.RunSqlQueryReturn(tmpadd2, 1)
                    Dim x1 As Double
                    ' Same heading rule as for serials, with the MRP heading text.
                    If rsList2.RecordCount > 0 Then
                        List_Arry(0) = ""
                        List_Arry(1) = ""
                        List_Arry(2) = "***** MRP wise details *****"
                        x1 = 3
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        List_Arry(x1) = ""
                        x1 = x1 + 1
                        If ReportFilters(5) = "Y" Then
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                        End If
                        itmx = New ListViewItem(List_Arry)
                        itmx.ForeColor = Color.Green
                        MastList.Items.Add(itmx)
                    End If

                    While Not rsList2.EOF
                        If rsList2.Fields("vchtype").Value <> 0 Then
                            List_Arry(0) = ""
                            List_Arry(1) = ""
                            If rsList2.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    ' The text starts with "MRP:" and the mrp value, then the
                                    ' quantity and value as on serial rows, with signs turned
                                    ' positive when mainqty is negative. For example, mrp 99 and
                                    ' mainqty 2 without flag 5 give "MRP:99", seven spaces, then
                                    ' the formatted 2.
                                    List_Arry(2) = "MRP:" & rsList2.Fields("mrp").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value, 2)
                                Else
                                    List_Arry(2) = "MRP:" & rsList2.Fields("mrp").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value, InventorySettings.QtyDecimal)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    List_Arry(2) = "MRP:" & rsList2.Fields("mrp").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal) & " " & Space(5) & " " & Ccur(rsList2.Fields("v3").Value * -1, 2)
                                Else
                                    List_Arry(2) = "MRP:" & rsList2.Fields("mrp").Value & " " & Space(5) & " " & Qty2QtyStr(rsList2.Fields("mainqty").Value * -1, InventorySettings.QtyDecimal)
                                End If
                            End If
                            x1 = 3
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            List_Arry(x1) = ""
                            x1 = x1 + 1
                            If ReportFilters(5) = "Y" Then
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                                List_Arry(x1) = ""
                                x1 = x1 + 1
                            End If
                            itmx = New ListViewItem(List_Arry)
                            itmx.ForeColor = Color.Chocolate
                            MastList.Items.Add(itmx)
                        End If
                        rsList2.MoveNext()
                    End While
                End If

                ' The cursor moves to the next tran2 line only after all of this line's sub-rows
                ' are added, so they follow the main row directly.
                rsList.MoveNext()
            End While
            ' Store_Last receives the list and the per-column totals, and its result replaces the
            ' caller's footer array. An abort jumps past this call, so the footer then keeps the
            ' partial sums without it.
            Throw_Total_Footer = Store_Last(MastList, Throw_Total_Footer)


        End If
' Reached after a full run, after a skipped rebuild and after an abort, but not when an exception
' is thrown before it.
EndProc:
        ' reportAbort is left True here and this method never sets it False. The caller must reset
        ' it before the next run, or that run stops at its first line.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden, and pending window messages are processed so the final state
        ' of the list and labels is painted.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
