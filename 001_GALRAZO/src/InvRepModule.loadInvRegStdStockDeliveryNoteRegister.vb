' Builds the delivery note register in a ListView. It reads the report filters, lays out the
' columns from the unit, price, material centre and optional field choices, and composes one SQL
' query over tran2 with correlated subqueries. It then walks the recordset and adds a row for each
' voucher line, and can add serial, batch, parameter and MRP detail rows for that line. Columns
' and rows are built from the same flags in the same order, so each value written by index lands
' under its header and adds into the matching Throw_Total_Footer slot.
Partial Public Class InvRepModule

    ''' <summary>
    ''' Every argument is ByRef, so changes to ReportReload and the reassignment of
    ''' Throw_Total_Footer reach the caller. ReportFilters is read by position. In the code below, 0
    ''' to 2 hold the account scope, group and name. 3 to 5 hold the item scope, group and name or
    ''' category. 6 is the material type and 7 the series. 8 and 9 are the date range and 10 is the
    ''' item label column. 11 to 19 are the Y/N options and the unit mode.
    ''' </summary>
    Sub loadInvRegStdStockDeliveryNoteRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A second call while the refresh box is checked and the report has already loaded does
        ' not rebuild the list. It raises the shared abort flag, which the row loop checks before
        ' each record, hides the progress bar and jumps to the common exit at L12.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportVars.tmpentercnt = True
            StockValuationReport.ReportVars.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the progress bar hidden before the method
            ' returns through L12.
            Application.DoEvents()
            GoTo L12
        End If
        ' This is set before any work starts, so that the next call made with RefreshReport
        ' checked takes the early-exit branch above. The caller sees the change because the
        ' argument is ByRef.
        ReportReload = True
        Dim Amount As Boolean
        ' There are twenty flags, one per optional voucher field. Each one decides three things
        ' for its field: whether a column is added, whether an opfN subquery is added to the
        ' SELECT, and whether a cell is filled for each row. All three uses must stay in step, or
        ' the field names read from the recordset will not exist.
        Dim Opf_Vch1 As Boolean = Nothing
        Dim Opf_Vch2 As Boolean = Nothing
        Dim Opf_Vch3 As Boolean = Nothing
        Dim Opf_Vch4 As Boolean = Nothing
        Dim Opf_Vch5 As Boolean = Nothing
        Dim Opf_Vch6 As Boolean = Nothing
        Dim Opf_Vch7 As Boolean = Nothing
        Dim Opf_Vch8 As Boolean = Nothing
        Dim Opf_Vch9 As Boolean = Nothing
        Dim Opf_Vch10 As Boolean = Nothing
        Dim Opf_Vch11 As Boolean = Nothing
        Dim Opf_Vch12 As Boolean = Nothing
        Dim Opf_Vch13 As Boolean = Nothing
        Dim Opf_Vch14 As Boolean = Nothing
        Dim Opf_Vch15 As Boolean = Nothing
        Dim Opf_Vch16 As Boolean = Nothing
        Dim Opf_Vch17 As Boolean = Nothing
        Dim Opf_Vch18 As Boolean = Nothing
        Dim Opf_Vch19 As Boolean = Nothing
        Dim Opf_Vch20 As Boolean = Nothing
        ' These captions become the headers of the optional field columns. With all series
        ' selected they are fixed Op1 to Op20. For a single series they come from that series'
        ' configuration, and any field that is not enabled keeps the empty string.
        Dim Opf_Vch1Name As String = ""
        Dim Opf_Vch2Name As String = ""
        Dim Opf_Vch3Name As String = ""
        Dim Opf_Vch4Name As String = ""
        Dim Opf_Vch5Name As String = ""
        Dim Opf_Vch6Name As String = ""
        Dim Opf_Vch7Name As String = ""
        Dim Opf_Vch8Name As String = ""
        Dim Opf_Vch9Name As String = ""
        Dim Opf_Vch10Name As String = ""
        Dim Opf_Vch11Name As String = ""
        Dim Opf_Vch12Name As String = ""
        Dim Opf_Vch13Name As String = ""
        Dim Opf_Vch14Name As String = ""
        Dim Opf_Vch15Name As String = ""
        Dim Opf_Vch16Name As String = ""
        Dim Opf_Vch17Name As String = ""
        Dim Opf_Vch18Name As String = ""
        Dim Opf_Vch19Name As String = ""
        Dim Opf_Vch20Name As String = ""

        ' The heading is set before any query runs, so it is already in place if the method later
        ' leaves through the abort path.
        LableHading.Text = "Delivery Note Register"
        Dim TotItemCount As Integer
        Dim Ctr As Integer
        Dim MatRecieptIssueType As Long
        Dim strTransactionDate As String
        ' Items and columns are both cleared because the column set depends on the current filters
        ' and can differ from the previous run. The row indices used below assume the columns
        ' start again from index 0.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Clears the header and footer labels and the footer totals array, so that totals from an
        ' earlier run do not carry into this run's sums.
        StockValuationReport.BlankReportSpace(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' This holds an optional branch filter. It starts with " and ", so it can be spliced
        ' straight into the WHERE clause after the excluded voucher types. It stays empty when the
        ' branch is ALL or when the branch group is neither ONE nor GROUP.
        Dim Str As String = ""

        ' For ONE and GROUP the same helper is called, with False or True, and it turns the branch
        ' name into a list of series codes for the IN clause.
        If StockValuationReport.ReportVars.ReportBranchName <> "ALL" Then
            If StockValuationReport.ReportVars.ReportBranchGroup = "ONE" Then
                Str = Str & " and seriescode in (" & StockValuationReport.BranchName2SeriesCodes(StockValuationReport.ReportVars.ReportBranchName, False) & " ) "
            ElseIf StockValuationReport.ReportVars.ReportBranchGroup = "GROUP" Then
                Str = Str & " and seriescode in (" & StockValuationReport.BranchName2SeriesCodes(StockValuationReport.ReportVars.ReportBranchName, True) & " ) "
            End If
        End If

        ' These three flags fix which quantity blocks appear, both in the columns and in each row.
        ' With mode "All", the main unit always shows, and the alternate and sub units show only
        ' if they are turned on in the inventory settings. Any other mode shows exactly one block.
        Dim ShowingAltUnit As Boolean = False
        Dim ShowingSubUnit As Boolean = False
        Dim ShowingMainUnit As Boolean = False
        ' Unit mode "All" with AltUnit on and SubUnit off gives Main and Alt true and Sub false.
        ' Mode "Sub" gives only Sub true. A value outside the four listed leaves all three false,
        ' and then no quantity cells are written in the rows.
        If ReportFilters.Item(19) = "All" Then
            ShowingMainUnit = True
            If AppGlobals.InventorySettings.AltUnit = True Then
                ShowingAltUnit = True
            End If
            If AppGlobals.InventorySettings.SubUnit = True Then
                ShowingSubUnit = True
            End If
        ElseIf ReportFilters.Item(19) = "Main" Then
            ShowingMainUnit = True
        ElseIf ReportFilters.Item(19) = "Alternate" Then
            ShowingAltUnit = True
        ElseIf ReportFilters.Item(19) = "Sub" Then
            ShowingSubUnit = True
        End If
        ' These first four columns always take indices 0 to 3: date, voucher number, party and
        ' item. The row builder writes the item name at index 3 and then starts counting the
        ' optional columns from 4.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)

        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        ' When filter 11 is Y, the material centre takes index 4 and every later column moves
        ' right by one. Each row builder repeats the same check so that it stays aligned.
        If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' Example with unit mode "All", Alt on, Sub off, prices on and no material centre.
            ' Main Qty, Unit and Price get 4, 5 and 6. Alt Qty, Unit and Price get 7, 8 and 9.
            ' Amount gets 10.
            If ReportFilters.Item(19) = "All" Then
                MastList.Columns.Add("Main Qty", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 110, HorizontalAlignment.Left)
                If ReportFilters.Item(12) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                End If
                If ShowingAltUnit = True Then
                    MastList.Columns.Add("Alt Qty", 170, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Unit", 110, HorizontalAlignment.Left)
                    If ReportFilters.Item(12) = "Y" Then
                        MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
                    End If
                End If
                If ShowingSubUnit = True Then
                    MastList.Columns.Add("Sub Qty", 170, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 110, HorizontalAlignment.Left)
                    If ReportFilters.Item(12) = "Y" Then
                        MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                    End If
                End If
            Else
                ' In single unit mode there is one generic Qty/Unit/Price group, and the row
                ' filling writes whichever of main, alt or sub is flagged into it.
                MastList.Columns.Add("Qty", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 110, HorizontalAlignment.Left)
                If ReportFilters.Item(12) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The Amount column follows all the quantity groups and comes before any optional
            ' field columns. The row builder writes v151 at this same position.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Optional field columns are added only when filter 17 is Y. With every series
            ' selected there is no single configuration to read, so all twenty fields are switched
            ' on with generic captions.
            If ReportFilters.Item(17) = "Y" Then
                If ReportFilters.Item(7) = "--All Series--" Then
                    Opf_Vch1 = True
                    Opf_Vch2 = True
                    Opf_Vch3 = True
                    Opf_Vch4 = True
                    Opf_Vch5 = True
                    Opf_Vch6 = True
                    Opf_Vch7 = True
                    Opf_Vch8 = True
                    Opf_Vch9 = True
                    Opf_Vch10 = True
                    Opf_Vch11 = True
                    Opf_Vch12 = True
                    Opf_Vch13 = True
                    Opf_Vch14 = True
                    Opf_Vch15 = True
                    Opf_Vch16 = True
                    Opf_Vch17 = True
                    Opf_Vch18 = True
                    Opf_Vch19 = True
                    Opf_Vch20 = True
                    Opf_Vch1Name = "Op1"
                    Opf_Vch2Name = "Op2"
                    Opf_Vch3Name = "Op3"
                    Opf_Vch4Name = "Op4"
                    Opf_Vch5Name = "Op5"
                    Opf_Vch6Name = "Op6"
                    Opf_Vch7Name = "Op7"
                    Opf_Vch8Name = "Op8"
                    Opf_Vch9Name = "Op9"
                    Opf_Vch10Name = "Op10"
                    Opf_Vch11Name = "Op11"
                    Opf_Vch12Name = "Op12"
                    Opf_Vch13Name = "Op13"
                    Opf_Vch14Name = "Op14"
                    Opf_Vch15Name = "Op15"
                    Opf_Vch16Name = "Op16"
                    Opf_Vch17Name = "Op17"
                    Opf_Vch18Name = "Op18"
                    Opf_Vch19Name = "Op19"
                    Opf_Vch20Name = "Op20"
                Else
                    ' The optional window configuration of the chosen delivery note series is
                    ' loaded into the shared StockValuationReport.udtOptionalWindowControl. Its
                    ' OptFld count and field captions then decide which columns appear. Anything
                    ' else that reads this shared field sees this series' configuration
                    ' afterwards.
                    StockValuationReport.udtOptionalWindowControl = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(7), ECVochTypes.DeliveryNote), "OptionalWindow", 0)
                    ' OptFld is a count of fields, so a value of N turns on the first N flags. For
                    ' example, OptFld = 3 enables Opf_Vch1 to Opf_Vch3. A value of 0, or any value
                    ' above 20, matches no branch and leaves all twenty flags false.
                    If StockValuationReport.udtOptionalWindowControl.OptFld = 1 Then
                        Opf_Vch1 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 2 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 3 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 4 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 5 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 6 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 7 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 8 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 9 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 10 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 11 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 12 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 13 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 14 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 15 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 16 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                        Opf_Vch16 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 17 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                        Opf_Vch16 = True
                        Opf_Vch17 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 18 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                        Opf_Vch16 = True
                        Opf_Vch17 = True
                        Opf_Vch18 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 19 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                        Opf_Vch16 = True
                        Opf_Vch17 = True
                        Opf_Vch18 = True
                        Opf_Vch19 = True
                    ElseIf StockValuationReport.udtOptionalWindowControl.OptFld = 20 Then
                        Opf_Vch1 = True
                        Opf_Vch2 = True
                        Opf_Vch3 = True
                        Opf_Vch4 = True
                        Opf_Vch5 = True
                        Opf_Vch6 = True
                        Opf_Vch7 = True
                        Opf_Vch8 = True
                        Opf_Vch9 = True
                        Opf_Vch10 = True
                        Opf_Vch11 = True
                        Opf_Vch12 = True
                        Opf_Vch13 = True
                        Opf_Vch14 = True
                        Opf_Vch15 = True
                        Opf_Vch16 = True
                        Opf_Vch17 = True
                        Opf_Vch18 = True
                        Opf_Vch19 = True
                        Opf_Vch20 = True
                    End If
                    ' Captions come from the zero-based udtMasterOptionalFld array, so flag N
                    ' reads element N - 1. Only enabled fields are read, so the array needs
                    ' entries only up to OptFld - 1.
                    If Opf_Vch1 = True Then
                        Opf_Vch1Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(0).Caption
                    End If
                    If Opf_Vch2 = True Then
                        Opf_Vch2Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(1).Caption
                    End If
                    If Opf_Vch3 = True Then
                        Opf_Vch3Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(2).Caption
                    End If
                    If Opf_Vch4 = True Then
                        Opf_Vch4Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(3).Caption
                    End If
                    If Opf_Vch5 = True Then
                        Opf_Vch5Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(4).Caption
                    End If
                    If Opf_Vch6 = True Then
                        Opf_Vch6Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(5).Caption
                    End If
                    If Opf_Vch7 = True Then
                        Opf_Vch7Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(6).Caption
                    End If
                    If Opf_Vch8 = True Then
                        Opf_Vch8Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(7).Caption
                    End If
                    If Opf_Vch9 = True Then
                        Opf_Vch9Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(8).Caption
                    End If
                    If Opf_Vch10 = True Then
                        Opf_Vch10Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(9).Caption
                    End If
                    If Opf_Vch11 = True Then
                        Opf_Vch11Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(10).Caption
                    End If
                    If Opf_Vch12 = True Then
                        Opf_Vch12Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(11).Caption
                    End If
                    If Opf_Vch13 = True Then
                        Opf_Vch13Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(12).Caption
                    End If
                    If Opf_Vch14 = True Then
                        Opf_Vch14Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(13).Caption
                    End If
                    If Opf_Vch15 = True Then
                        Opf_Vch15Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(14).Caption
                    End If
                    If Opf_Vch16 = True Then
                        Opf_Vch16Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(15).Caption
                    End If
                    If Opf_Vch17 = True Then
                        Opf_Vch17Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(16).Caption
                    End If
                    If Opf_Vch18 = True Then
                        Opf_Vch18Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(17).Caption
                    End If
                    If Opf_Vch19 = True Then
                        Opf_Vch19Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(18).Caption
                    End If
                    If Opf_Vch20 = True Then
                        Opf_Vch20Name = StockValuationReport.udtOptionalWindowControl.udtMasterOptionalFld(19).Caption
                    End If
                End If
                ' The columns are added in field order 1 to 20, with a fixed width. The row
                ' builders fill the cells in the same order, and a field that is off takes no
                ' column index.
                If Opf_Vch1 = True Then
                    MastList.Columns.Add(Opf_Vch1Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch2 = True Then
                    MastList.Columns.Add(Opf_Vch2Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch3 = True Then
                    MastList.Columns.Add(Opf_Vch3Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch4 = True Then
                    MastList.Columns.Add(Opf_Vch4Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch5 = True Then
                    MastList.Columns.Add(Opf_Vch5Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch6 = True Then
                    MastList.Columns.Add(Opf_Vch6Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch7 = True Then
                    MastList.Columns.Add(Opf_Vch7Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch8 = True Then
                    MastList.Columns.Add(Opf_Vch8Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch9 = True Then
                    MastList.Columns.Add(Opf_Vch9Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch10 = True Then
                    MastList.Columns.Add(Opf_Vch10Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch11 = True Then
                    MastList.Columns.Add(Opf_Vch11Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch12 = True Then
                    MastList.Columns.Add(Opf_Vch12Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch13 = True Then
                    MastList.Columns.Add(Opf_Vch13Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch14 = True Then
                    MastList.Columns.Add(Opf_Vch14Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch15 = True Then
                    MastList.Columns.Add(Opf_Vch15Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch16 = True Then
                    MastList.Columns.Add(Opf_Vch16Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch17 = True Then
                    MastList.Columns.Add(Opf_Vch17Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch18 = True Then
                    MastList.Columns.Add(Opf_Vch18Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch19 = True Then
                    MastList.Columns.Add(Opf_Vch19Name, 100, HorizontalAlignment.Left)
                End If
                If Opf_Vch20 = True Then
                    MastList.Columns.Add(Opf_Vch20Name, 100, HorizontalAlignment.Left)
                End If
            End If
        ' The list view is adjusted and switched to details view with grid lines and whole-row
        ' selection. This happens only once every column exists, so the helpers see the final
        ' layout.
        StockValuationReport.ReportListviewHeight(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The call passes the report's key string together with the finished column set. It must
        ' come after all the Columns.Add calls above.
        StockValuationReport.SetColumnToList("InvRegStdStockDeliveryNoteRegister", MastList)
        ' Each row is built in this array by column index and then handed to ListViewItem. It has
        ' slots 0 to 40, and it is reused for every main row and every detail row.
        Dim itmArr(40) As String
        Dim lvitm As ListViewItem
        Dim Orderbystring As String

        Dim TotPcs As Double = Nothing
        Dim TotWeight As Double = Nothing
        Dim Itm_Cnt As Integer = 0

        Dim PrntEnlargeMode As Boolean = False

        ' Turns the material type text in filter 6 into the numeric matissrectype value used in
        ' the subquery below. Two texts map to 12. Text "ALL" is handled separately later. Any
        ' other unlisted text leaves the Long at its default of 0.
        If ReportFilters.Item(6) = "Returnable Material" Then
            MatRecieptIssueType = 12
        ElseIf ReportFilters.Item(6) = "Non Returnable Material" Then
            MatRecieptIssueType = 5
        ElseIf ReportFilters.Item(6) = "Sale Challan" Then
            MatRecieptIssueType = 13
        ElseIf ReportFilters.Item(6) = "Purchase Return Challan" Then
            MatRecieptIssueType = 9
        ElseIf ReportFilters.Item(6) = "Challan Reversal" Then
            MatRecieptIssueType = 1
        ElseIf ReportFilters.Item(6) = "Issued for Job Work" Then
            MatRecieptIssueType = 3
        ElseIf ReportFilters.Item(6) = "Issued after Job Work" Then
            MatRecieptIssueType = 2
        ElseIf ReportFilters.Item(6) = "Against RGP In/Issue against Material Receipt" Then
            MatRecieptIssueType = 12
            Dim MatRecieptIssueType1 As Long = 11
        End If
        Dim VchTypeField As String

        ' Each row of the result is one tran2 line. v145, v146 and v147 feed the main, alternate
        ' and sub quantity columns, and v151 feeds the amount. srno is the line's sequence number.
        ' It is used in the ordering and to match the line's parameter details.
        Dim cmd_text As String = "select dated,vchcode,vchno,mastercode1,v8,v145,v146,V147,v151,seriescode,srno"
        ' The party name is the name in master1 for the v1 of the voucher's tran1 rows. It is
        ' written only on the first line shown for each voucher.
        cmd_text = cmd_text & ",(select name from master1 where code in (select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as AccountName "
        ' The item label column is taken from filter 10 and spliced into the SQL, so which master1
        ' column fills Item Details depends on that text. mcname is the name of mastercode2, shown
        ' in the material centre column.
        cmd_text = cmd_text & ",(select " & ReportFilters.Item(10) & " from master1 as m where m.code = tran2.mastercode1) as Iname,(select name from master1 where code =tran2.mastercode2) as mcname"
        ' The main, alternate and sub unit names come from the line's v4, v7 and v10 codes. A code
        ' with no match gives DBNull, and the row builder leaves the unit cell blank in that case.
        cmd_text = cmd_text & ",(select t10 from master1 where code=tran2.mastercode1) as GstNo,(select name from master1 as m where m.code=tran2.v4) as unit "
        cmd_text = cmd_text & ",(select name from master1 as m where m.code=tran2.v7) as aunit ,(select name from master1 as m where m.code=tran2.v10) as sunit  "
        cmd_text = cmd_text & ",(select t18 from master1 where code=tran2.mastercode1) as MobileNo"
        ' This reads the voucher's v40 from tran1, matched by both vchcode and series code. It
        ' feeds the maroon colouring of rows when filter 18 lets vouchers with v40 = 0 through.
        cmd_text = cmd_text & ",(select v40 from tran1 where vchcode = tran2.vchcode and seriescode = tran2.seriescode) as vchaproval"
        ' Each enabled optional field adds a correlated subquery aliased opfN. The row builder
        ' reads "opfN" only under the same flag, because asking an ADO Fields collection for a
        ' name the SELECT does not contain raises an error.
        If Opf_Vch1 = True Then
            cmd_text = cmd_text & ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
        End If
        If Opf_Vch2 = True Then
            cmd_text = cmd_text & ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
        End If
        If Opf_Vch3 = True Then
            cmd_text = cmd_text & ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
        End If
        If Opf_Vch4 = True Then
            cmd_text = cmd_text & ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
        End If
        If Opf_Vch5 = True Then
            cmd_text = cmd_text & ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
        End If
        If Opf_Vch6 = True Then
            cmd_text = cmd_text & ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
        End If
        If Opf_Vch7 = True Then
            cmd_text = cmd_text & ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
        End If
        If Opf_Vch8 = True Then
            cmd_text = cmd_text & ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
        End If
        If Opf_Vch9 = True Then
            cmd_text = cmd_text & ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
        End If
        If Opf_Vch10 = True Then
            cmd_text = cmd_text & ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
        End If
        If Opf_Vch11 = True Then
            cmd_text = cmd_text & ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
        End If
        If Opf_Vch12 = True Then
            cmd_text = cmd_text & ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
        End If
        If Opf_Vch13 = True Then
            cmd_text = cmd_text & ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
        End If
        If Opf_Vch14 = True Then
            cmd_text = cmd_text & ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
        End If
        If Opf_Vch15 = True Then
            cmd_text = cmd_text & ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
        End If
        If Opf_Vch16 = True Then
            cmd_text = cmd_text & ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
        End If
        If Opf_Vch17 = True Then
            cmd_text = cmd_text & ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
        End If
        If Opf_Vch18 = True Then
            cmd_text = cmd_text & ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
        End If
        If Opf_Vch19 = True Then
            cmd_text = cmd_text & ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
        End If
        If Opf_Vch20 = True Then
            cmd_text = cmd_text & ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
        End If

        ' This clause of excluded voucher types is built once and reused in the main WHERE and in
        ' the serial, batch, parameter and MRP queries. The job work setting decides whether type
        ' 39 is also excluded.
        Dim JobWorkOutJobTransfQty As String
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            JobWorkOutJobTransfQty = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            JobWorkOutJobTransfQty = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        ' SQL evaluates AND before OR. So a voucher is left out if its tran1 rows either combine
        ' those adjrectype and vchtype values, or use one of the listed series codes. Str (the
        ' branch filter) sits right before "and vchcode". It ends with a space, so the clauses do
        ' not run together.
        cmd_text = cmd_text & " from tran2 where " & JobWorkOutJobTransfQty & " " & Str & "and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype in (1,1001)   and vchtype=" & ECVochTypes.DeliveryNote & "  "

        ' When filter 18 is not Y, only vouchers whose tran1 v40 is non-zero are kept. When it is
        ' Y, vouchers with v40 = 0 also come through and are shown in maroon.
        If ReportFilters.Item(18) <> "Y" Then
            cmd_text = cmd_text & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If

        ' Item scope. ONE and CATEGORY turn the name in filter 5 into a code, GROUP takes items
        ' whose parentgrp is the group in filter 4, and ALL adds nothing. A value not listed also
        ' adds nothing.
        If ReportFilters.Item(3) = "ONE" Then
                cmd_text = cmd_text & " and  mastercode1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(5), eMasterType.Item, 0) & ")"
        ElseIf ReportFilters.Item(3) = "ALL" Then
            cmd_text = cmd_text & "  "
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            cmd_text = cmd_text & " and mastercode1 in (select code from master1 as m where m.parentgrp in(" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), eMasterType.ItemGroup, 0) & ") and m.mastertype=6)"
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            ' For SELECTED, the comma list of item codes comes from
            ' StockValuationReport.ReportVars.TempSelectedItem, which must already be filled
            ' before this runs.
            cmd_text = cmd_text & " and mastercode1 in (" & StockValuationReport.ReportVars.TempSelectedItem & ")"
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            cmd_text = cmd_text & " and mastercode1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(5), eMasterType.ItemCategory, 0) & " )"
        End If

            ' With material type ALL, the account filter is attached directly. Otherwise it is
            ' nested inside a tran1 subquery that also fixes matissrectype. Account scope ALL, or
            ' any other value, adds nothing in either branch.
            If ReportFilters.Item(6) = "ALL" Then
                cmd_text = cmd_text & ""
                If ReportFilters.Item(0) = "ONE" Then
                    cmd_text = cmd_text & " and  vchcode in (select vchcode from tran1 as t where t.v1= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Account, 0) & " and vchtype=" & ECVochTypes.DeliveryNote & ") "

                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    cmd_text = cmd_text & " and vchcode in (select vchcode from tran1 as t where t.v1 in (select code from master1 as m where m.parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), eMasterType.AccountGroup, 0) & ") and m.mastertype=2) and vchtype=" & ECVochTypes.DeliveryNote & ") "
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    cmd_text = cmd_text & " and  vchcode in (select vchcode from tran1 as t where t.v1 in ( " & StockValuationReport.ReportVars.TempSelectedAccount & ") and vchtype=" & ECVochTypes.DeliveryNote & ")"
                End If
            Else
                ' The parenthesis opened here is closed only after the account clauses. Example
                ' with "Sale Challan" and one account: " and vchcode in(select vchcode from tran1
                ' as t where t.matissrectype=13 and vchcode in (select ... t.v1=<code> ...) )".
                cmd_text = cmd_text & " and vchcode in(select vchcode from tran1 as t where t.matissrectype=" & MatRecieptIssueType & ""

                If ReportFilters.Item(0) = "ONE" Then
                    cmd_text = cmd_text & " and  vchcode in (select vchcode from tran1 as t where t.v1= " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), eMasterType.Account, 0) & " and vchtype=" & ECVochTypes.DeliveryNote & ") "
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    cmd_text = cmd_text & " and vchcode in (select vchcode from tran1 as t where t.v1 in (select code from master1 as m where m.parentgrp in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), eMasterType.AccountGroup, 0) & ") and m.mastertype=2) and vchtype=" & ECVochTypes.DeliveryNote & ") "
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    cmd_text = cmd_text & " and  vchcode in (select vchcode from tran1 as t where t.v1 in ( " & StockValuationReport.ReportVars.TempSelectedAccount & ") and vchtype=" & ECVochTypes.DeliveryNote & ")"
                End If
                ' This closes the matissrectype subquery opened above. Moving it would change
                ' which conditions are inside the subquery.
                cmd_text = cmd_text & ")  "
            End If
            ' A single series narrows the lines to that series' code for the delivery note type.
            ' The same series also supplied the optional field configuration used for the columns.
            If ReportFilters.Item(7) = "--All Series--" Then
                cmd_text = cmd_text & ""
            Else
                cmd_text = cmd_text & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(7), ECVochTypes.DeliveryNote) & "  "
            End If
            ' Both ends of the range are inclusive. CDate parses filters 8 and 9, so text that is
            ' not a date throws here before any query runs.
            cmd_text = cmd_text & " and dated >= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(8)), 0, False) & "  and dated <= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(9)), 0, False) & "  "
        ' Ordering by date, number, voucher code and srno keeps the lines of a voucher next to
        ' each other when they share a date and number. The Last_vchcode comparison depends on
        ' this to show the date, number and party only once per voucher.
        cmd_text = cmd_text & "  order by dated,vchno,vchcode,srno"
        ' The labels are blanked again just before the header texts are written. The footer array
        ' starts empty for the totals that the loop adds up.
        StockValuationReport.BlankReportSpace(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The item scope caption copies the choice used in the WHERE clause. ONE and CATEGORY both
        ' show the name from filter 5.
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(3) = "ALL" Then
            Lbl_Header2.Text = "Item Name   : All"
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name   : Selected"
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category : " & ReportFilters.Item(5)
        End If
        ' The account caption follows filter 0. CATEGORY has a caption here, but no matching
        ' clause was added to the query.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header3.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header3.Text = "Account Name   : All"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header3.Text = "Account Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header3.Text = "Account Name   : Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header3.Text = "Account Category : " & ReportFilters.Item(2)
        End If
        ' The series label shows the filter text as it is, including "--All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(7)
        ' When the company date type equals gLangFIN, dates go through
        ' StockValuationReport.ToDater. Otherwise they are parsed and shown as dd-MM-yyyy. The
        ' same rule is used for each row's date cell.
        If StockValuationReport.ReportVars.Comp_CompanyDateType = StockValuationReport.gLangFIN Then
            Lbl_Header5.Text = "From : " & StockValuationReport.ToDater(ReportFilters.Item(8)) & " To : " & StockValuationReport.ToDater(ReportFilters.Item(9))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
        End If

        ' Starting at -1 makes the first record count as a new voucher, as long as no voucher code
        ' is -1. The variable is updated at the end of each pass.
        Dim Last_vchcode As Long = -1
        Dim Rs As New ADODB.Recordset
        ' The recordset from RunSqlQueryReturn is read forward with MoveNext. Its RecordCount is
        ' the divisor for the progress bar.
        Rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(cmd_text, 1)
        StockValuationReport.Bar_StatusNo = 1
        ' BeginUpdate stops the list repainting for every added item. The matching EndUpdate is
        ' after L12, which both the abort path and the normal finish reach.
        MastList.BeginUpdate()
        Do While Rs.EOF = False
            ' The shared abort flag is checked once per main record, before any work on it. When
            ' it is set, the rows added so far stay, and the footer totals step is skipped.
            If StockValuationReport.ReportVars.reportAbort = True Then GoTo L12
            ' Example: with 50 records, the 25th pass sets the bar to CInt(25 / 50 * 100) = 50.
            ' The detail sections below reset Bar_StatusNo to 1, so after one of them runs, the
            ' next value starts again from the bottom.
            PrgressBar.Value = CInt((StockValuationReport.Bar_StatusNo / Rs.RecordCount) * 100)
            StockValuationReport.Bar_StatusNo = StockValuationReport.Bar_StatusNo + 1

            ' Only the slots that match existing columns are blanked. Values left by the previous
            ' row in those positions would otherwise show when a branch skips writing a cell.
            For Ctr = 0 To MastList.Columns.Count - 1
                itmArr(Ctr) = ""
            Next
            ' The first line of a voucher gets the date, number and party. Its later lines take
            ' the Else branch, where those three cells stay empty and only the item and quantity
            ' data is written.
            If Last_vchcode <> Rs.Fields.Item("vchcode").Value Then
                '*** Date display 
                If StockValuationReport.ReportVars.Comp_CompanyDateType = StockValuationReport.gLangFIN Then
                    strTransactionDate = StockValuationReport.ToDater(Rs.Fields.Item("dated").Value)
                Else
                    strTransactionDate = Format(Rs.Fields.Item("dated").Value, "dd-MM-yyyy")
                End If
                itmArr(0) = strTransactionDate

                ' The voucher number is trimmed. An empty party subquery result (DBNull) leaves
                ' cell 2 blank instead of failing on the assignment.
                itmArr(1) = Trim(Rs.Fields.Item("vchno").Value)
                If IsDBNull(Rs.Fields.Item("AccountName").Value) = False Then
                    itmArr(2) = Rs.Fields.Item("AccountName").Value
                End If
                ' From here Ctr follows the column order set up above. With no material centre,
                ' prices on and only the main unit, the item goes in 3, quantity in 4, unit in 5,
                ' price in 6 and amount in 7.
                Ctr = 3
                itmArr(Ctr) = Rs.Fields.Item("Iname").Value
                Ctr += 1
                If ReportFilters.Item(11) = "Y" Then
                    itmArr(Ctr) = Rs.Fields.Item("mcname").Value
                    Ctr += 1
                End If
                ' A negative quantity is shown as its absolute value and is also added to the
                ' total as absolute, so a column's total is the sum of quantity sizes whatever the
                ' sign.
                If ShowingMainUnit = True Then
                    If Rs.Fields.Item("v145").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v145").Value, 2)
                        ' A footer slot that is still blank is set to "0" before adding, so CDbl
                        ' does not fail on an empty string. Example: "" becomes "0", then a line
                        ' of 12.5 gives 12.5, and a next line of -3 gives 15.5.
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v145").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("unit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            ' The unit price is the line amount divided by the quantity in that
                            ' unit. Example: v151 = 250 and v145 = 10 show a price of 25. The
                            ' price is display only and adds nothing to the totals.
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v145").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        ' This mirrors the positive branch with the quantity negated. Example:
                        ' v145 = -10 and v151 = 250 show a quantity of 10, add 10 to the total and
                        ' show a price of 25.
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v145").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v145").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("unit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v145").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                ' The alternate unit block uses v146 and aunit in the same three-cell pattern, and
                ' it writes into the alternate columns only because Ctr has already moved past the
                ' main block.
                If ShowingAltUnit = True Then
                    If Rs.Fields.Item("v146").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v146").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v146").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("aunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("aunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v146").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v146").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v146").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("aunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("aunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v146").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                ' The sub unit block repeats the pattern with v147 and sunit. Its cells follow the
                ' alternate block when both are shown.
                If ShowingSubUnit = True Then
                    If Rs.Fields.Item("v147").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v147").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v147").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("sunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("sunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v147").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v147").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v147").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("sunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("sunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v147").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                ' The line amount goes in the Amount column and adds into that column's footer
                ' slot. Its sign is kept, unlike the quantities.
                If ReportFilters.Item(12) = "Y" Then
                    itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                        Throw_Total_Footer(Ctr) = 0
                    End If
                    Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v151").Value), 2)
                    Ctr = Ctr + 1
                End If

                ' An optional field value is turned into its display name. When the value is
                ' DBNull the cell stays blank, but Ctr still advances, so the later optional
                ' columns stay under their own headers.
                If Opf_Vch1 = True Then
                    If IsDBNull(Rs.Fields.Item("opf1").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf1").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch2 = True Then
                    If IsDBNull(Rs.Fields.Item("opf2").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf2").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch3 = True Then
                    If IsDBNull(Rs.Fields.Item("opf3").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf3").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch4 = True Then
                    If IsDBNull(Rs.Fields.Item("opf4").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf4").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch5 = True Then
                    If IsDBNull(Rs.Fields.Item("opf5").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf5").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch6 = True Then
                    If IsDBNull(Rs.Fields.Item("opf6").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf6").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch7 = True Then
                    If IsDBNull(Rs.Fields.Item("opf7").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf7").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch8 = True Then
                    If IsDBNull(Rs.Fields.Item("opf8").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf8").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch9 = True Then
                    If IsDBNull(Rs.Fields.Item("opf9").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf9").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch10 = True Then
                    If IsDBNull(Rs.Fields.Item("opf10").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf10").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch11 = True Then
                    If IsDBNull(Rs.Fields.Item("opf11").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf11").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch12 = True Then
                    If IsDBNull(Rs.Fields.Item("opf12").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf12").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch13 = True Then
                    If IsDBNull(Rs.Fields.Item("opf13").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf13").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch14 = True Then
                    If IsDBNull(Rs.Fields.Item("opf14").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf14").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch15 = True Then
                    If IsDBNull(Rs.Fields.Item("opf15").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf15").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch16 = True Then
                    If IsDBNull(Rs.Fields.Item("opf16").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf16").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch17 = True Then
                    If IsDBNull(Rs.Fields.Item("opf17").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf17").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch18 = True Then
                    If IsDBNull(Rs.Fields.Item("opf18").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf18").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch19 = True Then
                    If IsDBNull(Rs.Fields.Item("opf19").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf19").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch20 = True Then
                    If IsDBNull(Rs.Fields.Item("opf20").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf20").Value)
                    End If
                    Ctr = Ctr + 1
                End If
            Else
                ' A continuation line of the same voucher. The date, number and party cells are
                ' blank, and the item, quantities, amount and optional fields are filled exactly
                ' as for a voucher's first line.
                itmArr(0) = ""
                itmArr(1) = ""
                itmArr(2) = ""
                Ctr = 3
                itmArr(Ctr) = Rs.Fields.Item("Iname").Value
                Ctr += 1
                If ReportFilters.Item(11) = "Y" Then
                    itmArr(Ctr) = Rs.Fields.Item("mcname").Value
                    Ctr += 1
                End If
                ' The same main unit logic as the first-line branch. Any change to the column or
                ' footer handling needs to be made in both branches.
                If ShowingMainUnit = True Then
                    If Rs.Fields.Item("v145").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v145").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v145").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("unit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v145").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v145").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v145").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("unit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("unit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v145").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                If ShowingAltUnit = True Then
                    If Rs.Fields.Item("v146").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v146").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v146").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("aunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("aunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v146").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v146").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v146").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("aunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("aunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v146").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                If ShowingSubUnit = True Then
                    If Rs.Fields.Item("v147").Value >= 0 Then
                        itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v147").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v147").Value), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("sunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("sunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / Rs.Fields.Item("v147").Value, 2)
                            Ctr = Ctr + 1
                        End If
                    Else
                        itmArr(Ctr) = NumberToWords.Rounding((Rs.Fields.Item("v147").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                            Throw_Total_Footer(Ctr) = 0
                        End If
                        Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v147").Value * -1), 2)
                        Ctr = Ctr + 1
                        If IsDBNull(Rs.Fields.Item("sunit").Value) = False Then itmArr(Ctr) = Rs.Fields.Item("sunit").Value
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value / (Rs.Fields.Item("v147").Value * -1), 2)
                            Ctr = Ctr + 1
                        End If
                    End If
                End If
                ' The continuation lines add their amounts into the same footer slot, so the
                ' Amount total covers every line and not only the first line of each voucher.
                If ReportFilters.Item(12) = "Y" Then
                    itmArr(Ctr) = NumberToWords.Rounding(Rs.Fields.Item("v151").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Ctr))) = 0 Then
                        Throw_Total_Footer(Ctr) = 0
                    End If
                    Throw_Total_Footer(Ctr) = NumberToWords.Rounding(CDbl(Throw_Total_Footer(Ctr)) + CDbl(Rs.Fields.Item("v151").Value), 2)
                    Ctr = Ctr + 1
                End If
                ' The optional field cells repeat on every line of a voucher, because the
                ' subqueries match on vchcode alone.
                If Opf_Vch1 = True Then
                    If IsDBNull(Rs.Fields.Item("opf1").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf1").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch2 = True Then
                    If IsDBNull(Rs.Fields.Item("opf2").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf2").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch3 = True Then
                    If IsDBNull(Rs.Fields.Item("opf3").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf3").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch4 = True Then
                    If IsDBNull(Rs.Fields.Item("opf4").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf4").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch5 = True Then
                    If IsDBNull(Rs.Fields.Item("opf5").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf5").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch6 = True Then
                    If IsDBNull(Rs.Fields.Item("opf6").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf6").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch7 = True Then
                    If IsDBNull(Rs.Fields.Item("opf7").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf7").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch8 = True Then
                    If IsDBNull(Rs.Fields.Item("opf8").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf8").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch9 = True Then
                    If IsDBNull(Rs.Fields.Item("opf9").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf9").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch10 = True Then
                    If IsDBNull(Rs.Fields.Item("opf10").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf10").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch11 = True Then
                    If IsDBNull(Rs.Fields.Item("opf11").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf11").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch12 = True Then
                    If IsDBNull(Rs.Fields.Item("opf12").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf12").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch13 = True Then
                    If IsDBNull(Rs.Fields.Item("opf13").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf13").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch14 = True Then
                    If IsDBNull(Rs.Fields.Item("opf14").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf14").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch15 = True Then
                    If IsDBNull(Rs.Fields.Item("opf15").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf15").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch16 = True Then
                    If IsDBNull(Rs.Fields.Item("opf16").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf16").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch17 = True Then
                    If IsDBNull(Rs.Fields.Item("opf17").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf17").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch18 = True Then
                    If IsDBNull(Rs.Fields.Item("opf18").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf18").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch19 = True Then
                    If IsDBNull(Rs.Fields.Item("opf19").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf19").Value)
                    End If
                    Ctr = Ctr + 1
                End If
                If Opf_Vch20 = True Then
                    If IsDBNull(Rs.Fields.Item("opf20").Value) = False Then
                        itmArr(Ctr) = AppGlobals.MasterData.MasterOptFldCode2Name(Rs.Fields.Item("opf20").Value)
                    End If
                    Ctr = Ctr + 1
                End If
            End If

            ' When filter 18 lets vouchers with v40 = 0 through, those lines are shown in maroon.
            ' All three paths run the same PrintListview call and Tag assignment before the item
            ' is added.
            If ReportFilters.Item(18) = "Y" Then
                If Rs.Fields.Item("vchaproval").Value = 0 Then
                    Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                    lvitm = New ListViewItem(itmArr)
                    ' The Tag has the form "vchcode;seriescode;". For example, voucher 1045 in
                    ' series 7 gives "1045;7;". Detail rows added below get no Tag.
                    lvitm.Tag = Rs.Fields.Item("Vchcode").Value & ";" & Rs.Fields.Item("seriescode").Value & ";"
                    lvitm.ForeColor = Color.Maroon
                    MastList.Items.Add(lvitm)
                Else
                    Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                    lvitm = New ListViewItem(itmArr)
                    lvitm.Tag = Rs.Fields.Item("Vchcode").Value & ";" & Rs.Fields.Item("seriescode").Value & ";"
                    MastList.Items.Add(lvitm)
                End If
            Else
                ' With filter 18 off, the query has already dropped the vouchers with v40 = 0, so
                ' no colour choice is needed here.
                Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                lvitm = New ListViewItem(itmArr)
                lvitm.Tag = Rs.Fields.Item("Vchcode").Value & ";" & Rs.Fields.Item("seriescode").Value & ";"
                MastList.Items.Add(lvitm)
            End If

            ' For each main line, this looks up serial numbers for the same item, voucher, voucher
            ' type and date range. There is no line number filter, unlike the parameter query, so
            ' the match is by item within the voucher.
            If ReportFilters.Item(13) = "Y" Then
                Dim cmd_Srno_text As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where " & JobWorkOutJobTransfQty & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))" &
                    " and itemcode=" & Rs.Fields.Item("mastercode1").Value & " and vchtype=" & ECVochTypes.DeliveryNote & " and vchcode=" & Rs.Fields.Item("vchcode").Value & " and dated>= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(9)), 0, False) & ""
                Dim Rssrno As New ADODB.Recordset
                Rssrno = AppGlobals.QueryExecutor.RunSqlQueryReturn(cmd_Srno_text, 1)
                ' Resets the shared progress counter to 1. The next main record then computes its
                ' progress value from this count, not from its position in Rs.
                StockValuationReport.Bar_StatusNo = 1
                ' A green header row is added only when serials exist. The marker text sits in the
                ' item column, and the other cells up to the optional fields are blanked by the
                ' padding below.
                If Rssrno.RecordCount > 0 Then
                    itmArr(0) = ""
                    itmArr(1) = ""
                    itmArr(2) = ""
                    itmArr(3) = "***** serial no. wise details *****"
                    Ctr = 4
                    If ReportFilters.Item(11) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    ' The padding follows the main row's column layout: the material centre, two
                    ' cells per shown unit, and two cells when prices are on. This clears the
                    ' values left from the main row in those slots.
                    If ShowingMainUnit = True Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    If ShowingAltUnit = True Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    If ShowingSubUnit = True Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If

                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If

                    Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                    lvitm = New ListViewItem(itmArr)
                    lvitm.ForeColor = Color.Green
                    MastList.Items.Add(lvitm)

                End If

                ' Each serial row with a non-zero vchtype becomes one chocolate-coloured row. Rows
                ' with vchtype 0 are skipped, but MoveNext still runs, so the loop moves forward.
                Do While Rssrno.EOF = False
                    If Rssrno.Fields.Item("vchtype").Value <> 0 Then


                        itmArr(0) = ""
                        itmArr(1) = ""
                        itmArr(2) = ""
                        If Rssrno.Fields.Item("mainqty").Value >= 0 Then
                            If ReportFilters.Item(12) = "Y" Then
                                ' Serial, quantity and value are joined with seven spaces between
                                ' them. For example, serial SN1 with mainqty 2 and v3 500 gives
                                ' "SN1", seven spaces, "2", seven spaces, then "500". With prices
                                ' off, the value part is left out.
                                itmArr(3) = Rssrno.Fields.Item("serialno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("v3").Value, 2)
                            Else
                                itmArr(3) = Rssrno.Fields.Item("serialno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("mainqty").Value, 2)
                            End If

                        Else
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(3) = Rssrno.Fields.Item("serialno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("v3").Value * -1, 2)
                            Else
                                itmArr(3) = Rssrno.Fields.Item("serialno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rssrno.Fields.Item("mainqty").Value * -1, 2)
                            End If
                        End If

                        ' The padding starts after the item column, because the serial text filled
                        ' cell 3 above.
                        Ctr = 4

                        If ReportFilters.Item(11) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ShowingMainUnit = True Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ShowingAltUnit = True Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ShowingSubUnit = True Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        ' Serial rows are passed to PrintListview with the parent voucher code
                        ' like main rows, but they carry no Tag.
                        Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                        lvitm = New ListViewItem(itmArr)
                        lvitm.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvitm)
                    End If
                    Rssrno.MoveNext()
                Loop
            End If
            ' Batch details match the item through batchdetails.mastercode2, not an itemcode
            ' column. The other filters are the same as in the serial query.
            If ReportFilters.Item(15) = "Y" Then
                Dim cmd_batch_text As String = "select batchno,vchtype,mainqty,v3 from batchdetails where " & JobWorkOutJobTransfQty & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))" &
                    "  and mastercode2=" & Rs.Fields.Item("mastercode1").Value & " and vchtype=" & ECVochTypes.DeliveryNote & " and vchcode=" & Rs.Fields.Item("vchcode").Value & " and dated>= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(9)), 0, False) & ""
                Dim Rsbatch As New ADODB.Recordset
                Rsbatch = AppGlobals.QueryExecutor.RunSqlQueryReturn(cmd_batch_text, 1)
                StockValuationReport.Bar_StatusNo = 1
                ' The batch header puts its marker in cell 2, the party column, and blanks cell 3.
                ' So the batch text lines up under Party Name, not Item Details.
                If Rsbatch.RecordCount > 0 Then
                    itmArr(0) = ""
                    itmArr(1) = ""
                    itmArr(2) = "***** Batch wise details *****"
                    Ctr = 3
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1
                    If ReportFilters.Item(11) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    ' The batch padding uses a fixed pattern of single cells and the price flag,
                    ' not the unit flags. Cells past Ctr keep whatever the main row wrote.
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1
                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1

                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If

                    Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                    lvitm = New ListViewItem(itmArr)
                    lvitm.ForeColor = Color.Green
                    MastList.Items.Add(lvitm)
                End If

                ' Each batch row with a non-zero vchtype becomes a chocolate row. A negative
                ' quantity and value are shown with the sign removed, as for serials.
                Do While Rsbatch.EOF = False
                    If Rsbatch.Fields.Item("vchtype").Value <> 0 Then
                        itmArr(0) = ""
                        itmArr(1) = ""
                        If Rsbatch.Fields.Item("mainqty").Value >= 0 Then
                            If ReportFilters.Item(12) = "Y" Then
                                ' Example: batch B7 with mainqty 4 and v3 120 gives "B7", seven
                                ' spaces, "4", seven spaces, then "120" in the party column.
                                itmArr(2) = Rsbatch.Fields.Item("batchno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("v3").Value, 2)
                            Else
                                itmArr(2) = Rsbatch.Fields.Item("batchno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("mainqty").Value, 2)
                            End If

                        Else
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(2) = Rsbatch.Fields.Item("batchno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("v3").Value * -1, 2)
                            Else
                                itmArr(2) = Rsbatch.Fields.Item("batchno").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsbatch.Fields.Item("mainqty").Value * -1, 2)
                            End If
                        End If
                        Ctr = 3
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(11) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                        lvitm = New ListViewItem(itmArr)
                        lvitm.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvitm)
                    End If
                    Rsbatch.MoveNext()
                Loop
            End If

            ' The parameter config first decides the labels P1 to P12. Then the parameter lines of
            ' this exact voucher line are listed under those labels.
            If ReportFilters.Item(14) = "Y" Then

                Dim parametertype As Object
                Dim CmdItmParameter As String
                ' When the item's parent group uses the default configuration, the config row
                ' stored with itemgrpcode -1 is used. Otherwise the row for that group is used.
                ' With no matching config row the loop below does not run, and no parameter rows
                ' appear.
                If AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(Rs.Fields.Item("mastercode1").Value)).ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    CmdItmParameter = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12  from parameterconfig where itemgrpcode in(-1)"
                Else
                    CmdItmParameter = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12" &
                " from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & Rs.Fields.Item("mastercode1").Value & ")"
                End If
                Dim RsItmParameter As New ADODB.Recordset
                RsItmParameter = AppGlobals.QueryExecutor.RunSqlQueryReturn(CmdItmParameter, 1)
                ' Each config row starts a fresh pass. The detail query inside does not depend on
                ' the config row, so two config rows would list the same parameter lines twice.
                Do While RsItmParameter.EOF = False
                    ' Cells 0 to 16 are blanked before the parameter rows are composed. Cells
                    ' above 16 keep their values from the earlier rows.
                    itmArr(0) = ""
                    itmArr(1) = ""
                    itmArr(2) = ""
                    itmArr(3) = ""
                    itmArr(4) = ""
                    itmArr(5) = ""
                    itmArr(6) = ""
                    itmArr(7) = ""
                    itmArr(8) = ""
                    itmArr(9) = ""
                    itmArr(10) = ""
                    itmArr(11) = ""
                    itmArr(12) = ""
                    itmArr(13) = ""
                    itmArr(14) = ""
                    itmArr(15) = ""
                    itmArr(16) = ""
                    ' numberofparameter, from 1 to 12, picks how many P labels and values go into
                    ' each detail text. Any other value matches no branch, and cell 2 stays blank.
                    parametertype = RsItmParameter.Fields.Item("numberofparameter").Value


                    ' The query matches itemparameterdetails by item, line number (itemsrno),
                    ' voucher and date range. So, unlike serials and batches, the results belong
                    ' to this one tran2 line.
                    Dim cmd_Parameter_text As String = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty,"
                    ' munit is the name in master1 for the v1 of the item's own master record. It
                    ' is shown in brackets after each quantity.
                    cmd_Parameter_text = cmd_Parameter_text & " (select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & Rs.Fields.Item("mastercode1").Value & ")) as munit "
                    cmd_Parameter_text = cmd_Parameter_text & " from itemparameterdetails where " & JobWorkOutJobTransfQty & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and itemcode=" & Rs.Fields.Item("mastercode1").Value & ""
                    cmd_Parameter_text = cmd_Parameter_text & " and itemsrno=" & Rs.Fields.Item("srno").Value & " and vchcode=" & Rs.Fields.Item("Vchcode").Value & " and vchtype=" & ECVochTypes.DeliveryNote & " and dated >= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(8)), 0, False) & "  and dated <= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(9)), 0, False) & " "
                    Dim Rsparameter As New ADODB.Recordset
                    Rsparameter = AppGlobals.QueryExecutor.RunSqlQueryReturn(cmd_Parameter_text, 1)
                    ' The green header is added only when parameter lines exist, with its marker
                    ' in the party column like the batch and MRP headers.
                    If Rsparameter.RecordCount > 0 Then
                        itmArr(0) = ""
                        itmArr(1) = ""
                        itmArr(2) = "***** Parameter wise details *****"
                        Ctr = 3
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(11) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                        lvitm = New ListViewItem(itmArr)
                        lvitm.ForeColor = Color.Green
                        MastList.Items.Add(lvitm)

                        ' Each parameter line becomes one chocolate row whose whole text sits in
                        ' cell 2. The padding below clears the cells from 3 onward.
                        Do While Rsparameter.EOF = False

                            itmArr(0) = ""
                            itmArr(1) = ""
                            itmArr(2) = ""
                            ' The quantity sign picks the branch. The labels come from the config
                            ' row (p1 to p12), and the values are codes that
                            ' MasterParameterCode2Name turns into names.
                            If Rsparameter.Fields.Item("mainqty").Value >= 0 Then
                                If parametertype = 1 Then
                                    ' Example with two parameters, labels Size and Colour, values
                                    ' L and Red, quantity 5 and unit Pcs: "P1(Size) : L ,
                                    ' P2(Colour) : Red , Qty : 5(Pcs)".
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 2 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 3 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 4 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 5 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 6 Then
                                    ' For six or more parameters the quantity is formatted by
                                    ' StockValuationReport.Format_Decimal with the QtyDecimal
                                    ' setting, not by the two-place NumberToWords.Rounding used
                                    ' for one to five.
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 7 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 8 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 9 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 10 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 11 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , P11(" & RsItmParameter.Fields.Item("p11").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para11").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 12 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , P11(" & RsItmParameter.Fields.Item("p11").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para11").Value) & " , P12(" & RsItmParameter.Fields.Item("p12").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para12").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                End If
                            Else
                                ' For a negative quantity, one to five parameters show the
                                ' quantity negated before it is rounded.
                                If parametertype = 1 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value * -1, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 2 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value * -1, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 3 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value * -1, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 4 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value * -1, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 5 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , Qty : " & NumberToWords.Rounding(Rsparameter.Fields.Item("mainqty").Value * -1, 2) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 6 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 7 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 8 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 9 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 10 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 11 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , P11(" & RsItmParameter.Fields.Item("p11").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para11").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                ElseIf parametertype = 12 Then
                                    itmArr(2) = "P1(" & RsItmParameter.Fields.Item("p1").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para1").Value) & " , P2(" & RsItmParameter.Fields.Item("p2").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para2").Value) & " , P3(" & RsItmParameter.Fields.Item("p3").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para3").Value) & " , P4(" & RsItmParameter.Fields.Item("p4").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para4").Value) & " , P5(" & RsItmParameter.Fields.Item("p5").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para5").Value) & " , P6(" & RsItmParameter.Fields.Item("p6").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para6").Value) & " , P7(" & RsItmParameter.Fields.Item("p7").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para7").Value) & " , P8(" & RsItmParameter.Fields.Item("p8").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para8").Value) & " , P9(" & RsItmParameter.Fields.Item("p9").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para9").Value) & " , P10(" & RsItmParameter.Fields.Item("p10").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para10").Value) & " , P11(" & RsItmParameter.Fields.Item("p11").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para11").Value) & " , P12(" & RsItmParameter.Fields.Item("p12").Value & ")" & " : " & AppGlobals.MasterData.MasterParameterCode2Name(Rsparameter.Fields.Item("para12").Value) & " , Qty : " & StockValuationReport.Format_Decimal(Rsparameter.Fields.Item("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal) & "(" & Rsparameter.Fields.Item("munit").Value & ")"
                                End If
                            End If

                            ' The parameter padding uses the same fixed pattern as the batch rows,
                            ' so these rows line up the same way.
                            Ctr = 3
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            If ReportFilters.Item(11) = "Y" Then
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                            End If
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                            End If
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                            End If
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                                itmArr(Ctr) = ""
                                Ctr = Ctr + 1
                            End If

                            Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                            lvitm = New ListViewItem(itmArr)
                            lvitm.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvitm)
                            ' Only parameter rows advance here. The outer loop moves through the
                            ' config rows.
                            Rsparameter.MoveNext()
                        Loop
                    End If
                    RsItmParameter.MoveNext()
                Loop
            End If

            ' MRP details follow the same shape as the serial query, with the same voucher type
            ' exclusions and date range, matched on itemcode and vchcode.
            If ReportFilters.Item(16) = "Y" Then
                Dim cmd_mrp_text As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where " & JobWorkOutJobTransfQty & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))" &
                    " and itemcode=" & Rs.Fields.Item("mastercode1").Value & " and vchtype=" & ECVochTypes.DeliveryNote & " and vchcode=" & Rs.Fields.Item("vchcode").Value & " and dated>= " & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(8)), 0, False) & " and dated<=" & SqlFormatter.FromDateQuote(CDate(ReportFilters.Item(9)), 0, False) & ""
                Dim Rsmrp As New ADODB.Recordset
                Rsmrp = AppGlobals.QueryExecutor.RunSqlQueryReturn(cmd_mrp_text, 1)
                StockValuationReport.Bar_StatusNo = 1
                ' The MRP header checks filter 11 twice, so with the material centre on it blanks
                ' one more cell than the batch header.
                If Rsmrp.RecordCount > 0 Then
                    itmArr(0) = ""
                    itmArr(1) = ""
                    itmArr(2) = "***** MRP wise details *****"
                    Ctr = 3
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1
                    If ReportFilters.Item(11) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1
                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    If ReportFilters.Item(11) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If
                    itmArr(Ctr) = ""
                    Ctr = Ctr + 1

                    If ReportFilters.Item(12) = "Y" Then
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                    End If

                    Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                    lvitm = New ListViewItem(itmArr)
                    lvitm.ForeColor = Color.Green
                    MastList.Items.Add(lvitm)
                End If
                ' Each MRP row with a non-zero vchtype becomes a chocolate row in the party
                ' column, and it shows quantity and value with the sign removed.
                Do While Rsmrp.EOF = False
                    If Rsmrp.Fields.Item("vchtype").Value <> 0 Then
                        itmArr(0) = ""
                        itmArr(1) = ""
                        If Rsmrp.Fields.Item("mainqty").Value >= 0 Then
                            If ReportFilters.Item(12) = "Y" Then
                                ' Example: MRP 99 with mainqty 3 and v3 297 gives "MRP:99", seven
                                ' spaces, "3", seven spaces, then "297".
                                itmArr(2) = "MRP:" & Rsmrp.Fields.Item("mrp").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("v3").Value, 2)
                            Else
                                itmArr(2) = "MRP:" & Rsmrp.Fields.Item("mrp").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("mainqty").Value, 2)
                            End If

                        Else
                            If ReportFilters.Item(12) = "Y" Then
                                itmArr(2) = "MRP:" & Rsmrp.Fields.Item("mrp").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("v3").Value * -1, 2)
                            Else
                                itmArr(2) = "MRP:" & Rsmrp.Fields.Item("mrp").Value & " " & Space(5) & " " & NumberToWords.Rounding(Rsmrp.Fields.Item("mainqty").Value * -1, 2)
                            End If
                        End If
                        Ctr = 3
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(11) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        itmArr(Ctr) = ""
                        Ctr = Ctr + 1
                        If ReportFilters.Item(12) = "Y" Then
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                            itmArr(Ctr) = ""
                            Ctr = Ctr + 1
                        End If

                        Call StockValuationReport.PrintListview(MastList, itmArr, Rs.Fields.Item("Vchcode").Value, 1, 1, 1, 0)
                        lvitm = New ListViewItem(itmArr)
                        lvitm.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvitm)
                    End If
                    Rsmrp.MoveNext()
                Loop
            End If
            ' The current voucher code is recorded only after all detail rows, so that the next
            ' main record can tell whether it starts a new voucher.
            Last_vchcode = Rs.Fields.Item("vchcode").Value
            Rs.MoveNext()
        Loop

        ' Footer totals are finished only when the loop ends normally. The helper gets the list
        ' and the running totals, and what it returns replaces the caller's array through ByRef.
        Throw_Total_Footer = StockValuationReport.WindowListviewDataLoadProcessFooter(MastList, Throw_Total_Footer)

' The single exit shared by the refresh shortcut, a user abort and normal completion. It ends the
' batched update and leaves the shared flags set.
L12:
        MastList.EndUpdate()
        ' Both shared flags are left True on every exit, so a loop that is still running stops at
        ' its next record check.
        StockValuationReport.ReportVars.tmpentercnt = True
        StockValuationReport.ReportVars.reportAbort = True
        ' The progress bar is hidden, and DoEvents lets the form repaint the finished list before
        ' control returns to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
