' Builds the Job Work Statement (FG) report in a ListView. It clears the list, adds columns and
' reads TrackFinishGoods lines with method 1 and vchtype 11 or 39, narrowed by the account filter,
' the item filter and a date range held in ReportFilters. Each kept line becomes one list row, and
' its Qty and Pending figures are added to running totals in Throw_Total_Footer. When
' ReportFilters(11) is "Y", parameterconfig rows decide how many labelled parameter columns appear
' and how many FGParameterDetails values fill each row. Otherwise a fixed layout is used, and
' ReportFilters(14) chooses between v1-based quantities with the main unit and v3-based quantities
' with the alternate unit. The ByRef ReportReload flag and the RefreshReport box control re-entry,
' and AppGlobals.reportAbort is checked once per row so a run can stop early before the shared
' ReportDone cleanup.
Partial Public Class AdvInvRepModule

    ''' <summary>
    ''' Every argument is ByRef. ReportReload and Throw_Total_Footer are the ones whose changes the
    ''' caller sees: ReportReload is set True on entry, and footer slots gather column totals.
    ''' ReportFilters is read by fixed position, and positions 0 to 13 are read on the main paths.
    ''' Position 14 is read only in the fixed layout, so the list needs at least fourteen entries,
    ''' and fifteen when filter 11 is not "Y".
    ''' </summary>
    Public Sub Loadjob_work_statementfg(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based number of the record being drawn. It is used only to move the progress bar and
        ' is set back to 1 before each row loop starts.
        Dim ReportRowNo As Long
        Dim M1 As MasterConfig.udtMasterItemGrp
        Dim Sqlstring As String
        Dim FinishedVar As Integer
        Dim j As Integer
        Dim RS As ADODB.Recordset
        Dim tCode As Long
        Dim myRecordset As ADODB.Recordset
        Dim mytotal As Double
        ' Row buffer reused for every row. Cells are written into it by position, and it is then
        ' given both to AddFieldsToList and to a new ListViewItem, so its slot order must match
        ' the column order added above it.
        Dim Fields() As String
        Dim Setform As String
        ' Pending quantity of the current row in the parameter layout, rounded to two places. It
        ' only decides whether the pending-only filter keeps the row.
        Dim pday_qty As Double
        ' pending_qty and clear_qty do for the fixed layout what pday_qty and total_qty do for the
        ' parameter layout, and each is set back to 0 at the start of every row.
        Dim mJobID As String, pending_qty As Double, scrap_qty As Double
        Dim i2 As Integer, total_qty As Double, clear_qty As Double
        Dim lvtLst As ListViewItem
        Dim IsAdd As Boolean

        ' Re-entry gate. After a run has set ReportReload, a later call with the refresh box
        ' ticked only sets the finish flags and hides the bar, and the list stays as it was. The
        ' caller has to set ReportReload back to False to force a rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets the same finishing state that ReportDone sets at the end of a full run, so the
            ' caller sees a finished report on either path.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before the early return hands control
            ' back.
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work is done, so even a run that stops early counts as loaded for the
        ' gate above.
        ReportReload = True

        LableHading.Text = "Job Work Statement (FG)"

        ' Columns are cleared as well as items because the column set depends on filters 9, 10 and
        ' 11 and on the parameter config, so it can differ from the previous run's columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' fillheader gets the header and footer labels and the footer total array before any
        ' record is read. The row loops then add onto whatever Throw_Total_Footer holds when it
        ' returns.
        Call fillheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Filter 11 set to "Y" selects the parameter layout. Any other value, blank included,
        ' takes the fixed layout in the Else branch.
        If ReportFilters(11) = "Y" Then

            ' For a single item, M1 is the item group of the item's parent: the item name becomes
            ' a code with type 6, that code becomes its parent group code, and LoadItemGrpMaster
            ' loads that group.
            If ReportFilters(3) = "ONE" Then
                M1 = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0)))
            ElseIf ReportFilters(3) = "GROUP" Then
                ' For an item group, the group name is turned into a code with type 5 and loaded
                ' directly.
                M1 = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 5, 0))
            End If


            ' Chooses which parameterconfig rows describe the columns. ALL and SELECTED always use
            ' the itemgrpcode -1 row. GROUP, ONE and CATEGORY also use that row when
            ' M1.ParameterConfigType is 0; otherwise they look up the row for the chosen group,
            ' for the single item's parent group, or for the parent groups of the category's
            ' items.
            If ReportFilters(3) = "ALL" Or ReportFilters(3) = "SELECTED" Then
                Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode=-1"
            ElseIf ReportFilters(3) = "GROUP" Then
                If M1.ParameterConfigType = 0 Then
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' The group code is looked up again from the name rather than read from M1,
                    ' with the same type 5 lookup that loaded M1 on this path, so both refer to
                    ' the same group.
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(" & AppGlobals.MasterData.MasterName2Code(ReportFilters(4), 5, 0) & ")"

                End If

            ElseIf ReportFilters(3) = "ONE" Then
                If M1.ParameterConfigType = 0 Then
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' The parent group is found inside SQL. The code placed in the text is the
                    ' item code from the same type 6 name lookup used to load M1.
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0) & ")"
                End If
            ElseIf ReportFilters(3) = "CATEGORY" Then
                If M1.ParameterConfigType = 0 Then
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' The item category uses type 121 here. Its items can belong to several parent
                    ' groups, so this can match several parameterconfig rows, and RS then holds
                    ' one row for each.
                    Sqlstring = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "))"
                End If
            End If

            RS = New ADODB.Recordset
            ' The recordset created on the line before is replaced by the one RunSqlQueryReturn
            ' returns. RS stays on its current row for the whole pass, because that row's
            ' numberofparameter is read again while each list row is filled.
            RS = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)

            ' One pass for each parameterconfig row. Each pass adds a full column set and runs the
            ' transaction query again, so one config row gives a single report, and several rows
            ' add one column set and one full set of list rows per config row. With no config row,
            ' this branch adds no columns and no items.
            Do Until RS.EOF

                'Adding Column 
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 170, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)

                ' numberofparameter sets how many labelled parameter columns follow. Each is
                ' headed P<n>(label), where the label is taken from the matching p<n> field, so p1
                ' holding a label L gives the header P1(L). A value outside 1 to 12 adds no
                ' parameter columns, and the row fill below then adds no parameter cells, so
                ' headers and cells stay in line.
                If RS.Fields("numberofparameter").Value = 1 Then
                    ' One parameter takes column 5, so Unit, when shown, is at 6 and Qty is at 6
                    ' or 7.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                ElseIf RS.Fields("numberofparameter").Value = 2 Then
                    ' Two parameters take columns 5 and 6, so the next column, Unit or Qty, is at
                    ' 7.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                ElseIf RS.Fields("numberofparameter").Value = 3 Then
                    ' Three parameters take columns 5 to 7, so with Unit shown the order runs Unit
                    ' 8, Qty 9, Cleared 10, Pending 11.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                ElseIf RS.Fields("numberofparameter").Value = 4 Then
                    ' Four parameters take columns 5 to 8, so the next column starts at 9.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                ElseIf RS.Fields("numberofparameter").Value = 5 Then
                    ' Five parameters take columns 5 to 9, so without a unit column Qty is at 10,
                    ' Cleared at 11 and Pending at 12.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                ElseIf RS.Fields("numberofparameter").Value = 6 Then
                    ' Six parameters take columns 5 to 10, so the next column starts at 11.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                ElseIf RS.Fields("numberofparameter").Value = 7 Then
                    ' Seven parameters take columns 5 to 11, so the next column starts at 12.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                ElseIf RS.Fields("numberofparameter").Value = 8 Then
                    ' Eight parameters take columns 5 to 12, so the next column starts at 13.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                    MastList.Columns.Add("P8(" & RS.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)  'P8
                ElseIf RS.Fields("numberofparameter").Value = 9 Then
                    ' Nine parameters take columns 5 to 13, so the next column starts at 14.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                    MastList.Columns.Add("P8(" & RS.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)  'P8
                    MastList.Columns.Add("P9(" & RS.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)  'P9
                ElseIf RS.Fields("numberofparameter").Value = 10 Then
                    ' Ten parameters take columns 5 to 14, so the next column starts at 15.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                    MastList.Columns.Add("P8(" & RS.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)  'P8
                    MastList.Columns.Add("P9(" & RS.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)  'P9
                    MastList.Columns.Add("P10(" & RS.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)  'P10
                ElseIf RS.Fields("numberofparameter").Value = 11 Then
                    ' Eleven parameters take columns 5 to 15, so the next column starts at 16.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                    MastList.Columns.Add("P8(" & RS.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)  'P8
                    MastList.Columns.Add("P9(" & RS.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)  'P9
                    MastList.Columns.Add("P10(" & RS.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)  'P10
                    MastList.Columns.Add("P11(" & RS.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)  'P11
                ElseIf RS.Fields("numberofparameter").Value = 12 Then
                    ' Twelve parameters, the widest case, take columns 5 to 16. With Unit and
                    ' Tracking both shown, the layout ends with Unit 17, Qty 18, Cleared 19,
                    ' Pending 20 and Tracking ID 21.
                    MastList.Columns.Add("P1(" & RS.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)  'P1
                    MastList.Columns.Add("P2(" & RS.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)  'P2
                    MastList.Columns.Add("P3(" & RS.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)  'P3
                    MastList.Columns.Add("P4(" & RS.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)  'P4
                    MastList.Columns.Add("P5(" & RS.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)  'P5
                    MastList.Columns.Add("P6(" & RS.Fields("p6").Value & ")", 100, HorizontalAlignment.Left)  'P6
                    MastList.Columns.Add("P7(" & RS.Fields("p7").Value & ")", 100, HorizontalAlignment.Left)  'P7
                    MastList.Columns.Add("P8(" & RS.Fields("p8").Value & ")", 100, HorizontalAlignment.Left)  'P8
                    MastList.Columns.Add("P9(" & RS.Fields("p9").Value & ")", 100, HorizontalAlignment.Left)  'P9
                    MastList.Columns.Add("P10(" & RS.Fields("p10").Value & ")", 100, HorizontalAlignment.Left)  'P10
                    MastList.Columns.Add("P11(" & RS.Fields("p11").Value & ")", 100, HorizontalAlignment.Left)  'P11
                    MastList.Columns.Add("P12(" & RS.Fields("p12").Value & ")", 100, HorizontalAlignment.Left)  'P12
                End If

                ' The optional Unit column comes right after the parameters. When it is present,
                ' every later slot moves up by one, and the row fill repeats the same filter 9
                ' test so cells move with their headers.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                End If
                ' Qty, Cleared Qty. and Pending Qty. are always present. With n parameters and no
                ' unit they sit at slots 5+n, 6+n and 7+n, and the Qty and Pending totals go into
                ' Throw_Total_Footer at those same indexes, so that array must be at least that
                ' long.
                MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 150, HorizontalAlignment.Right)
                ' The Tracking ID column is last and only shown when filter 10 is "Y". The row
                ' fill checks the same flag.
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
                End If
                ' These list settings sit inside the config loop, so each pass sets them again to
                ' the same values.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' Called only after this pass's columns have been added and before any row is
                ' drawn, with the report key and the list.
                Call loadMasterlisting("job_work_statementfg", MastList)

                ' Header 2 describes the account filter, using filter 0 for the mode and filter 1
                ' or 2 for the name. A mode other than the five listed leaves the label as it
                ' stood.
                If ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "All Accounts"
                End If

                If ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Selected Accounts"
                End If

                If ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
                End If

                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                End If

                ' The account CATEGORY mode uses filter 2, the same slot as ONE, for the category
                ' name.
                If ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
                End If

                ' Header 3 describes the item filter in the same way, using filter 3 for the mode
                ' and filter 4 or 5 for the group, item or category name.
                If ReportFilters(3) = "ALL" Then
                    Lbl_Header3.Text = "All Items"
                End If

                If ReportFilters(3) = "SELECTED" Then
                    Lbl_Header3.Text = "Selected Items"
                End If

                If ReportFilters(3) = "GROUP" Then
                    Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
                End If

                If ReportFilters(3) = "ONE" Then
                    Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
                End If
                If ReportFilters(3) = "CATEGORY" Then
                    Lbl_Header3.Text = "Category Name : " & ReportFilters(5)
                End If

                ' Header 5 shows the date range from filters 6 and 7 in the company's date style:
                ' NepaliDate when the company uses NepaliDateType, otherwise day-month-year joined
                ' by dashes. Both filters must be strings CDate can parse, or this line throws
                ' before the query runs.
                If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                    Lbl_Header5.Text = "From : " & NepaliDate(ReportFilters(6)) & " To : " & NepaliDate(ReportFilters(7))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
                End If

                Call ShowReportFilter(MastList)

                ' Fields gets 41 slots, 0 to 40. The widest parameter row needs 22: five fixed
                ' cells, twelve parameters, a unit, three quantities and a tracking id. The
                ' position cursor therefore never passes the end.
                ReDim Fields(40)
                Dim oldjobid As String = ""
                mytotal = 0
                Dim pendingexist As Boolean = False

                ' Main query. It returns one row per TrackFinishGoods line, with the item, party
                ' and unit names looked up in master1 and with sums taken over every line that
                ' shares the row's refcode.
                Sqlstring = "  select dated,duedated,jobid,vchcode,method,vchtype,seriescode,Partycode,itemcode,trackid,srno,"
                Sqlstring += " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
                Sqlstring += " (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
                ' mainunit is the master1 name for the line's v4 code, and it is the only unit
                ' this layout can show.
                Sqlstring += "  (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,"
                ' totalqty adds v3 over method 1 lines with the same refcode and vchtype 11 or 39.
                ' So if two method 1 lines of 60 and 40 share a refcode, each of the two listed
                ' rows shows 100.
                Sqlstring += " (select sum(t.v3) from TrackFinishGoods as t where  t.method=1"
                Sqlstring += " and t.refcode= TrackFinishGoods.refcode and vchtype in(11,39)) as totalqty,"
                ' parameter1 to parameter12 come from FGParameterDetails, matched on vchcode and
                ' vchtype and on the line's srno against ItemSrno. A line with no matching detail
                ' row gets NULL, and its cell stays blank.
                Sqlstring += "   (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter1,"
                Sqlstring += "  (select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter2,"
                Sqlstring += "  (select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter3,"
                Sqlstring += "  (select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter4,"
                Sqlstring += "   (select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter5,"
                Sqlstring += "  (select para6 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter6,"
                Sqlstring += "  (select para7 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter7,"
                Sqlstring += "  (select para8 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter8,"
                Sqlstring += "  (select para9 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter9,"
                Sqlstring += "  (select para10 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter10,"
                Sqlstring += "  (select para11 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter11,"
                Sqlstring += "  (select para12 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as parameter12,"
                ' clear_qty adds v3 over vchtype 4, method 2 lines on the same refcode.
                Sqlstring += "  (select sum(t.v3) from TrackFinishGoods as t where t.vchtype=4 and t.method=2 and "
                Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as clear_qty,"
                ' pending_qty sums v3 over method 1 and 2 rows, the same unit as totalqty; both feed
                ' the subtraction at 730.
                Sqlstring += "  (select sum(t.v3) from TrackFinishGoods as t where  t.method in (1,2) and "
                Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as pending_qty"
                ' Only method 1 lines of vchtype 11 or 39 become list rows. Method 2 lines affect
                ' the report only through the refcode sums above.
                Sqlstring += " from TrackFinishGoods where method in(1) and vchtype in(11,39) "
                ' The tran1 subquery is left open so that the date bounds below can be added
                ' inside it, and the closing parenthesis follows once the date choice is made.
                Sqlstring += "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
                ' Filter 13 sets the date basis: Due bounds duedated, Pending and Both bound
                ' dated, and any other value adds no date bounds, so every voucher that otherwise
                ' matches is listed. Both ends of the range are inclusive.
                If ReportFilters(13) = "Due" Then
                    Sqlstring += "  and duedated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                    Sqlstring += "  and duedated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
                ElseIf ReportFilters(13) = "Pending" Then
                    Sqlstring += "  and dated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                    Sqlstring += "  and dated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
                ElseIf ReportFilters(13) = "Both" Then
                    Sqlstring += "  and dated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                    Sqlstring += "  and dated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
                End If
                Sqlstring += "    )"

                ' The account filter is added after the tran1 subquery closes, so it applies to
                ' TrackFinishGoods.Partycode. ALL adds nothing.
                If ReportFilters(0) = "ALL" Then
                    Sqlstring += ""
                End If

                If ReportFilters(0) = "GROUP" Then
                    ' Whatever AccountGroupCodes returns is followed directly by -1, so its text
                    ' must end with a comma. For example, "12,15," gives parentgrp in (12,15,-1)
                    ' and an empty result gives in (-1). Only master1 rows with mastertype 2 can
                    ' match.
                    Sqlstring += " and Partycode in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGroupCodes(ReportFilters(1), False) & "-1))"
                End If

                If ReportFilters(0) = "ONE" Then
                    ' A single account name becomes a code with type 2, and the number is placed
                    ' straight into the SQL text.
                    Sqlstring += " and Partycode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
                End If
                If ReportFilters(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedAccount is inserted unchanged as the IN list, so it
                    ' must already be a comma-separated list of codes and must not be empty.
                    Sqlstring += " and Partycode in (" & AppGlobals.TempSelectedAccount & ")"
                End If
                If ReportFilters(0) = "CATEGORY" Then
                    ' The account category name is looked up with type 101, while the item
                    ' category below uses type 121.
                    Sqlstring += " and Partycode in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))"
                End If

                If ReportFilters(3) = "ALL" Then
                    Sqlstring += ""
                End If

                If ReportFilters(3) = "GROUP" Then
                    ' The item group filter joins ItemGroupCodes output to -1 the same way as the
                    ' account group filter above, but it does not restrict mastertype.
                    Sqlstring += " and  itemcode in (select code from master1 where parentgrp in (" & ItemGroupCodes(ReportFilters(4)) & "-1))"
                End If

                If ReportFilters(3) = "ONE" Then
                    ' A single item name becomes a code with type 6, the same lookup used when
                    ' choosing the parameter config.
                    Sqlstring += " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0) & ""
                End If

                If ReportFilters(3) = "SELECTED" Then
                    ' AppGlobals.TempSelectedItem is inserted unchanged as the IN list, so it must
                    ' already be a comma-separated list of item codes.
                    Sqlstring += " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
                End If

                If ReportFilters(3) = "CATEGORY" Then
                    Sqlstring += " and itemcode in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "))"
                End If
                ' Rows come back ordered by dated. Rows that share a date come in whatever order
                ' the database returns them.
                Sqlstring += "  order by dated"
                myRecordset = New ADODB.Recordset
                ' A new transaction recordset is made on every outer pass. The one from the pass
                ' before was closed at the end of that pass.
                myRecordset = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
                ReportRowNo = 1

                Do Until myRecordset.EOF
                    ' Checked once per record, so setting AppGlobals.reportAbort elsewhere stops
                    ' the build between rows. The GoTo skips the remaining records and the
                    ' remaining config rows and jumps straight to cleanup.
                    If AppGlobals.reportAbort Then
                        GoTo ReportDone
                    End If
                    ' The bar shows the share of RecordCount reached, counting this record. With
                    ' four records it shows 25, 50, 75 and then 100 on the last one.
                    PrgressBar.Value = (ReportRowNo / myRecordset.RecordCount) * 100
                    ReportRowNo = ReportRowNo + 1

                    ' Slots 0–21, the widest layout, are blanked per row, so a value a row leaves
                    ' unset shows blank rather than the previous row's text.
                    Fields(0) = ""
                    Fields(1) = ""
                    Fields(2) = ""
                    Fields(3) = ""
                    Fields(4) = ""
                    Fields(5) = ""
                    Fields(6) = ""
                    Fields(7) = ""
                    Fields(8) = ""
                    Fields(9) = ""
                    Fields(10) = ""
                    Fields(11) = ""
                    Fields(12) = ""
                    Fields(13) = ""
                    Fields(14) = ""
                    Fields(15) = ""
                    Fields(16) = ""
                    Fields(17) = ""
                    Fields(18) = ""
                    Fields(19) = ""
                    Fields(20) = ""
                    Fields(21) = ""


                    ' Per-row reset: j goes back to slot 0, and total_qty, pday_qty and
                    ' pendingexist are cleared, so nothing from the previous row affects this one.
                    j = 0
                    total_qty = 0
                    oldjobid = ""
                    pday_qty = 0
                    pendingexist = False

                    ' Pending is rounded to two places with FormatNumber before the pending-only
                    ' test. So 0.004 becomes 0 and counts as nothing pending, while 0.006 becomes
                    ' 0.01 and counts. A NULL sum leaves it at 0.
                    If Not IsDBNull(myRecordset.Fields("pending_qty").Value) Then
                        pday_qty = FormatNumber(CDbl(myRecordset.Fields("pending_qty").Value), 2)
                    End If
                    ' Filter 12 set to "Y" keeps only rows whose rounded pending quantity is above
                    ' zero, so zero and negative pending rows are dropped. Any other value keeps
                    ' every row.
                    If ReportFilters(12) = "Y" Then
                        If pday_qty > 0 Then
                            pendingexist = True
                        End If
                    Else
                        pendingexist = True
                    End If

                    If pendingexist Then

                        ' oldjobid was cleared at the top of this row, so the jobid is compared
                        ' with that cleared value rather than with the previous row's jobid.
                        If oldjobid <> myRecordset.Fields("jobid").Value Then

                            ' A NULL date leaves slot 0 blank, but j still moves on, so every
                            ' later cell stays under its own column.
                            If Not IsDBNull(myRecordset.Fields("Dated").Value) Then

                                If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                                    Fields(j) = NepaliDate(myRecordset.Fields("Dated").Value)
                                Else
                                    Fields(j) = Format(myRecordset.Fields("Dated").Value, "dd-MM-yyyy")
                                End If

                            End If
                            j = j + 1

                            ' Slot 1 holds the trimmed jobid shown under Vch. No., and slot 2
                            ' holds the voucher type's short name from Vchtype2ShortName.
                            Fields(j) = Trim(myRecordset.Fields("jobid").Value)
                            j = j + 1
                            Fields(j) = AppGlobals.MasterData.Vchtype2ShortName(myRecordset.Fields("vchtype").Value)
                            j = j + 1
                            ' The party and item names come straight from the master1 lookups in
                            ' the query.
                            Fields(j) = myRecordset.Fields("Partyname").Value
                            j = j + 1
                            Fields(j) = myRecordset.Fields("Itemname").Value
                            j = j + 1

                            ' Parameter cells use the same numberofparameter test as the headers,
                            ' read from RS, which is still on the config row that built this
                            ' pass's columns. Each value present is passed through
                            ' MasterParameterCode2Name, and that result is passed through it
                            ' again. A NULL value leaves its slot blank while j still moves on.
                            If RS.Fields("numberofparameter").Value = 1 Then
                                ' One parameter fills slot 5 and leaves j at 6.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 2 Then
                                ' Two parameters fill slots 5 and 6 and leave j at 7, ready for
                                ' the unit or Qty cell.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 3 Then
                                ' Three parameters fill slots 5 to 7 and leave j at 8.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 4 Then
                                ' Four parameters fill slots 5 to 8 and leave j at 9.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 5 Then
                                ' Five parameters fill slots 5 to 9 and leave j at 10.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 6 Then

                                ' Six parameters fill slots 5 to 10 and leave j at 11.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 7 Then

                                ' Seven parameters fill slots 5 to 11 and leave j at 12.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 8 Then

                                ' Eight parameters fill slots 5 to 12 and leave j at 13.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter8").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter8").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 9 Then

                                ' Nine parameters fill slots 5 to 13 and leave j at 14.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter8").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter8").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter9").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter9").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 10 Then

                                ' Ten parameters fill slots 5 to 14 and leave j at 15.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter8").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter8").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter9").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter9").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter10").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter10").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 11 Then

                                ' Eleven parameters fill slots 5 to 15 and leave j at 16.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter8").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter8").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter9").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter9").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter10").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter10").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter11").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter11").Value))
                                End If
                                j = j + 1
                            ElseIf RS.Fields("numberofparameter").Value = 12 Then

                                ' Twelve parameters fill slots 5 to 16 and leave j at 17, so Qty
                                ' falls at 17 or 18 depending on the unit column.
                                If Not IsDBNull(myRecordset.Fields("parameter1").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter1").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter2").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter2").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter3").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter3").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter4").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter4").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter5").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter5").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter6").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter6").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter7").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter7").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter8").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter8").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter9").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter9").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter10").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter10").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter11").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter11").Value))
                                End If
                                j = j + 1
                                If Not IsDBNull(myRecordset.Fields("parameter12").Value) Then
                                    Fields(j) = AppGlobals.MasterData.MasterParameterCode2Name(AppGlobals.MasterData.MasterParameterCode2Name(myRecordset.Fields("parameter12").Value))
                                End If
                                j = j + 1

                            End If

                            ' The unit cell follows the same filter 9 test as its header, and j
                            ' only moves when the column exists.
                            If ReportFilters(9) = "Y" Then
                                If Not IsDBNull(myRecordset.Fields("mainunit").Value) Then
                                    Fields(j) = myRecordset.Fields("mainunit").Value
                                End If
                                j = j + 1
                            End If

                            ' Qty cell and its footer total. The footer slot is set to 0 when
                            ' blank, and from then on it holds the running sum as FormatQty text,
                            ' which is read back with CDbl on every row. For example, totals of 10
                            ' and 5.5 leave it at 15.5 to two places.
                            If Not IsDBNull(myRecordset.Fields("totalqty").Value) Then
                                Fields(j) = FormatQty(myRecordset.Fields("totalqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatQty(CDbl(Throw_Total_Footer(j)) + CDbl(myRecordset.Fields("totalqty").Value), 2)
                            End If
                            j = j + 1

                            ' The Cleared cell is totalqty minus pending_qty. With totalqty 100
                            ' and pending 70 it shows 30. This column is not added to any footer
                            ' total.
                            total_qty = myRecordset.Fields("totalqty").Value - myRecordset.Fields("pending_qty").Value
                            If Not IsDBNull(total_qty) Then
                                Fields(j) = FormatQty(total_qty, 2)
                            End If
                            j = j + 1

                            ' Pending cell and its footer total, gathered the same way as Qty in
                            ' its own slot, j being two past the Qty slot.
                            If Not IsDBNull(myRecordset.Fields("pending_qty").Value) Then
                                Fields(j) = FormatQty(myRecordset.Fields("pending_qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatQty(CDbl(Throw_Total_Footer(j)) + CDbl(myRecordset.Fields("pending_qty").Value), 2)
                            End If
                            j = j + 1

                            ' The tracking id goes in the last slot only when filter 10 is "Y",
                            ' matching the optional last header.
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(myRecordset.Fields("trackid").Value) Then
                                    Fields(j) = myRecordset.Fields("trackid").Value
                                End If
                                j = j + 1
                            End If
                        End If

                        oldjobid = myRecordset.Fields("jobid").Value
                        ' AddFieldsToList gets the finished buffer together with the row's vchcode
                        ' and srno before the ListViewItem is built from the same buffer.
                        Call AddFieldsToList(MastList, Fields, myRecordset.Fields("vchcode").Value, myRecordset.Fields("srno").Value, 1, 1, 0)

                        ' ListViewItem takes the whole array: slot 0 becomes the item text and
                        ' every later slot becomes a subitem, including the slots past the last
                        ' column.
                        Dim oItem As New ListViewItem(Fields)
                        ' The Tag holds a semicolon-separated record: the key
                        ' job_work_statementfg2, the party name, the item name, the from and to
                        ' dates, filters 8, 9 and 10, the jobid, then filters 11, 12 and 13. It
                        ' ends with a semicolon, so splitting on ';' gives an empty last piece,
                        ' and a name containing ';' would shift every later piece.
                        oItem.Tag = "job_work_statementfg2;" & myRecordset.Fields("Partyname").Value & ";" & myRecordset.Fields("Itemname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & myRecordset.Fields("jobid").Value & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"

                        MastList.Items.Add(oItem)
                    End If

                    myRecordset.MoveNext()
                Loop
                ' The transaction recordset is closed before moving to the next config row, whose
                ' pass runs the query again into a new recordset.
                myRecordset.Close()
                RS.MoveNext()
            Loop
        Else
            ' Fixed layout: the same five leading columns as the parameter layout, with the
            ' optional unit, the three quantities and the optional tracking id after them.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 170, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Para1", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para2", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para3", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para4", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para5", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para6", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para7", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para8", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para9", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para10", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para11", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Para12", 150, HorizontalAlignment.Left)
            End If
            ' As in the parameter layout, the Unit header and the unit cell both depend on filter
            ' 9, so the quantity slots move together with the headers.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called after the fixed columns are added and before any row is drawn, with the same
            ' report key as the parameter layout.
            Call loadMasterlisting("job_work_statementfg", MastList)

            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Accounts"
            End If

            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Accounts"
            End If

            If ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
            End If

            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            End If

            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            End If

            If ReportFilters(3) = "ALL" Then
                Lbl_Header3.Text = "All Items"
            End If

            If ReportFilters(3) = "SELECTED" Then
                Lbl_Header3.Text = "Selected Items"
            End If

            If ReportFilters(3) = "GROUP" Then
                Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
            End If

            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            End If
            If ReportFilters(3) = "CATEGORY" Then
                Lbl_Header3.Text = "Category Name : " & ReportFilters(5)
            End If

            If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                Lbl_Header5.Text = "From : " & NepaliDate(ReportFilters(6)) & " To : " & NepaliDate(ReportFilters(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            Call ShowReportFilter(MastList)

            ' Fields gets 101 slots here, and slots 0 to 15 are blanked per row. The most cells a
            ' row writes in this branch is fifteen, slots 0 to 14, so every written slot is
            ' cleared first.
            ReDim Fields(100)
            Dim pendingexist As Boolean = False

            ' Same row selection, date bounds and filters as the parameter query, but without
            ' parameter lookups. It also returns Altunit for v5, and each quantity sum is taken
            ' twice: once over v3 and once over v1.
            Sqlstring = "  select dated,duedated,jobid,vchcode,method,vchtype,seriescode,Partycode,itemcode,trackid,srno,"
            Sqlstring += " (select name from master1 as m where m.code=TrackFinishGoods.itemcode) as Itemname,"
            Sqlstring += " (select name from master1 as m where m.code=TrackFinishGoods.Partycode) as Partyname,"
            Sqlstring += "  (select name from master1 as m where m.code=TrackFinishGoods.v4) as mainunit,"
            Sqlstring += "  (select name from master1 as m where m.code=TrackFinishGoods.v5) as Altunit,"
            Sqlstring += " (select sum(t.v3) from TrackFinishGoods as t where  t.method=1"
            Sqlstring += " and t.refcode= TrackFinishGoods.refcode and t.vchtype in(11,39)) as totalqty,"
            Sqlstring += "  (select sum(t.v3) from TrackFinishGoods as t where t.vchtype=4 and t.method=2 and "
            Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as clear_qty,"
            ' pending_qty here sums v3, as the query at 260 does under the same name.
            Sqlstring += "  (select sum(t.v3) from TrackFinishGoods as t where  t.method in (1,2) and "
            Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as pending_qty,"
            ' The M-prefixed sums use the same refcode and line conditions as the v3 sums but add
            ' v1. The row uses them whenever filter 14 is not "Alternate".
            Sqlstring += " (select sum(t.v1) from TrackFinishGoods as t where  t.method=1"
            Sqlstring += " and t.refcode= TrackFinishGoods.refcode and t.vchtype in(11,39)) as Mtotalqty,"
            Sqlstring += "  (select sum(t.v1) from TrackFinishGoods as t where t.vchtype=4 and t.method=2 and "
            Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as Mclear_qty,"
            Sqlstring += "  (select sum(t.v1) from TrackFinishGoods as t where  t.method in (1,2) and "
            Sqlstring += "  t.refcode= TrackFinishGoods.refcode ) as Mpending_qty"
            Sqlstring += " from TrackFinishGoods where method in(1) and vchtype in(11,39) "
            Sqlstring += "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
            ' The date basis follows filter 13 exactly as in the parameter query: Due bounds
            ' duedated, Pending and Both bound dated, and any other value adds no date bounds.
            If ReportFilters(13) = "Due" Then
                Sqlstring += "  and duedated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                Sqlstring += "  and duedated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
            ElseIf ReportFilters(13) = "Pending" Then
                Sqlstring += "  and dated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                Sqlstring += "  and dated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
            ElseIf ReportFilters(13) = "Both" Then
                Sqlstring += "  and dated>=" & SqlDateText(CDate(ReportFilters(6)), 0, False) & ""
                Sqlstring += "  and dated<=" & SqlDateText(CDate(ReportFilters(7)), 0, False) & ""
            End If
            Sqlstring += "    )"

            If ReportFilters(0) = "ALL" Then
                Sqlstring += ""
            End If

            ' The account and item filters below add the same text as in the parameter query, so
            ' both layouts list the same lines for the same filters.
            If ReportFilters(0) = "GROUP" Then
                Sqlstring += " and Partycode in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGroupCodes(ReportFilters(1), False) & "-1))"
            End If

            If ReportFilters(0) = "ONE" Then
                Sqlstring += " and Partycode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
            End If

            If ReportFilters(0) = "SELECTED" Then
                Sqlstring += " and Partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If

            If ReportFilters(0) = "CATEGORY" Then
                Sqlstring += " and Partycode in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))"
            End If

            If ReportFilters(3) = "ALL" Then
                Sqlstring += ""
            End If

            If ReportFilters(3) = "GROUP" Then
                Sqlstring += " and  itemcode in (select code from master1 where parentgrp in (" & ItemGroupCodes(ReportFilters(4)) & "-1))"
            End If

            If ReportFilters(3) = "ONE" Then
                Sqlstring += " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 6, 0) & ""
            End If

            If ReportFilters(3) = "SELECTED" Then
                Sqlstring += " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters(3) = "CATEGORY" Then
                Sqlstring += " and itemcode in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 121, 0) & "))"
            End If
            Sqlstring += "  order by dated"
            myRecordset = New ADODB.Recordset
            ' The transaction query runs once here, with no outer config loop.
            myRecordset = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)
            ReportRowNo = 1
            ' Slot cursor for the row being built, doing the job j does in the parameter layout.
            Dim tmpValue As Integer

            Dim diffQty As Double = 0
            Do Until myRecordset.EOF
                ' Exit Do leaves the loop and drops through to ReportDone, the same cleanup the
                ' parameter layout reaches with its GoTo.
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                ' The progress bar uses the same percentage as the parameter layout: with four
                ' records it shows 25, 50, 75 and then 100.
                PrgressBar.Value = (ReportRowNo / myRecordset.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1

                Fields(0) = ""
                Fields(1) = ""
                Fields(2) = ""
                Fields(3) = ""
                Fields(4) = ""
                Fields(5) = ""
                Fields(6) = ""
                Fields(7) = ""
                Fields(8) = ""
                Fields(9) = ""
                Fields(10) = ""
                Fields(11) = ""
                Fields(12) = ""
                Fields(13) = ""
                Fields(14) = ""
                Fields(15) = ""

                ' Per-row reset of the slot cursor and of the cleared and pending figures, so a
                ' NULL sum cannot carry the previous row's value.
                tmpValue = 0
                clear_qty = 0
                pending_qty = 0
                pendingexist = False

                ' The pending-only test reads the v3-based pending_qty, rounded to two places,
                ' whatever filter 14 says. So 0.004 counts as nothing pending and 0.006 counts.
                If Not IsDBNull(myRecordset.Fields("pending_qty").Value) Then
                    pending_qty = FormatNumber(CDbl(myRecordset.Fields("pending_qty").Value), 2)
                End If
                If ReportFilters(12) = "Y" Then
                    If pending_qty > 0 Then
                        pendingexist = True
                    End If
                Else
                    pendingexist = True
                End If
                If pendingexist Then

                    ' A NULL date leaves slot 0 blank, but the cursor still moves on to keep the
                    ' later cells aligned.
                    If Not IsDBNull(myRecordset.Fields("Dated").Value) Then

                        If AppGlobals.Comp_CompanyDateType = NepaliDateType Then
                            Fields(tmpValue) = NepaliDate(myRecordset.Fields("Dated").Value)
                        Else
                            Fields(tmpValue) = Format(myRecordset.Fields("Dated").Value, "dd-MM-yyyy")
                        End If

                    End If
                    tmpValue = tmpValue + 1

                    ' Slots 1 to 3 hold the trimmed jobid, the voucher type short name and the
                    ' party name, as in the parameter layout.
                    Fields(tmpValue) = Trim(myRecordset.Fields("jobid").Value)
                    tmpValue = tmpValue + 1
                    Fields(tmpValue) = AppGlobals.MasterData.Vchtype2ShortName(myRecordset.Fields("vchtype").Value)
                    tmpValue = tmpValue + 1
                    Fields(tmpValue) = myRecordset.Fields("Partyname").Value
                    tmpValue = tmpValue + 1

                    ' Here a NULL item name is checked, and it leaves slot 4 blank.
                    If Not IsDBNull(myRecordset.Fields("Itemname").Value) Then
                        Fields(tmpValue) = myRecordset.Fields("Itemname").Value
                    End If
                    tmpValue = tmpValue + 1
                    If ReportFilters(11) = "Y" Then
                        Fields(tmpValue) = ""
                        tmpValue = tmpValue + 1
                        Fields(tmpValue) = ""
                        tmpValue = tmpValue + 1
                        Fields(tmpValue) = ""
                        tmpValue = tmpValue + 1
                        Fields(tmpValue) = ""
                        tmpValue = tmpValue + 1
                        Fields(tmpValue) = ""
                        tmpValue = tmpValue + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        ' Filter 14 set to "Alternate" shows Altunit, the name for v5. Any other
                        ' value shows mainunit, the name for v4. The same test picks which set of
                        ' sums fills the quantity cells below.
                        If ReportFilters(14) <> "Alternate" Then
                            Fields(tmpValue) = myRecordset.Fields("mainunit").Value & ""

                        Else
                            Fields(tmpValue) = myRecordset.Fields("altunit").Value & ""

                        End If
                        tmpValue = tmpValue + 1
                    End If
                    'For Qty 
                    If ReportFilters(14) <> "Alternate" Then
                        If Not IsDBNull(myRecordset.Fields("mtotalqty").Value) Then
                            Fields(tmpValue) = FormatQty(myRecordset.Fields("mtotalqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpValue))) = 0 Then Throw_Total_Footer(tmpValue) = 0
                            Throw_Total_Footer(tmpValue) = FormatQty(CDbl(Throw_Total_Footer(tmpValue)) + CDbl(myRecordset.Fields("mtotalqty").Value), 2)
                        End If
                        tmpValue = tmpValue + 1
                        'For Clear Qty 
                        If Not IsDBNull(myRecordset.Fields("mclear_qty").Value) Then
                            ' A negative cleared sum is negated, so -30 shows as 30, and a
                            ' positive one shows unchanged. A NULL sum leaves clear_qty at the 0
                            ' set for this row, so the cell shows a formatted zero rather than a
                            ' blank.
                            If CDbl(myRecordset.Fields("mclear_qty").Value) < 0 Then
                                clear_qty = myRecordset.Fields("mclear_qty").Value * -1
                            Else
                                clear_qty = myRecordset.Fields("mclear_qty").Value
                            End If
                        End If
                        If Not IsDBNull(clear_qty) Then
                            Fields(tmpValue) = FormatQty(clear_qty, 2)
                        End If
                        tmpValue = tmpValue + 1
                        ' For Pending qty 
                        If Not IsDBNull(myRecordset.Fields("mpending_qty").Value) Then
                            ' The Pending cell and its footer use Mpending_qty, while the
                            ' keep-or-drop test above used the v3 pending_qty.
                            Fields(tmpValue) = FormatQty(myRecordset.Fields("mpending_qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpValue))) = 0 Then Throw_Total_Footer(tmpValue) = 0
                            Throw_Total_Footer(tmpValue) = FormatQty(CDbl(Throw_Total_Footer(tmpValue)) + CDbl(myRecordset.Fields("mpending_qty").Value), 2)
                        End If
                        tmpValue = tmpValue + 1
                    Else
                        'For Qty 
                        If Not IsDBNull(myRecordset.Fields("totalqty").Value) Then
                            ' Alternate mode shows the v3 sums. Qty and its footer are handled the
                            ' same way: the slot is set to 0 when blank, then re-read with CDbl
                            ' and increased on each row.
                            Fields(tmpValue) = FormatQty(myRecordset.Fields("totalqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpValue))) = 0 Then Throw_Total_Footer(tmpValue) = 0
                            Throw_Total_Footer(tmpValue) = FormatQty(CDbl(Throw_Total_Footer(tmpValue)) + CDbl(myRecordset.Fields("totalqty").Value), 2)
                        End If
                        tmpValue = tmpValue + 1
                        'For Clear Qty 

                        If Not IsDBNull(myRecordset.Fields("clear_qty").Value) Then
                            ' In alternate mode the cleared sum is shown with the sign it comes
                            ' back with. A NULL sum leaves the 0 set for this row.
                            clear_qty = myRecordset.Fields("clear_qty").Value
                        End If
                        If Not IsDBNull(clear_qty) Then
                            Fields(tmpValue) = FormatQty(clear_qty, 2)
                        End If
                        tmpValue = tmpValue + 1
                        ' For Pending qty 
                        If Not IsDBNull(myRecordset.Fields("pending_qty").Value) Then
                            ' The Pending cell and its footer use the same v3 pending_qty that
                            ' decided whether the row is kept.
                            Fields(tmpValue) = FormatQty(myRecordset.Fields("pending_qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpValue))) = 0 Then Throw_Total_Footer(tmpValue) = 0
                            Throw_Total_Footer(tmpValue) = FormatQty(CDbl(Throw_Total_Footer(tmpValue)) + CDbl(myRecordset.Fields("pending_qty").Value), 2)
                        End If
                        tmpValue = tmpValue + 1
                    End If

                    ' The tracking id fills the last slot when filter 10 is "Y", matching the
                    ' optional last header.
                    If ReportFilters(10) = "Y" Then
                        If Not IsDBNull(myRecordset.Fields("trackid").Value) Then
                            Fields(tmpValue) = myRecordset.Fields("trackid").Value
                        End If
                        tmpValue = tmpValue + 1
                    End If

                    ' The buffer goes to AddFieldsToList with the row's vchcode and srno before
                    ' the ListViewItem is built from it, in the same order as the parameter
                    ' layout.
                    Call AddFieldsToList(MastList, Fields, myRecordset.Fields("vchcode").Value, myRecordset.Fields("srno").Value, 1, 1, 0)

                    Dim oItem As New ListViewItem(Fields)
                    ' This Tag carries the same fields as the parameter layout's Tag except filter
                    ' 11. So after the jobid it holds filters 12 and 13 one position earlier than
                    ' a parameter-layout Tag does.
                    oItem.Tag = "job_work_statementfg2;" & myRecordset.Fields("Partyname").Value & ";" & myRecordset.Fields("Itemname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & myRecordset.Fields("jobid").Value & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"

                    MastList.Items.Add(oItem)
                End If
                myRecordset.MoveNext()
            Loop
        End If

' Cleanup shared by both layouts and by an abort. Each recordset is tested for Nothing first,
' because RS is never created on the fixed-layout path and the transaction recordset is never
' created when there is no config row.
ReportDone:
        If Not myRecordset Is Nothing AndAlso myRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then myRecordset.Close()
        If Not RS Is Nothing AndAlso RS.State = ADODB.ObjectStateEnum.adStateOpen Then RS.Close()
        ' Leaves reportAbort True on exit. Both row loops test it on every record, so whatever
        ' starts the next run must clear it first, or the loop stops before adding a row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden and DoEvents lets the change paint before control returns to the
        ' caller.
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

    End Sub


End Class
