' Builds a production-order statement in a ListView. Each VchItemRef row with vchtype 31, RecType
' 39 and Method 1 becomes one line showing indent, adjusted and pending quantities, optionally
' followed by one line per Method 2 adjustment. loadIndentwiseStatementReportPrdOrd reads its
' choices from positional ReportFilters entries and loads the parameter configuration into the
' shared udtPcfg field. It then adds columns and builds one SQL string, whose item-name column
' passes through QuoteColumnName. Cells are filled in the same order the columns were added, so a
' cell's tempStr index is also its Throw_Total_Footer index, where running column totals build up.
' The AppGlobals.reportAbort flag stops the loops, and the ByRef ReportReload flag decides whether
' a call builds or aborts.
Partial Public Class AdvInvRepModule

#Region "Indent-wise Statement Report Production Order"

    ''' <summary>
    ''' Every argument is ByRef, so changes to ReportReload and to the strings in Throw_Total_Footer
    ''' reach the caller. ReportFilters is read by position: 0 MC scope, 1 MC group name, 2 MC name,
    ''' 3 item scope, 4 item group name, 5 item or category name, 6 series name, 7 and 8 the date
    ''' range, 9 the master1 column shown as item name, 10 unit mode, 11 carried only into row tags,
    ''' 12 and 13 Y switches for parameter and adjustment columns. The footer labels are only handed
    ''' to setHeader.
    ''' </summary>
    Public Sub loadIndentwiseStatementReportPrdOrd(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                        ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                        ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                        ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                        ByRef SelectedMaster() As String, _
                                        ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows reached so far, starting at 1; it is the numerator of the progress-bar
        ' percentage.
        Dim templecnt As Long

        ' When the refresh box is ticked and ReportReload is already True, this call only raises
        ' the abort flag and hides the progress bar; otherwise it builds the report. The else
        ' branch sets ReportReload to True through the ByRef argument. So one call with the flag
        ' False builds the report, and a following call with the box still ticked takes the abort
        ' branch. VB's And evaluates both operands here, without short-circuiting.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' The abort flag is the same one the row loops test, so raising it here ends any loop
            ' that reads it afterwards.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages, including the repaint of the hidden progress
            ' bar, be handled before the method reaches its common ending.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marking the report as loaded in the caller's variable is what steers a later call
            ' into the abort branch while RefreshReport stays checked.
            ReportReload = True

            LableHading.Text = "Production Order Statement"
            ' Items and columns are cleared first so column indexes restart at 0, matching the
            ' rowcnt and j counters that index tempStr and Throw_Total_Footer below; leftover
            ' columns would shift every heading away from its cells.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' setHeader gets the header labels, footer labels and footer-total array before any
            ' total is added into Throw_Total_Footer further down.
            setHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ItemGrpCode starts at -1 and changes only for the ONE and GROUP item scopes. Any
            ' other scope leaves it at -1 through to the configuration load.
            Dim udtItGrp As MasterConfig.udtMasterItemGrp : Dim ItemGrpCode As Long = -1
            If ReportFilters.Item(3) = "ONE" Then
                ' For ONE, the code that ms.MasterName2Code gives for the item name in
                ' ReportFilters(5) with arguments 6 and 0 is passed on to
                ' ms.MasterCode2ParGrpCode, and that result becomes ItemGrpCode.
                ItemGrpCode = ms.MasterCode2ParGrpCode(ms.MasterName2Code(ReportFilters(5), 6, 0))
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                ' For GROUP, the code that ms.MasterName2Code gives for the group name in
                ' ReportFilters(4) with arguments 5 and 0 is used directly.
                ItemGrpCode = ms.MasterName2Code(ReportFilters(4), 5, 0)
            End If
            ' The group master is loaded even when ItemGrpCode is still -1; only its
            ' ParameterConfigType is used, and a value of 0 sends the code back to -1.
            udtItGrp = itemGrpConfig.LoadItemGrpMaster(ItemGrpCode)
            If udtItGrp.ParameterConfigType = 0 Then ItemGrpCode = -1
            ' This tests the item scope in ReportFilters(3). Whenever the item filter is ALL,
            ' SELECTED or CATEGORY, the -1 configuration is used, as no single item group
            ' applies.
            If ReportFilters(3) = "ALL" Or ReportFilters(3) = "SELECTED" Or ReportFilters(3) = "CATEGORY" Then
                ' This check comes after the group-master check, so for these three scopes it wins
                ' over whatever that check decided.
                ItemGrpCode = -1
            End If
            ' udtPcfg is a class field, not a local, so the configuration loaded here is also what
            ' the row loop reads later. Its SrNo decides how many parameter columns, 1 to 12, are
            ' shown. Any other SrNo gives no parameter columns, in the headings and in the rows
            ' alike, because every branch matches SrNo by exact value.
            udtPcfg = Configuration.LoadConfigParameter(ItemGrpCode)


            ' tmpHeading collects the parameter column names with a leading comma, for example
            ' ",Para1,Para2" when SrNo is 2. It is spliced into both SELECT lists and the GROUP
            ' BY, so each parameter value comes back per row. It stays empty when
            ' ReportFilters(12) is not Y, which drops those columns from the query entirely.
            Dim tmpHeading As String = ""

            ' These five fixed columns take indexes 0 to 4. Each parent row and each adjustment
            ' row fills or blanks exactly these five positions first.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Source MC", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Target MC", 100, HorizontalAlignment.Left)

            ' With parameters on, SrNo N adds columns P1 to PN at indexes 5 to 4+N, each captioned
            ' from the matching udtPcfg.ParaCaption field. Example: SrNo 3 adds columns 5, 6 and
            ' 7, and tmpHeading becomes ",Para1,Para2,Para3".
            If ReportFilters(12) = "Y" Then
                If udtPcfg.SrNo = 1 Then
                    ' The caption is wrapped as P1(caption), so two parameters with the same
                    ' caption still get distinct headings.
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1"
                ElseIf udtPcfg.SrNo = 2 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2"
                ElseIf udtPcfg.SrNo = 3 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3"
                ElseIf udtPcfg.SrNo = 4 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4"
                ElseIf udtPcfg.SrNo = 5 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5"
                ElseIf udtPcfg.SrNo = 6 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6"
                ElseIf udtPcfg.SrNo = 7 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7"
                ElseIf udtPcfg.SrNo = 8 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & udtPcfg.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7,para8"
                ElseIf udtPcfg.SrNo = 9 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & udtPcfg.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & udtPcfg.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7,para8,para9"
                ElseIf udtPcfg.SrNo = 10 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & udtPcfg.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & udtPcfg.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & udtPcfg.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7,para8,para9,para10"
                ElseIf udtPcfg.SrNo = 11 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & udtPcfg.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & udtPcfg.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & udtPcfg.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & udtPcfg.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7,para8,para9,para10,para11"
                ElseIf udtPcfg.SrNo = 12 Then
                    MastList.Columns.Add("P1(" & udtPcfg.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & udtPcfg.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & udtPcfg.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & udtPcfg.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & udtPcfg.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P6(" & udtPcfg.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P7(" & udtPcfg.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P8(" & udtPcfg.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P9(" & udtPcfg.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P10(" & udtPcfg.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P11(" & udtPcfg.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P12(" & udtPcfg.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
                    tmpHeading = ",Para1,Para2,Para3,Para4,Para5,para6,para7,para8,para9,para10,para11,para12"
                End If
            End If

            ' Unit mode All adds three groups of four columns (unit name, indent, adjust, pending)
            ' for the main, alternate and sub units, regardless of inventory settings. Example:
            ' with parameters off, All puts main at 5 to 8, alternate at 9 to 12 and sub at 13 to
            ' 16.
            If ReportFilters(10) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(10) = "Both" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
                If InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
                End If
                If InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Every other unit mode, such as Main, Alternate or Sub, gets a single four-column
                ' group headed simply Unit; the row code decides which unit's values go into it.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If

            ' Adjustment detail adds five trailing columns after the unit columns. A parent row
            ' never writes into them, and each adjustment line from the nested query fills them at
            ' the same positions.
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            End If


            ' Shows the unit mode exactly as chosen, for example "Unit : Both".
            Lbl_Header2.Text = "Unit : " & ReportFilters(10) & ""

            ' The company date type decides how the range is shown: as the season codes
            ' GetSeasonCode returns, or as day-month-year text in dd-MM-yyyy form. CDate throws if
            ' either filter is not a readable date.
            If AppGlobals.Comp_CompanyDateType = SeasonDate Then
                Lbl_Header3.Text = "From : " & GetSeasonCode(CDate(ReportFilters(7))) & " To : " & GetSeasonCode(CDate(ReportFilters(8)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If

            ' Item scope text. SELECTED has no branch, so this method leaves Lbl_Header4 as it
            ' found it for that scope.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(5)
            End If
            ' MC scope text. ALL and GROUP have their own wording; every other value, including
            ' ONE and SELECTED, prints the single name held in ReportFilters(2).
            If ReportFilters(0) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(1)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(2)
            End If

            ' tempStr is the row buffer, with 41 slots (0 to 40), reused for every line. The
            ' widest layout is 5 fixed + 12 parameter + 12 unit + 5 adjustment = 34 cells, so
            ' every layout here fits. The whole array is handed to each ListViewItem, so slots
            ' past the last column travel along as sub-items without a column.
            Dim tempStr(40) As String
            ' These hold one adjustment line's values and are reset at the start of each
            ' adjustment row, before any field is read.
            Dim tmpAdjBy As String = ""
            Dim tempqty1 As Double = 0.0
            Dim tempqty2 As Double = 0.0
            Dim tmp_Narration As String = ""
            Dim tempVchNo As String = ""
            Dim tmpadjSeriesname As String = ""

            ' Details view, grid lines and full-row selection are set after the columns exist.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called with this report's key after the last column is added, so it sees the final
            ' column set.
            gettotalColumnSpace("IndentwiseStatementReportPrdOrd", MastList)

            ' The statement has two layers. An inner query over VchItemRef rows, aliased v,
            ' computes per-row quantity totals, and an outer query adds display names and sums
            ' those totals per voucher line.
            Dim rsItem As New ADODB.Recordset
            Dim sqlStr As String = ""
            ' The outer select names refcode and itemcode because the loop needs itemcode for the
            ' tag and refcode for the adjustment query.
            sqlStr = sqlStr & "select vchcode,dated,vchno,vchtype,partycode,refcode,itemcode " & tmpHeading & ""

            ' ReportFilters(9) names the master1 column used as the item's display name.
            ' QuoteColumnName brackets it, so a name containing spaces, such as "Print Name",
            ' still forms a valid identifier, [Print Name].
            sqlStr = sqlStr & ",(select " & QuoteColumnName(CStr(ReportFilters(9))) & " from master1 where code=v.itemcode) as ItemName"
            ' mcname1 is looked up from the row's mccode and MCName from partycode; the loop shows
            ' them as Source MC and Target MC. ADO field lookup ignores case, so MCName1 later
            ' finds mcname1.
            sqlStr = sqlStr & ",(select name from master1 where code=v.mccode) as mcname1"
            sqlStr = sqlStr & ",(select name from master1 where code=v.partycode) as MCName"
            ' Unit names take two hops: the item's master1 row holds unit codes in v1, v4 and v8,
            ' and each code is looked up again in master1 for its name, giving MUnitName,
            ' AUnitName and SUnitName.
            sqlStr = sqlStr & ",(select m.name from master1 as m where m.code=(select v1 from master1 where code=v.itemcode)) as MUnitName"
            sqlStr = sqlStr & ",(select m.name from master1 as m where m.code=(select v4 from master1 where code=v.itemcode)) as AUnitName"
            sqlStr = sqlStr & ",(select m.name from master1 as m where m.code=(select v8 from master1 where code=v.itemcode)) as SUnitName"

            ' The outer sums add the inner per-row totals within each GROUP BY group. The 1 suffix
            ' keeps these aggregate names distinct from the inner columns they sum.
            sqlStr = sqlStr & ",sum(MActQty) as MActQty1,sum(MAdjQty) as MAdjQty1,sum(MPenQty) as MPenQty1 "
            sqlStr = sqlStr & ",sum(AActQty) as AActQty1,sum(AAdjQty) as AAdjQty1,sum(APenQty) as APenQty1 "
            sqlStr = sqlStr & ",sum(SActQty) as SActQty1,sum(SAdjQty) as SAdjQty1,sum(SPenQty) as SPenQty1 "

            ' The inner select repeats the voucher fields and the same tmpHeading list, because
            ' the outer query can only select and group what the inner one exposes.
            sqlStr = sqlStr & " from (select vchcode,dated,vchno,vchtype,partycode,itemcode,mccode,refcode " & tmpHeading & ""
            ' Each quantity is a correlated subquery over every VchItemRef row that shares this
            ' row's RefCode. Method 1 rows give the indent (Act) quantity, Method 2 rows the
            ' adjustment, and Methods 1 and 2 together the pending quantity. Example: if the
            ' Method 1 rows of a RefCode sum to 100 and its Method 2 rows to -30, MActQty is 100,
            ' MAdjQty -30 and MPenQty 70.
            sqlStr = sqlStr & " ,(select sum(MainQty) from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1)) as MActQty"
            sqlStr = sqlStr & " ,(select sum(MainQty) from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (2)) as MAdjQty"
            sqlStr = sqlStr & " ,(select sum(MainQty) from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1,2)) as MPenQty"

            ' The same three totals over AltQty feed the alternate-unit columns; a RefCode with no
            ' matching rows yields null, which the loop shows as a blank cell.
            sqlStr = sqlStr & " ,(select sum(AltQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1)) as AActQty"
            sqlStr = sqlStr & " ,(select sum(AltQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (2)) as AAdjQty"
            sqlStr = sqlStr & " ,(select sum(AltQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1,2)) as APenQty"

            ' The same three totals again over SubQty feed the sub-unit columns, with the same
            ' null behaviour.
            sqlStr = sqlStr & " ,(select sum(SubQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1)) as SActQty"
            sqlStr = sqlStr & " ,(select sum(SubQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (2)) as SAdjQty"
            sqlStr = sqlStr & " ,(select sum(SubQty)  from VchItemRef as vir where vir.RefCode = VchItemRef.RefCode and vir.Method in (1,2)) as SPenQty"
            sqlStr = sqlStr & " from VchItemRef "
            ' Only rows with vchtype 31, RecType 39 and Method 1 start a report line. Method 2
            ' rows appear only through the correlated totals above and the adjustment query
            ' further down.
            sqlStr = sqlStr & "  where vchtype = 31 And RecType = 39 and method=1  "

            ' A named series keeps only vouchers whose tran1 SeriesCode equals the value
            ' ms.MasterSeriesName2Code gives for that name and 31. The exact text "--All Series--"
            ' skips this filter.
            If ReportFilters(6) <> "--All Series--" Then
                sqlStr = sqlStr & " and vchcode in ( select vchcode from tran1 where SeriesCode = " & ms.MasterSeriesName2Code(ReportFilters(6), 31) & ")"
            End If

            ' Both ends of the range are inclusive. Each bound is the literal LTDate returns for
            ' the CDate-parsed filter text, spliced straight into the SQL.
            sqlStr = sqlStr & "  and dated>=" & LTDate(CDate(ReportFilters(7)), 0, False) & "  and dated<=" & LTDate(CDate(ReportFilters(8)), 0, False) & ""
            ' ALL adds no item condition, so every item within the other filters is reported.
            If ReportFilters(3) = "ALL" Then
                sqlStr = sqlStr & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' GROUP keeps items whose parentgrp is in the list from GetItemGroupCodes, with -1
                ' appended directly after it. The helper's text must therefore end in a comma, or
                ' be empty, for the IN list to parse.
                sqlStr = sqlStr & " and  itemcode in (select code from master1 where parentgrp in (" & GetItemGroupCodes(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                ' ONE matches the single code that ms.MasterName2Code gives for the item name with
                ' arguments 6 and 0.
                sqlStr = sqlStr & " and itemcode = " & ms.MasterName2Code(ReportFilters(5), 6, 0) & ""
            End If

            ' SELECTED splices AppGlobals.TempSelectedItem into an IN list as-is, so that global
            ' must already hold comma-separated item codes when this runs.
            If ReportFilters(3) = "SELECTED" Then
                sqlStr = sqlStr & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            End If

            ' CATEGORY keeps items linked in mastercategory to the code that ms.MasterName2Code
            ' gives for ReportFilters(5) with arguments 121 and 0.
            If ReportFilters(3) = "CATEGORY" Then
                sqlStr = sqlStr & " and itemcode in(select mastercode from mastercategory where catecode in (" & ms.MasterName2Code(ReportFilters(5), 121, 0) & "))"
            End If

            ' MC filters apply to partycode, the column shown as Target MC, not to mccode.
            If ReportFilters(0) = "ALL" Then
                sqlStr = sqlStr & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP keeps master1 rows with mastertype 11 under the groups listed by
                ' GetMcGroupCodes, closed with -1 in the same way as the item group list.
                sqlStr = sqlStr & " and partycode in (select code from master1 where mastertype=11 and parentgrp in (" & GetMcGroupCodes(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' ONE matches the single code that ms.MasterName2Code gives for ReportFilters(2)
                ' with arguments 11 and 0.
                sqlStr = sqlStr & " and partycode = " & ms.MasterName2Code(ReportFilters(2), 11, 0) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC must hold a comma-separated code list, as it is
                ' spliced in unchanged.
                sqlStr = sqlStr & " and partycode in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' Closes the derived table, which the outer select reads as v.
            sqlStr = sqlStr & " ) as v"
            ' The GROUP BY lists every non-aggregate column of the outer select, including the
            ' tmpHeading parameters. Because mccode and refcode are included, lines that differ in
            ' either stay separate.
            sqlStr = sqlStr & " group by vchcode,dated,vchno,vchtype,partycode,mccode,refcode,itemcode " & tmpHeading & ""
            ' Ordering by date, then voucher number, then vchcode keeps all lines of one voucher
            ' adjacent. The tempvchCode check in the loop depends on that to print the date and
            ' number only once per voucher.
            sqlStr = sqlStr & " order by dated,vchno,vchcode"


            ' rec holds 1 when passed to RunSqlQueryReturn, and it is set back to 1 before the
            ' second query.
            Dim rec As Integer = 1
            rsItem = QueryExecutor.RunSqlQueryReturn(sqlStr, rec)

            templecnt = 1
            ' -999 is a starting value that a real vchcode is not expected to equal, so the first
            ' row is treated as a new voucher.
            Dim tempvchCode As Long = -999
            ' An empty result skips the loop entirely, leaving only the headings and header
            ' labels.
            While rsItem.EOF = False

                ' The abort flag is checked once per parent row and again inside the adjustment
                ' loop. A raised flag stops the report after the current line, and lines already
                ' added stay in the list.
                If AppGlobals.reportAbort Then
                    Exit While
                End If

                ' Progress is rows reached divided by RecordCount, times 100. With 3 rows the
                ' values are 33.3, 66.7 and 100, which the Integer Value property receives as 33,
                ' 67 and 100. templecnt starts at 1, so the first row already shows a share.
                PrgressBar.Value = (templecnt / rsItem.RecordCount) * 100
                templecnt = templecnt + 1

                Dim i As Integer
                ' Clearing slots 0 to 39 keeps values from the previous line or its adjustments
                ' out of this one; slot 40 is never written by this method.
                For i = 0 To 39
                    tempStr(i) = ""
                Next
                Dim tempMainQty As Double = 0
                tempMainQty = 0
                If IsDBNull(rsItem.Fields("MPenQty1").Value) = False Then tempMainQty = ToReal(rsItem.Fields("MPenQty1").Value, InventorySettings.QtyDecimal)

                Dim rowcnt As Integer = 0
                ' para1 to Para12 keep the raw parameter codes for the row tag, while tempStr gets
                ' their display names. VB names ignore case, so para5 and Para5 are the same
                ' variable.
                Dim para1 As String = ""
                Dim Para2 As String = ""
                Dim para3 As String = ""
                Dim Para4 As String = ""
                Dim Para5 As String = ""
                Dim Para6 As String = ""
                Dim Para7 As String = ""
                Dim Para8 As String = ""
                Dim Para9 As String = ""
                Dim Para10 As String = ""
                Dim Para11 As String = ""
                Dim Para12 As String = ""


                ' A new vchcode prints its date and voucher number; later lines of the same
                ' voucher get two blank cells instead, so the voucher reads as one block. Example:
                ' vchcodes 7, 7, 9 show date and number on the first and third lines only.
                If rsItem.Fields("vchcode").Value <> tempvchCode Then
                    If IsDBNull(rsItem.Fields("dated").Value) = False Then
                        ' Season dating shows the season code from GetSeasonCode; otherwise the
                        ' date is formatted dd-MM-yyyy, matching the range shown in Lbl_Header3.
                        If AppGlobals.Comp_CompanyDateType = SeasonDate Then
                            tempStr(rowcnt) = GetSeasonCode(CDate(rsItem.Fields("dated").Value))
                        Else
                            tempStr(rowcnt) = Format(rsItem.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        rowcnt = rowcnt + 1
                    End If
                    ' From the voucher number on, rowcnt is advanced outside the IsDBNull test, so
                    ' a null field leaves a blank cell rather than shifting later columns.
                    If IsDBNull(rsItem.Fields("vchno").Value) = False Then tempStr(rowcnt) = Trim(rsItem.Fields("vchno").Value)
                    rowcnt = rowcnt + 1
                Else
                    tempStr(rowcnt) = ""
                    rowcnt = rowcnt + 1
                    tempStr(rowcnt) = ""
                    rowcnt = rowcnt + 1
                End If
                ' Updated on every row after the check, so the comparison above is always made
                ' against the previous line's voucher.
                tempvchCode = rsItem.Fields("vchcode").Value

                'item Name
                If IsDBNull(rsItem.Fields("ItemName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("ItemName").Value
                ' The item cell shows the master1 column chosen by ReportFilters(9), fetched as
                ' ItemName.
                rowcnt = rowcnt + 1

                'Source MC
                If IsDBNull(rsItem.Fields("MCName1").Value) = False Then tempStr(rowcnt) = rsItem.Fields("MCName1").Value
                ' Source MC is the name found for the row's mccode.
                rowcnt = rowcnt + 1

                'Target MC
                If IsDBNull(rsItem.Fields("MCName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("MCName").Value
                ' Target MC is the name found for partycode, the same column the MC filter tests.
                rowcnt = rowcnt + 1


                ' Parameter cells follow the same SrNo count as the heading block. Each cell shows
                ' ms.MasterParameterCode2Name of the stored code, while the raw code is kept in
                ' para1 to ParaN. A null parameter gives a blank cell and leaves its variable
                ' empty.
                If ReportFilters(12) = "Y" Then
                    If udtPcfg.SrNo = 1 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                    ElseIf udtPcfg.SrNo = 2 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                    ElseIf udtPcfg.SrNo = 3 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                    ElseIf udtPcfg.SrNo = 4 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                    ElseIf udtPcfg.SrNo = 5 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                    ElseIf udtPcfg.SrNo = 6 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                    ElseIf udtPcfg.SrNo = 7 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                    ElseIf udtPcfg.SrNo = 8 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para8").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then Para8 = rsItem.Fields("para8").Value
                    ElseIf udtPcfg.SrNo = 9 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para8").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para9").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then Para8 = rsItem.Fields("para8").Value
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then Para9 = rsItem.Fields("para9").Value
                    ElseIf udtPcfg.SrNo = 10 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para8").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para9").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para10").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then Para8 = rsItem.Fields("para8").Value
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then Para9 = rsItem.Fields("para9").Value
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then Para10 = rsItem.Fields("para10").Value
                    ElseIf udtPcfg.SrNo = 11 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para8").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para9").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para10").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para11").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para11").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then Para8 = rsItem.Fields("para8").Value
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then Para9 = rsItem.Fields("para9").Value
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then Para10 = rsItem.Fields("para10").Value
                        If IsDBNull(rsItem.Fields("para11").Value) = False Then Para11 = rsItem.Fields("para11").Value
                    ElseIf udtPcfg.SrNo = 12 Then
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para1").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para2").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para3").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para4").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para5").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para6").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para7").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para8").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para9").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para10").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para11").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para11").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para12").Value) = False Then tempStr(rowcnt) = ms.MasterParameterCode2Name(rsItem.Fields("para12").Value)
                        rowcnt = rowcnt + 1
                        If IsDBNull(rsItem.Fields("para1").Value) = False Then para1 = rsItem.Fields("para1").Value
                        If IsDBNull(rsItem.Fields("para2").Value) = False Then Para2 = rsItem.Fields("para2").Value
                        If IsDBNull(rsItem.Fields("para3").Value) = False Then para3 = rsItem.Fields("para3").Value
                        If IsDBNull(rsItem.Fields("para4").Value) = False Then Para4 = rsItem.Fields("para4").Value
                        If IsDBNull(rsItem.Fields("para5").Value) = False Then Para5 = rsItem.Fields("para5").Value
                        If IsDBNull(rsItem.Fields("para6").Value) = False Then para6 = rsItem.Fields("para6").Value
                        If IsDBNull(rsItem.Fields("para7").Value) = False Then para7 = rsItem.Fields("para7").Value
                        If IsDBNull(rsItem.Fields("para8").Value) = False Then Para8 = rsItem.Fields("para8").Value
                        If IsDBNull(rsItem.Fields("para9").Value) = False Then Para9 = rsItem.Fields("para9").Value
                        If IsDBNull(rsItem.Fields("para10").Value) = False Then Para10 = rsItem.Fields("para10").Value
                        If IsDBNull(rsItem.Fields("para11").Value) = False Then Para11 = rsItem.Fields("para11").Value
                        If IsDBNull(rsItem.Fields("para12").Value) = False Then Para12 = rsItem.Fields("para12").Value
                    End If
                End If


                ' Unit mode All fills the same twelve cells as its headings: for main, alternate
                ' and sub in turn, the unit name, then indent, adjustment and pending quantities.
                If ReportFilters(10) = "All" Then

                    'MainUnit
                    If IsDBNull(rsItem.Fields("MUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("MUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MActQty1").Value) = False Then
                        ' Main-unit cells are formatted by ToReal with
                        ' InventorySettings.QtyDecimal; the alternate and sub blocks use
                        ' AltQtyDecimal and SubUnitDecimal.
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MActQty1").Value, InventorySettings.QtyDecimal)
                        ' Throw_Total_Footer is indexed by the same column number as the cell. A
                        ' blank entry is first set to 0 so CDbl can read it; then the raw value is
                        ' added and the running total rounded to 2 places by RoundOff. Rounding is
                        ' applied on every addition rather than once at the end.
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MAdjQty1").Value) = False Then
                        ' The adjustment sum is negated both for display and for the total, so a
                        ' stored -30 shows as 30 and adds 30 to the footer.
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MAdjQty1").Value * (-1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1
                    ' Pending comes straight from the query (Methods 1 and 2 summed); it is not
                    ' recomputed from the two cells to its left.
                    If IsDBNull(rsItem.Fields("MPenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MPenQty1").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MPenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1
                    'Alt Unit
                    If IsDBNull(rsItem.Fields("AUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("AUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("AActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("AActQty1").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("AAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("AAdjQty1").Value * (-1), InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("APenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("APenQty1").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("APenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1


                    'Sub Unit
                    If IsDBNull(rsItem.Fields("SUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("SUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SActQty1").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SAdjQty1").Value * (-1), InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SPenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SPenQty1").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SPenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                ElseIf ReportFilters(10) = "Both" Then

                    'Main Unit
                    If IsDBNull(rsItem.Fields("MUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("MUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MActQty1").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MAdjQty1").Value * (-1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1


                    If IsDBNull(rsItem.Fields("MPenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MPenQty1").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MPenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    'Alt Unit
                    If InventorySettings.AltUnit = True Then
                        If IsDBNull(rsItem.Fields("AUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("AUnitName").Value
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("AActQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("AActQty1").Value, InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AActQty1").Value), 2)
                        End If
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("AAdjQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("AAdjQty1").Value * (-1), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AAdjQty1").Value * (-1)), 2)
                        End If
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("APenQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("APenQty1").Value, InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("APenQty1").Value), 2)
                        End If
                        rowcnt = rowcnt + 1
                    End If

                    'Sub Unit
                    If InventorySettings.SubUnit = True Then
                        If IsDBNull(rsItem.Fields("SUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("SUnitName").Value
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("SActQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("SActQty1").Value, InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SActQty1").Value), 2)
                        End If
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("SAdjQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("SAdjQty1").Value * (-1), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SAdjQty1").Value * (-1)), 2)
                        End If
                        rowcnt = rowcnt + 1

                        If IsDBNull(rsItem.Fields("SPenQty1").Value) = False Then
                            tempStr(rowcnt) = ToReal(rsItem.Fields("SPenQty1").Value, InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                            Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SPenQty1").Value), 2)
                        End If
                        rowcnt = rowcnt + 1
                    End If

                ElseIf ReportFilters(10) = "Main" Then

                    'Main Unit
                    If IsDBNull(rsItem.Fields("MUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("MUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MActQty1").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MAdjQty1").Value * (-1), InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("MPenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("MPenQty1").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("MPenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                ElseIf ReportFilters(10) = "Alternate" Then

                    'Alt Unit
                    If IsDBNull(rsItem.Fields("AUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("AUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("AActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("AActQty1").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("AAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("AAdjQty1").Value * (-1), InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("AAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("APenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("APenQty1").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("APenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                ElseIf ReportFilters(10) = "Sub" Then

                    'Sub Unit
                    If IsDBNull(rsItem.Fields("SUnitName").Value) = False Then tempStr(rowcnt) = rsItem.Fields("SUnitName").Value
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SActQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SActQty1").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SActQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SAdjQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SAdjQty1").Value * (-1), InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SAdjQty1").Value * (-1)), 2)
                    End If
                    rowcnt = rowcnt + 1

                    If IsDBNull(rsItem.Fields("SPenQty1").Value) = False Then
                        tempStr(rowcnt) = ToReal(rsItem.Fields("SPenQty1").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(rowcnt))) = 0 Then Throw_Total_Footer(rowcnt) = 0
                        Throw_Total_Footer(rowcnt) = RoundOff(CDbl(Throw_Total_Footer(rowcnt)) + CDbl(rsItem.Fields("SPenQty1").Value), 2)
                    End If
                    rowcnt = rowcnt + 1

                End If

                ' The item takes every slot of tempStr, in column order, as its text and
                ' sub-items.
                Dim litem As New ListViewItem(tempStr)
                ' The tag is a semicolon-separated record: a fixed key, the target MC name,
                ' ms.MasterCode2Name of itemcode, vchcode, filters 7 to 12, then para1 to para5
                ' and a trailing semicolon. A null MCName turns into empty text during
                ' concatenation.
                litem.Tag = "IndentwiseStatementReportPrdOrdParadet;" & "" & rsItem.Fields("MCName").Value & ";" & ms.MasterCode2Name(rsItem.Fields("itemcode").Value) & ";" & rsItem.Fields("vchcode").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & para1 & ";" & Para2 & ";" & para3 & ";" & Para4 & ";" & para5 & ";"
                MastList.Items.Add(litem)


                ' With adjustment detail on, a second query runs for each parent line and lists
                ' that line's Method 2 entries beneath it.
                If ReportFilters(13) = "Y" Then
                    Dim sqlStr2 As String = ""
                    ' Per adjusting voucher and narration, recqty sums MainQty and recamt sums
                    ' amount over VchItemRef rows with this line's refcode, Method 2 and rectype
                    ' 39. The refcode value is inserted into the SQL text directly.
                    sqlStr2 = sqlStr2 & "    select adjvchcode,adjvchtype,adjvchno,adjdated,Narration,"
                    sqlStr2 = sqlStr2 & "  (select seriescode from tran1 as t where t.vchcode=v.adjvchcode) as adjseries," & _
                                        "   sum(recamount) as recamt ,Sum(recqty1) as recqty   "
                    sqlStr2 = sqlStr2 & "  from( select V2.vchtype as adjvchtype,V2.vchcode as adjvchcode,V2.vchno as adjvchno," & _
                                        "V2.dated as adjdated,V2.amount as recamount,Narration,"
                    sqlStr2 = sqlStr2 & "   V2.MainQty as recqty1 " & _
                                        "  from vchitemref as V2 where V2.RefCode=" & rsItem.Fields("refcode").Value & " and " & _
                                        "  V2.Method=2 and V2.rectype in (39) ) as v  "
                    ' Rows of one adjusting voucher with different narrations stay separate lines,
                    ' because Narration is part of the grouping.
                    sqlStr2 = sqlStr2 & "   Group BY adjvchcode,adjvchtype,adjvchno,adjdated,Narration"
                    Dim rsItem2 As New ADODB.Recordset
                    ' rec is set back to 1 before it is passed to RunSqlQueryReturn again.
                    rec = 1
                    rsItem2 = QueryExecutor.RunSqlQueryReturn(sqlStr2, rec)
                    ' Runs once per adjustment group; an empty result adds nothing under the
                    ' parent line.
                    While rsItem2.EOF = False
                        If AppGlobals.reportAbort Then
                            Exit While
                        End If
                        ' Only slots 0 to 17 are cleared here. The positional blanking below
                        ' rewrites every cell before the adjustment columns, and the five
                        ' adjustment cells are overwritten on each pass, so no parent value shows
                        ' on an adjustment line.
                        tempStr(0) = "" : tempStr(1) = "" : tempStr(2) = "" : tempStr(3) = "" : tempStr(4) = ""
                        tempStr(5) = "" : tempStr(6) = "" : tempStr(7) = "" : tempStr(8) = "" : tempStr(9) = ""
                        tempStr(10) = "" : tempStr(11) = "" : tempStr(12) = "" : tempStr(13) = "" : tempStr(14) = ""
                        tempStr(15) = "" : tempStr(16) = "" : tempStr(17) = ""

                        Dim j As Integer = 0  'cnt
                        tempVchNo = "" : tmpadjSeriesname = "" : tempqty1 = 0.0 : tempqty2 = 0.0 : tmp_Narration = ""

                        If IsDBNull(rsItem2.Fields("adjvchno").Value) = False Then tempVchNo = Trim(rsItem2.Fields("adjvchno").Value)
                        ' tmpAdjBy joins the adjusting voucher number and the text
                        ' ms.Vchtype2ShortName returns for adjvchtype with a slash. When either
                        ' value is null its side is left empty, for example "45/" when the type is
                        ' null.
                        If IsDBNull(rsItem2.Fields("adjvchtype").Value) = False Then tmpadjSeriesname = ms.Vchtype2ShortName(rsItem2.Fields("adjvchtype").Value)
                        tmpAdjBy = tempVchNo & "/" & tmpadjSeriesname
                        ' Quantity and amount are negated like the parent's adjustment column, so
                        ' a stored -30 shows as 30.
                        If IsDBNull(rsItem2.Fields("recqty").Value) = False Then tempqty1 = rsItem2.Fields("recqty").Value * (-1)
                        If IsDBNull(rsItem2.Fields("recamt").Value) = False Then tempqty2 = rsItem2.Fields("recamt").Value * (-1)
                        If IsDBNull(rsItem2.Fields("Narration").Value) = False Then tmp_Narration = rsItem2.Fields("Narration").Value

                        ' j walks the same column layout as the parent row, blanking each cell, so
                        ' the adjustment values land in the five trailing columns. Example:
                        ' parameters off and unit mode Main leave j at 5 + 4 = 9, so the date goes
                        ' to 9, Adj. By to 10, quantity 11, amount 12 and narration 13.
                        tempStr(j) = "" : j = j + 1   'Date
                        tempStr(j) = "" : j = j + 1  'Vch No
                        tempStr(j) = "" : j = j + 1  'Item Name
                        tempStr(j) = "" : j = j + 1  'Source MC
                        tempStr(j) = "" : j = j + 1  'Target MC

                        ' SrNo 1 to 5 are written out and 6 to 12 use a loop; both blank exactly
                        ' SrNo cells, and any other SrNo blanks none, as in the headings.
                        If ReportFilters(12) = "Y" Then
                            If udtPcfg.SrNo = 1 Then
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                            ElseIf udtPcfg.SrNo = 2 Then
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                            ElseIf udtPcfg.SrNo = 3 Then
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                            ElseIf udtPcfg.SrNo = 4 Then
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                            ElseIf udtPcfg.SrNo = 5 Then
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                                tempStr(j) = "" : j = j + 1 'Pet Paramter
                            ElseIf udtPcfg.SrNo > 5 And udtPcfg.SrNo <= 12 Then
                                For k As Integer = 1 To udtPcfg.SrNo
                                    tempStr(j) = "" : j = j + 1 'Pet Paramter
                                Next
                            End If
                        End If

                        ' Unit blanks mirror the headings: twelve for All, four plus four per
                        ' enabled extra unit for Both, and four for Main, Alternate or Sub.
                        If ReportFilters(10) = "All" Then
                            tempStr(j) = "" : j = j + 1  'Main Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3
                            tempStr(j) = "" : j = j + 1  'Alt Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3
                            tempStr(j) = "" : j = j + 1  'Sub Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3
                        ElseIf ReportFilters(10) = "Both" Then

                            tempStr(j) = "" : j = j + 1  'Main Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3

                            ' Reads the same InventorySettings flag as the headings and parent
                            ' rows, keeping the adjustment cells in step with them.
                            If InventorySettings.AltUnit = True Then
                                tempStr(j) = "" : j = j + 1  'Alt Unit
                                tempStr(j) = "" : j = j + 1  'Qty. 1
                                tempStr(j) = "" : j = j + 1  'Qty. 2
                                tempStr(j) = "" : j = j + 1  'Qty. 3
                            End If

                            If InventorySettings.SubUnit = True Then

                                tempStr(j) = "" : j = j + 1  'Sub Unit
                                tempStr(j) = "" : j = j + 1  'Qty. 1
                                tempStr(j) = "" : j = j + 1  'Qty. 2
                                tempStr(j) = "" : j = j + 1  'Qty. 3
                            End If
                        ElseIf ReportFilters(10) = "Main" Then
                            tempStr(j) = "" : j = j + 1  'Main Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3

                        ElseIf ReportFilters(10) = "Alternate" Then

                            tempStr(j) = "" : j = j + 1  'Alt Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3

                        ElseIf ReportFilters(10) = "Sub" Then
                            tempStr(j) = "" : j = j + 1  'Sub Unit
                            tempStr(j) = "" : j = j + 1  'Qty. 1
                            tempStr(j) = "" : j = j + 1  'Qty. 2
                            tempStr(j) = "" : j = j + 1  'Qty. 3

                        End If

                        ' The adjustment date is formatted with Format as dd-MM-yyyy, independent
                        ' of the company date type.
                        tempStr(j) = Format(rsItem2.Fields("adjdated").Value, "dd-MM-yyyy") : j = j + 1    'Dated
                        tempStr(j) = tmpAdjBy : j = j + 1
                        ' The quantity cell shows the value rounded to 2 places, and the same
                        ' value is added to that column's footer total, starting from 0 when the
                        ' entry is blank.
                        tempStr(j) = RoundOff(tempqty1, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundOff(CDbl(Throw_Total_Footer(j)) + tempqty1, 2) : j = j + 1
                        ' The amount gets the same treatment in the next column. Date, Adj. By and
                        ' the narration column get no total.
                        tempStr(j) = RoundOff(tempqty2, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundOff(CDbl(Throw_Total_Footer(j)) + tempqty2, 2) : j = j + 1
                        ' Narration goes into the Remarks column, the last of the five.
                        tempStr(j) = tmp_Narration : j = j + 1

                        ' A fresh ListViewItem is built from the current tempStr, so refilling the
                        ' buffer for the next line leaves items already added as they are.
                        litem = New ListViewItem(tempStr)
                        ' Adjustment lines carry the same tag as their parent line, so any row of
                        ' a voucher line yields the parent's MC, item, voucher and parameter data.
                        litem.Tag = "IndentwiseStatementReportPrdOrdParadet;" & "" & rsItem.Fields("MCName").Value & ";" & ms.MasterCode2Name(rsItem.Fields("itemcode").Value) & ";" & rsItem.Fields("vchcode").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & para1 & ";" & Para2 & ";" & para3 & ";" & Para4 & ";" & para5 & ";"
                        MastList.Items.Add(litem)

                        ' MoveNext comes before the EOF test; an abort leaves the loop through
                        ' Exit While without advancing.
                        rsItem2.MoveNext()
                    End While
                    ' Each adjustment recordset is closed before the next parent row, whether its
                    ' loop reached EOF or was aborted, so at most one is open at a time.
                    rsItem2.Close()
                End If
                ' The parent cursor advances only after the line and all its adjustment lines have
                ' been added.
                rsItem.MoveNext()
            End While
            ' Closed after the loop, whether it ended at EOF or through the abort flag.
            rsItem.Close()
        End If
        ' Both branches end here: the abort flag is left raised, the progress bar is hidden and
        ' pending messages are processed.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for use as a SQL identifier, trimming surrounding
    ''' spaces and doubling any ] inside. For example, "a]b" becomes [a]]b] and " Name " becomes
    ''' [Name].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & Replace(Trim(columnName), "]", "]]") & "]"
    End Function

#End Region

End Class
