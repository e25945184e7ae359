' Builds a party-wise quarterly sales grid in a ListView from voucher data read through ADODB,
' along with running per-column totals for the footer. The Sub first lays out the columns from the
' report filters and writes the filter captions into the header labels. It then assembles one SQL
' string whose rows are single vouchers of types 9 and 3, ordered by party code. Walking those
' rows, it adds each voucher's amount and quantity into one of four quarters counted from the
' company's books-start month, and it emits one ListView row per party when the party code
' changes, plus a last one after the loop. It shares AppGlobals.reportAbort and
' AppGlobals.tmpentercnt with its caller and uses the ByRef ReportReload flag to skip a rebuild
' while the refresh box is checked.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class SaleAnalysRepModule
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
    ''' <summary>
    ''' Fills MastList and the header labels in place, and accumulates column totals as strings in
    ''' Throw_Total_Footer, indexed the same way as the ListView columns and ReportArray cells.
    ''' ReportFilters is read by position: 0 to 2 the account filter, 3 to 5 the item caption, 6 to
    ''' 8 the MC filter, 9 the master1 column expression shown as party name, 10 the quantity unit,
    ''' 11 the tax-ID column switch (Y/N) and 12 the quantity columns switch (Y/N).
    ''' </summary>
    Sub loadSale_Analysis_PartyWise_Quater(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Long
        Dim StrGrpCodes As String
        Dim StrGrp As String
        Dim MonthNames() As Object
        Dim MonthNums() As Object
        Dim FrmDate As Date
        Dim Rs1 As Recordset
        Dim Cnt As Integer
        Dim Query As String
        ' Cell texts for one grid row, indexed exactly like the ListView columns, with cell 0
        ' always the party name.
        Dim ReportArray() As String
        ' Item for the party currently being built; a new one is created on every voucher row, so
        ' the one that reaches the grid carries the state after that party's last row.
        Dim Lst As System.Windows.Forms.ListViewItem
        Dim GridFooter As String
        ' Per-party running sums: qNP is the amount and qNQ the quantity for quarter N, zeroed at
        ' each party change and added to on every voucher row of that party.
        Dim q1P, q1Q, q2P, q2Q As Double
        Dim q3P, q3Q, q4P, q4Q As Double
        ' Sums of the four quarters, recomputed from them on every row rather than kept as
        ' separate running totals.
        Dim YearTotP, YearTotQ As Double
        ' Amount of the current voucher row only, 0 when the query returns null for it.
        Dim TmpTotal1 As Double
        Dim TmpTotal2 As Object
        ' Party code of the previous row, compared against each new row to detect where one
        ' party's block of rows ends.
        Dim LastParty As Long


        ' With the refresh box checked and a load already done (ReportReload True), the existing
        ' grid is kept: only the shared flags are set and the progress bar is hidden. Unchecking
        ' the box, or the caller putting ReportReload back to False, lets the full rebuild below
        ' run.
        If RefreshReport.Checked = True And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so this marks the caller's flag; the next call made with the
        ' refresh box checked takes the early exit above instead of reloading.
        ReportReload = True

        LableHading.Text = "Party Wise Sales (Quarterly)"

        StrGrpCodes = ""
        ' Group codes are fetched only for the account GROUP filter; the string is spliced into
        ' the parentgrp IN list of the query further down.
        If ReportFilters(0) = "GROUP" Then
            StrGrpCodes = GetMasterGroup(ReportFilters(1), False)
        End If

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReDim (12) gives slots 0 to 12; the loop below fills 0 to 11, one per month of the year.
        ReDim MonthNames(12)
        ReDim MonthNums(12)

        FrmDate = AppGlobals.Comp_BooksFrom
        ' Builds the twelve month numbers of the year that starts at Comp_BooksFrom, so
        ' MonthNums(0..2) form Q1, (3..5) Q2, (6..8) Q3 and (9..11) Q4. Example: books starting in
        ' April give 4,5,6 for Q1, 7,8,9 for Q2, 10,11,12 for Q3 and 1,2,3 for Q4. Because the
        ' twelve months are consecutive, each month number 1 to 12 appears exactly once, so every
        ' voucher row lands in exactly one quarter.
        For Cnt = 0 To 11
            ' Three-letter month names from MonthName, built in step with MonthNums.
            MonthNames(Cnt) = VB.Mid(MonthName(Month(DateAdd(DateInterval.Month, Cnt, FrmDate))), 1, 3)
            MonthNums(Cnt) = Month(DateAdd(DateInterval.Month, Cnt, FrmDate))
        Next

        Rs1 = New ADODB.Recordset

        ' Column 0 is always the party name and matches ReportArray(0).
        MastList.Columns.Add("Account Name", 330, HorizontalAlignment.Left)


        ' With filter 11 = Y a tax-ID column is inserted at position 1, shifting every quarter
        ' column one place right; that is why the Y layouts further down start their numbers at
        ' ReportArray(2) instead of ReportArray(1).
        If ReportFilters(11) = "Y" Then
            ' Only the caption changes here: PAN when the company date type equals PanDateType,
            ' otherwise the GST type picks between two GST captions. The cell value itself always
            ' comes from the gstin field of the query, which reads master1.t10.
            If AppGlobals.Comp_CompanyDateType = PanDateType Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                StrGrp = " T12 "
            Else

                If AppGlobals.Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    StrGrp = " T10 "
                Else
                    MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
                    StrGrp = " T15 "
                End If

            End If

        End If

        ' Quantity layout: ten value columns, each quarter as a quantity and amount pair followed
        ' by the year's quantity and amount. Without the tax-ID column these map to ReportArray
        ' cells 1 to 10, with it to cells 2 to 11.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
        ElseIf ReportFilters(12) = "N" Then

            ' Amount-only layout: four quarter amounts then the year total, at cells 1 to 5 or 2
            ' to 6 depending on filter 11. Any other value of filter 12 adds no value columns, and
            ' none of the four layout branches in the loop match then, so only the name and tax-ID
            ' cells get filled.
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)

            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)

        End If

        FormatReportList(MastList)
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Sized well beyond the widest layout, which uses cells 0 to 11. ReDim of a String array
        ' leaves elements as Nothing, which Len reports as 0, so never-written cells count as
        ' empty in the footer checks.
        ReDim ReportArray(100)

        ' Placeholder item; when rows are read it is replaced at the end of the first row, before
        ' any Items.Add call can use it.
        Lst = New System.Windows.Forms.ListViewItem

        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header captions describe the active filters; item filter 3 chooses whether entry 4
        ' (group) or entry 5 (name or category) is shown.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected"
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(5)
        End If

        ' Account captions follow the same ONE/GROUP/ALL/SELECTED/CATEGORY values that choose the
        ' party condition in the query.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
        End If

        ' MC captions mirror the MC conditions added to the query on tran1.v2.
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If

        Lbl_Header5.Text = "Quaterly"

        ' Each result row is one voucher: the month number first, then party name, voucher type,
        ' party code, tax ID, voucher amount and voucher quantity.
        Query = "    select "

        ' Only the alias differs between database models; the month stays the first column in
        ' both, because the loop reads it by position as Rs1.Fields(0) and anything inserted
        ' before it would change which value picks the quarter.
        If DatabaseModel = "Acc_Model" Then
            Query = Query & "  month(dated), "
        Else
            Query = Query & "  month(dated) as m, "
        End If

        ' ReportFilters(9) is concatenated in as the master1 column expression used for the party
        ' name shown in cell 0.
        Query = Query & "  (select  " & ReportFilters(9) & "  from master1 as m where m.code=tran1.v1) as party,vchtype,v1 as partycode,"
        Query = Query & "  (select t10 from master1 where code=tran1.v1) as gstin,"
        ' amt sums v151 over every tran2 line sharing the voucher's vchcode, so each row carries
        ' the whole voucher's value rather than one line's.
        Query = Query & " (select sum(v151 ) from tran2 as t where t.vchcode=tran1.vchcode) as amt,"
        ' Filter 10 chooses the quantity field (Main v145, Alternate v146, Sub v147); each is
        ' multiplied by -1 before summing, so the stored sign is flipped in the report.
        If ReportFilters(10) = "Main" Then
            Query = Query & " (select sum(v145 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        ElseIf ReportFilters(10) = "Alternate" Then
            Query = Query & "  (select sum(v146 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        ElseIf ReportFilters(10) = "Sub" Then
            Query = Query & "  (select sum(v147 *-1) from tran2 as t where t.vchcode=tran1.vchcode) as qty"
        End If


        ' Only voucher types 9 and 3 are read; each filter below is appended as a further AND
        ' condition on tran1.
        Query = Query & "  from tran1 where vchtype in(9,3)  "

        If ReportFilters(0) = "ONE" Then
            ' Single quotes in the name are doubled so the value stays inside its SQL literal; the
            ' party is matched by either name or alias among masters of type 2.
            Query = Query & " and v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The IN list ends with -1, so an empty StrGrpCodes still produces the valid clause in
            ' ( -1 ) instead of an empty list.
            Query = Query & " and v1 in (select code from master1 where mastertype=2 and parentgrp in (" & StrGrpCodes & " -1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            Query = Query & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' AppGlobals.TempSelectedAccount is inserted as is, so it has to hold a
            ' comma-separated list of party codes when this filter is chosen.
            Query = Query & " and v1 in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category name is turned into a code through MasterData.MasterName2Code, and
            ' parties are kept when mastercategory lists them under that code.
            Query = Query + " and v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
        End If

        ' MC conditions act on tran1.v2 and mirror the account ones, using master type 11,
        ' GetMCGroup and AppGlobals.TempSelectedMC.
        If ReportFilters(6) = "ONE" Then
            Query = Query & " and  v2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            Query = Query & " and v2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroup(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            Query = Query & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            Query = Query & " and v2 in (" & AppGlobals.TempSelectedMC & ") "
        End If

        ' Grouping on vchcode keeps one row per voucher, and ordering by v1 keeps each party's
        ' rows together. The party-break logic in the loop depends on that order: interleaved rows
        ' of one party would come out as several separate grid rows.
        Query = Query & " group by dated,v1,vchcode,month(dated),vchtype order by v1 desc "

        ' The returned recordset replaces the empty one created earlier.
        Rs1 = QueryExecutor.RunSqlQueryReturn(Query, 1)

        GridFooter = ""

        ' Repainting is suspended while rows are added; both the abort exit and the normal end
        ' call EndUpdate.
        MastList.BeginUpdate()

        TmpTotal1 = 0
        ' 999999999999999999 fits in a Long and means no party seen yet, so the first row counts
        ' as a party change without a previous party to flush.
        LastParty = 999999999999999999
        TmpTotal2 = ""

        ' The counter starts at 1 so the progress value reaches 100 on the last row: with 4 rows
        ' it goes 25, 50, 75, 100. An empty recordset skips the loop entirely and leaves the grid
        ' with its columns only.
        ReportRowCounter = 1
        If Rs1.RecordCount <> 0 Then
            Do While Not Rs1.EOF
                ' reportAbort is polled on every row so a cancel can stop the load. This Sub sets
                ' it True when it finishes and never sets it False, so it must be False on entry
                ' or the loop stops at the first row. An abort keeps rows already added but drops
                ' the party in progress and leaves tmpentercnt unchanged.
                If AppGlobals.reportAbort = True Then MastList.EndUpdate() : PrgressBar.Visible = False : Exit Sub
                PrgressBar.Value = (ReportRowCounter / Rs1.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                ' Party break: true on the first row, through the sentinel, and whenever this
                ' row's party code differs from the previous row's.
                If LastParty = 999999999999999999 Or LastParty <> Rs1.Fields("partycode").Value Then
                    ' Skipped on the first row, as there is no previous party yet. Otherwise
                    ' ReportArray still holds the previous party's final cells, which are added to
                    ' the footer totals before its last-built item goes into the grid.
                    If LastParty <> 999999999999999999 Then


                        ' Footer sums follow the active layout: each non-empty cell is added into
                        ' the footer slot with the same index. A blank footer slot is seeded with
                        ' 0 first, since CDbl on a blank string throws. Example: footer(2) blank
                        ' and cell 2 holding 250 gives FormatAmount(0 + 250, 2); a later party
                        ' with 100 in cell 2 gives FormatAmount(250 + 100, 2).
                        If ReportFilters(11) = "N" And ReportFilters(12) = "N" Then

                            If Len(ReportArray(1)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                            End If

                            If Len(ReportArray(2)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                            End If
                            If Len(ReportArray(3)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                            End If
                            If Len(ReportArray(4)) > 0 Then
                                ' Cell 4 is rebuilt from q4P before it is totalled; in this layout
                                ' it holds the same q4P value that the row-building step below
                                ' writes there.
                                ReportArray(4) = FormatAmount(q4P, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                            End If
                            If Len(ReportArray(5)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                            End If

                        ElseIf ReportFilters(11) = "N" And ReportFilters(12) = "Y" Then

                            ' Quantity layout without the tax ID: all of cells 1 to 10 are
                            ' numbers, so all are totalled.
                            If Len(ReportArray(1)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                            End If

                            If Len(ReportArray(2)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                            End If
                            If Len(ReportArray(3)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                            End If
                            If Len(ReportArray(4)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                            End If
                            If Len(ReportArray(5)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                            End If
                            If Len(ReportArray(6)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                            End If
                            If Len(ReportArray(7)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                            End If
                            If Len(ReportArray(8)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                            End If
                            If Len(ReportArray(9)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                            End If
                            If Len(ReportArray(10)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                            End If

                        ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "N" Then

                            ' Tax-ID layouts start at cell 2 because cell 1 holds the tax ID text,
                            ' which CDbl could not add.
                            If Len(ReportArray(2)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                            End If
                            If Len(ReportArray(3)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                            End If
                            If Len(ReportArray(4)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                            End If
                            If Len(ReportArray(5)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                            End If
                            If Len(ReportArray(6)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                            End If

                        ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then

                            ' Quantity layout with the tax ID: cells 2 to 11 are totalled.
                            If Len(ReportArray(2)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                            End If
                            If Len(ReportArray(3)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                            End If
                            If Len(ReportArray(4)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                            End If
                            If Len(ReportArray(5)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                            End If
                            If Len(ReportArray(6)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                            End If
                            If Len(ReportArray(7)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                            End If
                            If Len(ReportArray(8)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                            End If
                            If Len(ReportArray(9)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                            End If
                            If Len(ReportArray(10)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                            End If
                            If Len(ReportArray(11)) > 0 Then
                                If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                    Throw_Total_Footer(11) = 0
                                End If
                                Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(ReportArray(11)), 2)
                            End If

                        End If


                        ' Lst was built on the previous row, so it carries the previous party's
                        ' cumulative cells, not the current row's.
                        MastList.Items.Add(Lst)

                    End If

                    ' Clears every cell a layout can use (0 to 11, plus 12 and 13), so a quarter
                    ' with no sales stays blank instead of keeping the previous party's value.
                    ReportArray(0) = ""
                    ReportArray(1) = ""
                    ReportArray(2) = ""
                    ReportArray(3) = ""
                    ReportArray(4) = ""
                    ReportArray(5) = ""
                    ReportArray(6) = ""
                    ReportArray(7) = ""
                    ReportArray(8) = ""
                    ReportArray(9) = ""
                    ReportArray(10) = ""
                    ReportArray(11) = ""
                    ReportArray(12) = ""
                    ReportArray(13) = ""

                    ' Quarter and year sums restart for the new party.
                    q1P = 0
                    q1Q = 0
                    q2P = 0
                    q2Q = 0

                    q3P = 0
                    q3Q = 0
                    q4P = 0
                    q4Q = 0

                    YearTotP = 0
                    YearTotQ = 0

                    TmpTotal1 = 0

                End If

                ' The name and tax ID are written only on a party's first row; the value cells are
                ' rewritten from the accumulators on every row.
                If LastParty <> Rs1.Fields("partycode").Value Then
                    ReportArray(0) = Rs1.Fields("party").Value
                    If ReportFilters(11) = "Y" Then
                        ReportArray(1) = Rs1.Fields("Gstin").Value
                    End If
                End If

                ' A null amt counts as 0, but the row is still placed in a quarter and its qty is
                ' still added.
                TmpTotal1 = 0
                If Not IsDBNull(Rs1.Fields("amt").Value) Then
                    TmpTotal1 = (Rs1.Fields("amt").Value)
                End If

                ' The month in field 0 chooses the quarter by matching MonthNums. Example: with
                ' books from April, a voucher dated in February (month 2) matches MonthNums(10)
                ' and is added to Q4.
                If Rs1.Fields(0).Value = MonthNums(0) Or _
                   Rs1.Fields(0).Value = MonthNums(1) Or Rs1.Fields(0).Value = MonthNums(2) Then

                    ' Null quantities are skipped so vouchers without a quantity leave the
                    ' quarter's quantity unchanged.
                    If Not IsDBNull(Rs1.Fields("qty").Value) Then
                        q1Q = q1Q + Rs1.Fields("qty").Value
                    End If
                    q1P = q1P + TmpTotal1

                ElseIf Rs1.Fields(0).Value = MonthNums(3) Or _
                       Rs1.Fields(0).Value = MonthNums(4) Or Rs1.Fields(0).Value = MonthNums(5) Then

                    If Not IsDBNull(Rs1.Fields("qty").Value) Then
                        q2Q = q2Q + Rs1.Fields("qty").Value
                    End If
                    q2P = q2P + TmpTotal1

                ElseIf Rs1.Fields(0).Value = MonthNums(6) Or _
                       Rs1.Fields(0).Value = MonthNums(7) Or Rs1.Fields(0).Value = MonthNums(8) Then

                    If Not IsDBNull(Rs1.Fields("qty").Value) Then
                        q3Q = q3Q + Rs1.Fields("qty").Value
                    End If
                    q3P = q3P + TmpTotal1

                ElseIf Rs1.Fields(0).Value = MonthNums(9) Or _
                       Rs1.Fields(0).Value = MonthNums(10) Or Rs1.Fields(0).Value = MonthNums(11) Then

                    If Not IsDBNull(Rs1.Fields("qty").Value) Then
                        q4Q = q4Q + Rs1.Fields("qty").Value
                    End If
                    q4P = q4P + TmpTotal1

                End If


                ' Example: q1P 100 and q3P 50 with the others 0 gives YearTotP 150 after this row.
                YearTotP = q1P + q2P + q3P + q4P

                YearTotQ = q1Q + q2Q + q3Q + q4Q

                ' Cells are written only for non-zero sums, so a zero quarter shows blank and is
                ' skipped by the footer checks. Since each row rewrites the cells from the running
                ' sums, after a party's last row they hold that party's full totals.
                If ReportFilters(11) = "N" And ReportFilters(12) = "N" Then
                    If q1P <> 0 Then
                        ReportArray(1) = FormatAmount(q1P, 2)
                    End If
                    If q2P <> 0 Then
                        ReportArray(2) = FormatAmount(q2P, 2)
                    End If
                    If q3P <> 0 Then
                        ReportArray(3) = FormatAmount(q3P, 2)
                    End If
                    If q4P <> 0 Then
                        ReportArray(4) = FormatAmount(q4P, 2)
                    End If
                    If YearTotP <> 0 Then
                        ReportArray(5) = FormatAmount(YearTotP, 2)
                    End If
                ElseIf ReportFilters(11) = "N" And ReportFilters(12) = "Y" Then
                    If q1Q <> 0 Then
                        ReportArray(1) = FormatAmount(q1Q, 2)
                    End If
                    If q1P <> 0 Then
                        ReportArray(2) = FormatAmount(q1P, 2)
                    End If
                    If q2Q <> 0 Then
                        ReportArray(3) = FormatAmount(q2Q, 2)
                    End If
                    If q2P <> 0 Then
                        ReportArray(4) = FormatAmount(q2P, 2)
                    End If
                    If q3Q <> 0 Then
                        ReportArray(5) = FormatAmount(q3Q, 2)
                    End If
                    If q3P <> 0 Then
                        ReportArray(6) = FormatAmount(q3P, 2)
                    End If
                    If q4Q <> 0 Then
                        ReportArray(7) = FormatAmount(q4Q, 2)
                    End If
                    If q4P <> 0 Then
                        ReportArray(8) = FormatAmount(q4P, 2)
                    End If
                    If YearTotQ <> 0 Then
                        ReportArray(9) = FormatAmount(YearTotQ, 2)
                    End If
                    If YearTotP <> 0 Then
                        ReportArray(10) = FormatAmount(YearTotP, 2)
                    End If
                ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "N" Then
                    If q1P <> 0 Then
                        ReportArray(2) = FormatAmount(q1P, 2)
                    End If
                    If q2P <> 0 Then
                        ReportArray(3) = FormatAmount(q2P, 2)
                    End If
                    If q3P <> 0 Then
                        ReportArray(4) = FormatAmount(q3P, 2)
                    End If
                    If q4P <> 0 Then
                        ReportArray(5) = FormatAmount(q4P, 2)
                    End If
                    If YearTotP <> 0 Then
                        ReportArray(6) = FormatAmount(YearTotP, 2)
                    End If
                ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                    If q1Q <> 0 Then
                        ReportArray(2) = FormatAmount(q1Q, 2)
                    End If
                    If q1P <> 0 Then
                        ReportArray(3) = FormatAmount(q1P, 2)
                    End If
                    If q2Q <> 0 Then
                        ReportArray(4) = FormatAmount(q2Q, 2)
                    End If
                    If q2P <> 0 Then
                        ReportArray(5) = FormatAmount(q2P, 2)
                    End If
                    If q3Q <> 0 Then
                        ReportArray(6) = FormatAmount(q3Q, 2)
                    End If
                    If q3P <> 0 Then
                        ReportArray(7) = FormatAmount(q3P, 2)
                    End If
                    If q4Q <> 0 Then
                        ReportArray(8) = FormatAmount(q4Q, 2)
                    End If
                    If q4P <> 0 Then
                        ReportArray(9) = FormatAmount(q4P, 2)
                    End If

                    If YearTotQ <> 0 Then
                        ReportArray(10) = FormatAmount(YearTotQ, 2)
                    End If
                    If YearTotP <> 0 Then
                        ReportArray(11) = FormatAmount(YearTotP, 2)
                    End If
                End If

                ' Called on every voucher row, not only at party breaks, with the cells as they
                ' stand after this row and the row's party code.
                addRowValues(MastList, ReportArray, 0, 1, 1, 1, Rs1.Fields("partycode").Value)

                ' A fresh item is built from the array on each row; its subitems hold the current
                ' strings, so clearing or rewriting ReportArray later does not alter an item
                ' already built.
                Lst = New System.Windows.Forms.ListViewItem(ReportArray)
                ' Tag holds partySaleTrans, the party name from MasterCode2Name, then
                ' ReportFilters(3) onwards, each followed by a semicolon. Example: with 13 filter
                ' entries, entries 3 to 12 (ten values) are appended after the name.
                Lst.Tag = "partySaleTrans;" & MasterData.MasterCode2Name(Rs1.Fields("partycode").Value) & ";"

                For i As Integer = 3 To ReportFilters.Count - 1
                    Lst.Tag = Lst.Tag & ReportFilters(i) & ";"
                Next

                ' Remembered for the party-break test on the next row.
                LastParty = Rs1.Fields("partycode").Value

                ' LastParty was set to this row's code on the line above, so this condition holds
                ' only when the party code itself equals 999999999999999999; for any other code
                ' the block is skipped and the party is flushed at the next party break or after
                ' the loop.
                If LastParty = 999999999999999999 Or LastParty <> Rs1.Fields("partycode").Value Then

                    If ReportFilters(11) = "N" And ReportFilters(12) = "N" Then

                        If Len(ReportArray(1)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                        End If

                        If Len(ReportArray(2)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                        End If
                        If Len(ReportArray(3)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                        End If
                        If Len(ReportArray(4)) > 0 Then

                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                        End If
                        If Len(ReportArray(5)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                        End If

                    ElseIf ReportFilters(11) = "N" And ReportFilters(12) = "Y" Then

                        If Len(ReportArray(1)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                        End If

                        If Len(ReportArray(2)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                        End If
                        If Len(ReportArray(3)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                        End If
                        If Len(ReportArray(4)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                        End If
                        If Len(ReportArray(5)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                        End If
                        If Len(ReportArray(6)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                        End If
                        If Len(ReportArray(7)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                        End If
                        If Len(ReportArray(8)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                        End If
                        If Len(ReportArray(9)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                        End If
                        If Len(ReportArray(10)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                        End If

                    ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "N" Then

                        If Len(ReportArray(2)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                        End If
                        If Len(ReportArray(3)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                        End If
                        If Len(ReportArray(4)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                        End If
                        If Len(ReportArray(5)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                        End If
                        If Len(ReportArray(6)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                        End If

                    ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then

                        If Len(ReportArray(2)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                        End If
                        If Len(ReportArray(3)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                        End If
                        If Len(ReportArray(4)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                        End If
                        If Len(ReportArray(5)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                        End If
                        If Len(ReportArray(6)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                        End If
                        If Len(ReportArray(7)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                        End If
                        If Len(ReportArray(8)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                        End If
                        If Len(ReportArray(9)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                        End If
                        If Len(ReportArray(10)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                        End If
                        If Len(ReportArray(11)) > 0 Then
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                Throw_Total_Footer(11) = 0
                            End If
                            Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(ReportArray(11)), 2)
                        End If

                    End If
                    MastList.Items.Add(Lst)

                End If

                ' Advances to the next voucher row; the loop ends at EOF.
                Rs1.MoveNext()
            Loop

            ' The last party is never followed by a party break, so its final cells are added to
            ' the footer here.
            If ReportFilters(11) = "N" And ReportFilters(12) = "N" Then

                If Len(ReportArray(1)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                        Throw_Total_Footer(1) = 0
                    End If
                    Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                End If

                If Len(ReportArray(2)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                End If
                If Len(ReportArray(3)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                End If
                If Len(ReportArray(4)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                End If
                If Len(ReportArray(5)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                End If

            ElseIf ReportFilters(11) = "N" And ReportFilters(12) = "Y" Then

                If Len(ReportArray(1)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                        Throw_Total_Footer(1) = 0
                    End If
                    Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(ReportArray(1)), 2)
                End If

                If Len(ReportArray(2)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                End If
                If Len(ReportArray(3)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                End If
                If Len(ReportArray(4)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                End If
                If Len(ReportArray(5)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                End If
                If Len(ReportArray(6)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                End If
                If Len(ReportArray(7)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                End If
                If Len(ReportArray(8)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                End If
                If Len(ReportArray(9)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                End If
                If Len(ReportArray(10)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                End If

            ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "N" Then

                If Len(ReportArray(2)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                End If
                If Len(ReportArray(3)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                End If
                If Len(ReportArray(4)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                End If
                If Len(ReportArray(5)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                End If
                If Len(ReportArray(6)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                End If

            ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then

                If Len(ReportArray(2)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(ReportArray(2)), 2)
                End If
                If Len(ReportArray(3)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                        Throw_Total_Footer(3) = 0
                    End If
                    Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(ReportArray(3)), 2)
                End If
                If Len(ReportArray(4)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                        Throw_Total_Footer(4) = 0
                    End If
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(ReportArray(4)), 2)
                End If
                If Len(ReportArray(5)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                        Throw_Total_Footer(5) = 0
                    End If
                    Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(ReportArray(5)), 2)
                End If
                If Len(ReportArray(6)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                        Throw_Total_Footer(6) = 0
                    End If
                    Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(ReportArray(6)), 2)
                End If
                If Len(ReportArray(7)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                        Throw_Total_Footer(7) = 0
                    End If
                    Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(ReportArray(7)), 2)
                End If
                If Len(ReportArray(8)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(ReportArray(8)), 2)
                End If
                If Len(ReportArray(9)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(ReportArray(9)), 2)
                End If
                If Len(ReportArray(10)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(ReportArray(10)), 2)
                End If
                If Len(ReportArray(11)) > 0 Then
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                        Throw_Total_Footer(11) = 0
                    End If
                    Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(ReportArray(11)), 2)
                End If

            End If

            ' Adds the last party's item, built on the final row.
            MastList.Items.Add(Lst)

        End If


        ' The rows added above appear in one repaint.
        MastList.EndUpdate()

        ' Leaves both flags True after a completed load, the same state the early exit sets; a
        ' later run needs reportAbort back at False before its loop can read any rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        ' Processes pending window messages so the hidden progress bar and the grid update before
        ' control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

End Class
