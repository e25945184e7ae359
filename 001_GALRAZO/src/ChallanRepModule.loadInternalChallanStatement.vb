' Builds the internal challan issue statement in a ListView. It lays out columns from the
' ReportFilters switches and fills the header labels. It then composes one SQL query over
' vchjobdetails, runs it through QueryExecutor and walks the recordset, adding a row per kept
' record and keeping running column totals in Throw_Total_Footer. With item 18 set, each issue row
' is followed by red rows for its grouped adjustments, read by a second query. Column headers,
' listdata slots and footer slots share the same index i, so the header code and the row code must
' add the same columns in the same order.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Math
Imports DBOperations
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports System.Windows.Forms
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' All arguments are ByRef, so the caller sees ReportReload as written here, and that value
    ''' decides the branch of its next call. Throw_Total_Footer comes back holding per-column totals
    ''' as strings. ReportFilters is read by fixed index as strings, and items 13 and 14 must
    ''' convert with CDate or the header and query building throw. SelectedMaster is only passed on
    ''' to the parameter statement.
    ''' </summary>
    Public Sub loadInternalChallanStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between ConvertDate_ForDisplay
        ' and a plain dd-MM-yyyy format, both for the header range and for each row's date.
        Const CalenderType_AD As String = CompanyDateTypeAD
        ' Counts records reached, starting at 1, so the progress value reaches 100 on the last
        ' record.
        Dim tmpcnt As Long

        ' A call made while RefreshReport is checked and a report is already loaded (ReportReload
        ' True) does not reload. It sets the abort flags and hides the bar instead. The record
        ' loop checks AppGlobals.reportAbort before each record, so a load still running stops at
        ' its next record and keeps the rows added so far.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' After this branch, control drops to the shared closing steps at the end of the
            ' method, which set the same flags again, hide the bar and call MastList.EndUpdate.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work is done, so the next call made with RefreshReport checked takes
            ' the abort branch instead of reloading.
            ReportReload = True
            LableHading.Text = "Internal Challan Issue Statement"

            ' Both items and columns are cleared because the column set below depends on the
            ' current filters, and every row is built to that layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before the header labels are set further down, so the texts written there for
            ' Lbl_Header2 to Lbl_Header5 replace any text it leaves in them.
            Call FillReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, _
                                 Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            'Formatting List View / Replication of tabels
            If ReportFilters.Item(20) = "Y" Then
                ' With item 20 set, the other statement builds the list from the same arguments,
                ' and nothing below runs.
                Call JobIternalChallanParaStatement(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, _
                                                    Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, _
                                               Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
                ' Leaving here skips the closing steps at the end of this method, so on this path
                ' this method does not call EndUpdate, set the abort flags or hide the progress
                ' bar.
                Exit Sub
            Else
                ' From here the column order is fixed: Date, voucher number, optional Job Id and
                ' Due Date (item 21), optional Tracking ID (item 22), source, target, item, unit,
                ' the quantity block, optional price and amount (item 17), optional Process, the
                ' adjustment block (item 18) and the twenty Op columns (item 23). The row loop
                ' fills listdata in this same order.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)

                ' Job Id and Due Date come as a pair, and the row loop reads them from the jobid
                ' and duedated fields under the same switch.
                If ReportFilters.Item(21) = "Y" Then
                    MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
                End If
                ' Tracking ID is filled from the trackingid field when item 22 is "Y".
                If ReportFilters.Item(22) = "Y" Then
                    MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
                End If
                MastList.Columns.Add("Source Location", 220, HorizontalAlignment.Left)
                MastList.Columns.Add("Target Location", 220, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 220, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

                ' Item 16 chooses the quantity block. "All" gives six columns (main, then
                ' alternate, each as quantity, cleared and pending), and "Main" and "Alternate"
                ' give three each. Any other value adds none, and the row loop then writes no
                ' quantities and leaves PendingQty at 0.
                If ReportFilters.Item(16) = "All" Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt.Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt.Pending Qty", 100, HorizontalAlignment.Right)


                ElseIf ReportFilters.Item(16) = "Main" Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters.Item(16) = "Alternate" Then
                    MastList.Columns.Add("Alt. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt.Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt.Pending Qty", 100, HorizontalAlignment.Right)

                End If
                ' Price is not a stored rate. The row loop computes it as the amount divided by
                ' the pending quantity.
                If ReportFilters.Item(17) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

                End If


                ' The Process column depends on a feature flag rather than a filter, and the row
                ' loop tests the same flag so the indexes stay in step.
                If FeatureFlags.EnableProcessManagement Then
                    MastList.Columns.Add("Process", 220, HorizontalAlignment.Left)
                End If
                ' The adjustment columns sit to the right of the statement columns. On issue rows
                ' they stay blank, and on the red adjustment rows they hold the date, voucher,
                ' adjusted quantities, optional waste, price, amount and remarks.
                If ReportFilters.Item(18) = "Y" Then
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                    If ReportFilters.Item(16) = "All" Then
                        MastList.Columns.Add("Adj.Main Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Alt Qty", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(16) = "Main" Then
                        MastList.Columns.Add("Adj.Main Qty", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(16) = "Alternate" Then
                        MastList.Columns.Add("Adj. Alt Qty", 100, HorizontalAlignment.Right)
                    End If
                    If FeatureFlags.udtInvManufFeatureDet.EnableStandardWastage And FeatureFlags.EnableManufactureFeatures Then
                        MastList.Columns.Add("Waste Qty", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters.Item(17) = "Y" Then
                        MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)


                End If
                ' Op1 to Op20 pair with the opp1 to opp20 values that the query adds under the
                ' same item 23 switch.
                If ReportFilters.Item(23) = "Y" Then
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
            ' Called once the column set is final, after every optional column has been added.
            Call ColumnWidthAdjust(MastList)


            'Frutification of Data - Generating report query

            If ReportFilters(1) = "ALL" Then Lbl_Header2.Text = "All Accounts"
            ' Lbl_Header2 follows the source-location switch in item 1. A group or category name
            ' comes from item 2 and a single account name from item 3, and a value outside these
            ' five leaves the label unchanged.
            If ReportFilters(1) = "SELECTED" Then Lbl_Header2.Text = "Selected Accounts"
            If ReportFilters(1) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(2)
            If ReportFilters(1) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters(3)
            If ReportFilters(1) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters(2)

            ' Lbl_Header3 keys on item 3. It takes item 4 for a group and item 5 for one item or a
            ' category.
            If ReportFilters(3) = "ALL" Then Lbl_Header3.Text = "All Items"
            If ReportFilters(3) = "SELECTED" Then Lbl_Header3.Text = "Selected Items"
            If ReportFilters(3) = "GROUP" Then Lbl_Header3.Text = "Group Name : " & ReportFilters(4)
            If ReportFilters(3) = "ONE" Then Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            If ReportFilters(3) = "CATEGORY" Then Lbl_Header3.Text = "Category Name : " & ReportFilters(5)

            ' Shows item 9 as given. The appended empty string only keeps the expression a string.
            Lbl_Header4.Text = "Unit : " & ReportFilters(9) & ""
            ' Both branches show the range from items 13 and 14. Only the date rendering changes
            ' with the company calendar type.
            If AppGlobals.Comp_CompanyDateType = CalenderType_AD Then
                Lbl_Header5.Text = "From : " & ConvertDate_ForDisplay(CDate(ReportFilters(13))) & " To : " & _
                               ConvertDate_ForDisplay(CDate(ReportFilters(14)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy") & " To : " & _
                Format(CDate(ReportFilters(14)), "dd-MM-yyyy")

            End If


            ' Slots run from 0 to 45, one for each column the filters can add, and every
            ' ListViewItem is built from the whole array.
            Dim listdata(45) As String
            ' The columns only show in Details view. Grid lines and full-row selection only affect
            ' display.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim tempStr, sStr As String
            Dim recSet As ADODB.Recordset, recSet2 As New ADODB.Recordset
            ' Item 24 becomes the MatIssRecType list used in the voucher subquery: "ALL" gives
            ' (0,19,18), "Fixed Mode" gives (0), "Consumption" gives (19) and "Job Issue" gives
            ' (18). Only these four values set tempStr, which is spliced right after
            ' MatIssRecType.
            If ReportFilters.Item(24) = "ALL" Then
                tempStr = "in (0,19,18)"
            ElseIf ReportFilters.Item(24) = "Fixed Mode" Then
                tempStr = "in (0)"

            ElseIf ReportFilters.Item(24) = "Consumption" Then
                tempStr = "in (19)"
            ElseIf ReportFilters.Item(24) = "Job Issue" Then
                tempStr = "in (18)"

            End If
            Call LedgerColumnsFormatting("JobWorkOutStatement", MastList)
            ' The query is a derived table aliased v, so the order by that closes it applies to
            ' the outer select. Each inner row is one vchjobdetails line, and its names and sums
            ' come from correlated subqueries keyed on that line's own columns.
            sStr = "select * from (select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid "
            sStr = sStr & " ,processid,duedated,(select name from master1 where code=vchjobdetails.processid) as Processname"
            ' Item 15 is spliced in as the master1 column read for the item, so it must name a
            ' column of that table. The result comes back under the alias ItemName whichever
            ' column is chosen.
            sStr = sStr & " ,mastercode1,mastercode3,(select " & ReportFilters.Item(15) & _
                   "  from master1 where code=vchjobdetails.mastercode1) as ItemName"

            ' Every op fragment ends with a comma except the last, and the fragment after this
            ' block starts with its own comma, so the select list stays valid whether or not item
            ' 23 is set. Each value is read from vchotherinfo by the line's vchcode.
            If ReportFilters.Item(23) = "Y" Then
                sStr = sStr & " , (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
                sStr = sStr & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
                sStr = sStr & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
                sStr = sStr & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
                sStr = sStr & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
                sStr = sStr & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
                sStr = sStr & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
                sStr = sStr & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
                sStr = sStr & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
                sStr = sStr & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
                sStr = sStr & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
                sStr = sStr & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
                sStr = sStr & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
                sStr = sStr & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
                sStr = sStr & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
                sStr = sStr & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
                sStr = sStr & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
                sStr = sStr & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
                sStr = sStr & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
                sStr = sStr & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
            End If

            ' PartyName is the name of mastercode2 and PartyName2 is the name of mastercode3. The
            ' row loop puts PartyName2 under Source Location and PartyName under Target Location,
            ' which matches the filters on items 1 and 4.
            sStr = sStr & " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            sStr = sStr & " ,(select name from master1 where code=vchjobdetails.mastercode3) as PartyName2"
            sStr = sStr & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' The Act sums add up every method 1, rectype 801 line with the same refcode, so all
            ' lines sharing a refcode show identical totals. v3 gives the main quantity and v8 the
            ' alternate one.
            sStr = sStr & " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (801))  as MActQty"
            sStr = sStr & " ,(select sum(vjd.v8) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (801))  as AltActQty"
            sStr = sStr & " ,(select sum(vjd.v13) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (801))  as SubActQty"
            ' The Adj sums cover the refcode's method 2 lines and add the negated v17 sum. In SQL,
            ' adding a NULL sum yields NULL, so with no method 2 lines, or with every v17 NULL,
            ' the value is NULL and the row loop leaves the cleared cell blank.
            sStr = sStr & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (801))  as MAdjQty"
            sStr = sStr & " ,(select sum(vjd.v8)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (801))  as altAdjQty"
            sStr = sStr & " ,(select sum(vjd.v13)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (801))  as subAdjQty"
            ' The Pen sums take method 1 and method 2 together. Example: a method 1 line with v3 =
            ' 100, v17 = 0 and a method 2 line with v3 = -30, v17 = 5 give MActQty 100, MAdjQty
            ' -30 + -5 = -35 (shown as cleared 35) and MPenQty 70 + -5 = 65.
            sStr = sStr & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (801))  as MPenQty"
            sStr = sStr & " ,(select sum(vjd.v8)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (801))  as AltPenQty"
            sStr = sStr & " ,(select sum(vjd.v13)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (801))  as SubPenQty"
            ' MActAmt and MadjAmt sum v15 over the refcode's method 1 and method 2 lines, and the
            ' row loop combines them into the amount and the price.
            sStr = sStr & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (801))  as MActAmt"
            sStr = sStr & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (801))  as MadjAmt"


            ' Only method 1 lines with vchtype 40 and rectype 801 become statement rows. Method 2
            ' lines appear only through the sums above and the adjustment query.
            sStr = sStr & "  from vchjobdetails where vchtype in (40) and method=1  "
            ' The dates are spliced in without added quotes, so the text FormatDateTime returns
            ' must already be a date literal the database accepts.
            sStr = sStr & " and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & " "
            sStr = sStr & " and rectype in (801)"
            ' Item 7 picks how items are filtered, and items 8 and 9 give the group, category or
            ' name. "ALL" adds no condition, and "SELECTED" takes the list from
            ' AppGlobals.TempSelectedItem.
            If ReportFilters.Item(7) = "ALL" Then sStr = sStr & ""
            ' The group's codes come from ConvertSelectedItemsToUnits, and -1 is written right
            ' after that text inside the IN list, so an empty result still gives the list (-1).
            If ReportFilters.Item(7) = "GROUP" Then sStr = sStr & " and  mastercode1 in (select code from master1 where parentgrp in (" & _
                    ConvertSelectedItemsToUnits(ReportFilters.Item(8)) & "-1))"
            ' A single item is matched by the code that MasterName2Code returns for the name in
            ' item 9.
            If ReportFilters.Item(7) = "ONE" Then sStr = sStr & " and mastercode1 = " & _
                  MasterData.MasterName2Code(ReportFilters.Item(9), 6, 0) & ""
            ' AppGlobals.TempSelectedItem is spliced in as it stands, so it must already hold a
            ' comma-separated list of codes.
            If ReportFilters.Item(7) = "SELECTED" Then sStr = sStr & " and mastercode1 in ( " & _
                  AppGlobals.TempSelectedItem & ") "
            ' The category name in item 8 is turned into a code, and items are matched through
            ' mastercategory.
            If ReportFilters.Item(7) = "CATEGORY" Then sStr = sStr & " and mastercode1 in(select mastercode from mastercategory where catecode in (" _
                      & MasterData.MasterName2Code(ReportFilters.Item(8), 121, 0) & "))"
            ' Item 1 filters the source location (mastercode3). Item 4 filters the target location
            ' (mastercode2) in the same way. "SELECTED" in both cases reads
            ' AppGlobals.TempSelectedAccount.
            If ReportFilters.Item(1) = "ALL" Then sStr = sStr & ""
            ' Account groups also require mastertype=11 on master1, and they use the same trailing
            ' -1 inside the IN list.
            If ReportFilters.Item(1) = "GROUP" Then sStr = sStr & " and mastercode3 in (select code from master1 where mastertype=11 and parentgrp in (" & _
        ConvertSelectedAccountToUnits(ReportFilters.Item(2), False) & "-1))"
            If ReportFilters.Item(1) = "ONE" Then sStr = sStr & " and mastercode3 = " & _
              MasterData.MasterName2Code(ReportFilters.Item(3), 11, 0) & ""
            If ReportFilters.Item(1) = "SELECTED" Then sStr = sStr & " and mastercode3 in (" & _
              AppGlobals.TempSelectedAccount & ")"
            If ReportFilters.Item(1) = "CATEGORY" Then sStr = sStr & " and mastercode3 in(select mastercode from mastercategory where catecode in (" _
                      & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"

            ' Items 5 and 6 play the parts of items 2 and 3 here, so a single target name comes
            ' from item 6.
            If ReportFilters.Item(4) = "ALL" Then sStr = sStr & ""
            If ReportFilters.Item(4) = "GROUP" Then sStr = sStr & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & _
        ConvertSelectedAccountToUnits(ReportFilters.Item(5), False) & "-1))"
            If ReportFilters.Item(4) = "ONE" Then sStr = sStr & " and mastercode2 = " & _
              MasterData.MasterName2Code(ReportFilters.Item(6), 11, 0) & ""
            If ReportFilters.Item(4) = "SELECTED" Then sStr = sStr & " and mastercode2 in (" & _
              AppGlobals.TempSelectedAccount & ")"
            If ReportFilters.Item(4) = "CATEGORY" Then sStr = sStr & " and mastercode2 in(select mastercode from mastercategory where catecode in (" _
                      & MasterData.MasterName2Code(ReportFilters.Item(5), 101, 0) & "))"
            If ReportFilters.Item(10) = "ALL" Then sStr = sStr & ""
            ' Item 10 filters the process: "GROUP" takes the name in item 11 and "ONE" takes the
            ' name in item 12. Any other value adds no condition.
            If ReportFilters.Item(10) = "GROUP" Then sStr = sStr & " and processid in (select code from master1 as m where m.parentgrp in (" & _
                MasterData.MasterName2Code(ReportFilters.Item(11), 207, 0) & "))"
            If ReportFilters.Item(10) = "ONE" Then sStr = sStr & " and processid=" & _
                MasterData.MasterName2Code(ReportFilters.Item(12), 206, 0) & ""

            ' The Tran1 subquery keeps lines of type 40 vouchers whose MatIssRecType is in tempStr
            ' and whose date lies in the same range. A named series in item 0 also adds that
            ' series' code.
            If ReportFilters.Item(0) = "--All Series--" Then
                sStr = sStr & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " _
                 & tempStr & " and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & ")"

            Else
                sStr = sStr & " and Vchcode in (select Vchcode from Tran1 where vchtype = 40 and MatIssRecType " _
               & tempStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 40) & "   and dated>=" & FormatDateTime(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters.Item(14)), 0, False) & ")"

            End If
            ' Closes the derived table opened at the start of the query and sorts by date, voucher
            ' number and voucher code.
            sStr = sStr & " ) as v order by dated,vchno,vchcode "


            recSet = New ADODB.Recordset
            ' The new recordset created just before is replaced by the one RunSqlQueryReturn
            ' returns, and everything below reads that one.
            recSet = QueryExecutor.RunSqlQueryReturn(sStr, 1)

            tmpcnt = 1
            ' Repainting is held until EndUpdate in the closing steps, so rows added in the loop
            ' appear together.
            MastList.BeginUpdate()
            Dim i As Integer
            Dim MkeDataRow As Boolean
            Dim PendingQty As Double
            While Not recSet.EOF

                ' No record is read unless AppGlobals.reportAbort is False at this point. This
                ' method only ever sets it True, so it must already be cleared when the call
                ' starts for the list to fill.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' The value is the share of records reached. With 4 records it steps 25, 50, 75
                ' and 100, because tmpcnt is 1 for the first record.
                PrgressBar.Value = (tmpcnt / recSet.RecordCount) * 100
                tmpcnt = tmpcnt + 1

                ' Every slot is blanked for each record, so any column the row skips shows empty
                ' rather than the previous record's value.
                For cnt = 0 To UBound(listdata)
                    listdata(cnt) = ""
                Next
                i = 0
                ' PendingQty stays 0 when the chosen pending sum is NULL or when item 16 matches
                ' no mode.
                PendingQty = 0
                MkeDataRow = False

                ' The pending figure used to filter and colour the row is the main one for "All"
                ' and "Main" and the alternate one for "Alternate". FormatNumber rounds it to two
                ' places.
                If ReportFilters.Item(16) = "All" Then
                    If IsDBNull(recSet.Fields("MPenQty").Value) = False Then
                        PendingQty = FormatNumber(CDbl(recSet.Fields("MPenQty").Value), 2)
                    End If
                ElseIf ReportFilters.Item(16) = "Main" Then
                    If IsDBNull(recSet.Fields("MPenQty").Value) = False Then
                        PendingQty = FormatNumber(CDbl(recSet.Fields("MPenQty").Value), 2)
                    End If
                ElseIf ReportFilters.Item(16) = "Alternate" Then
                    If IsDBNull(recSet.Fields("AltPenQty").Value) = False Then
                        PendingQty = FormatNumber(CDbl(recSet.Fields("AltPenQty").Value), 2)
                    End If

                End If


                ' With item 19 set, only rows with pending above 0 are shown. A pending of 0, a
                ' negative pending or a NULL pending drops the record, and its adjustment rows
                ' with it.
                If ReportFilters.Item(19) = "Y" Then
                    If PendingQty > 0 Then MkeDataRow = True
                Else
                    MkeDataRow = True
                End If

                If MkeDataRow = True Then


                    ' The row date follows the same calendar rule as the header range.
                    If AppGlobals.Comp_CompanyDateType = CalenderType_AD Then
                        listdata(i) = ConvertDate_ForDisplay(CDate(recSet.Fields("dated").Value))
                    Else
                        listdata(i) = Format(recSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1

                    ' A NULL voucher number leaves its cell blank, but i still moves on. The same
                    ' holds for every optional field below, so later values keep their columns.
                    If IsDBNull(recSet.Fields("vchno").Value) = False Then
                        listdata(i) = Trim(recSet.Fields("vchno").Value)
                    End If
                    i = i + 1

                    If ReportFilters.Item(21) = "Y" Then
                        If IsDBNull(recSet.Fields("jobid").Value) = False Then
                            listdata(i) = recSet.Fields("jobid").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("duedated").Value) = False Then
                            listdata(i) = recSet.Fields("duedated").Value
                        End If
                        i = i + 1
                    End If
                    If ReportFilters.Item(22) = "Y" Then
                        If IsDBNull(recSet.Fields("trackingid").Value) = False Then
                            listdata(i) = recSet.Fields("trackingid").Value
                        End If
                        i = i + 1
                    End If
                    If IsDBNull(recSet.Fields("PartyName2").Value) = False Then
                        listdata(i) = recSet.Fields("PartyName2").Value
                    End If
                    i = i + 1
                    If IsDBNull(recSet.Fields("PartyName").Value) = False Then
                        listdata(i) = recSet.Fields("PartyName").Value
                    End If
                    i = i + 1
                    If IsDBNull(recSet.Fields("ItemName").Value) = False Then
                        listdata(i) = recSet.Fields("ItemName").Value
                    End If
                    i = i + 1
                    If IsDBNull(recSet.Fields("UnitName").Value) = False Then
                        listdata(i) = recSet.Fields("UnitName").Value
                    End If
                    i = i + 1

                    ' In "All" mode the six cells are the main quantity, cleared and pending, then
                    ' the alternate three. Cleared values are the Adj sums negated, so negative
                    ' adjustments show as positive.
                    If ReportFilters.Item(16) = "All" Then
                        If IsDBNull(recSet.Fields("MActQty").Value) = False Then
                            listdata(i) = FormatDecimal(recSet.Fields("MActQty").Value, 2)
                            ' A blank footer slot starts at 0, and each cell's value is added to
                            ' the slot of the same index, so slot i always belongs to column i.
                            ' Example: three rows with quantities 10, 20 and 5 leave 35 in that
                            ' column's slot.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("MActQty").Value), 2)
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("MAdjQty").Value) = False Then
                            listdata(i) = FormatDecimal(recSet.Fields("MAdjQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("MAdjQty").Value * -1), 2)

                        End If
                        i = i + 1
                        listdata(i) = FormatDecimal(PendingQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + PendingQty, 2)
                        i = i + 1

                        If IsDBNull(recSet.Fields("altActQty").Value) = False Then

                            listdata(i) = FormatDecimal(CDbl(recSet.Fields("altActQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("altActQty").Value), 2)

                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("AltAdjQty").Value) = False Then

                            listdata(i) = FormatDecimal(recSet.Fields("AltAdjQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("AltAdjQty").Value * -1), 2)
                        End If
                        i = i + 1

                        ' PendingQty now takes the alternate pending value. In "All" mode the
                        ' price below and the red-colour test therefore use the alternate pending
                        ' figure, while the item 19 test above used the main one.
                        PendingQty = FormatNumber(CDbl(recSet.Fields("altPenQty").Value), 2)
                        listdata(i) = FormatDecimal(PendingQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + PendingQty, 2)
                        i = i + 1
                    ElseIf ReportFilters.Item(16) = "Main" Then
                        If IsDBNull(recSet.Fields("MActQty").Value) = False Then
                            listdata(i) = FormatDecimal(recSet.Fields("MActQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("MActQty").Value), 2)
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("MAdjQty").Value) = False Then
                            listdata(i) = FormatDecimal(recSet.Fields("MAdjQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("MAdjQty").Value * -1), 2)
                        End If
                        i = i + 1
                        listdata(i) = FormatDecimal(PendingQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + PendingQty, 2)
                        i = i + 1

                    ElseIf ReportFilters.Item(16) = "Alternate" Then
                        If IsDBNull(recSet.Fields("altActQty").Value) = False Then
                            listdata(i) = FormatDecimal(CDbl(recSet.Fields("altActQty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("altActQty").Value), 2)

                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("AltAdjQty").Value) = False Then
                            listdata(i) = FormatDecimal(recSet.Fields("AltAdjQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(recSet.Fields("AltAdjQty").Value * -1), 2)
                        End If
                        i = i + 1
                        ' In "Alternate" mode PendingQty already holds the alternate pending from
                        ' above. This line only refreshes it when the value is not NULL.
                        If IsDBNull(recSet.Fields("altPenQty").Value) = False Then PendingQty = FormatNumber(CDbl(recSet.Fields("altPenQty").Value), 2)
                        listdata(i) = FormatDecimal(PendingQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + PendingQty, 2)
                        i = i + 1
                    End If
                    ' The amount is the issue amount less the size of the adjusted amount: a
                    ' positive MadjAmt is negated and a negative one is added as it is. Example:
                    ' MActAmt 1000 with MadjAmt 300 or -300 gives 700 either way.
                    If ReportFilters.Item(17) = "Y" Then
                        Dim TempVar1 As Double = 0
                        If IsDBNull(recSet.Fields("MActAmt").Value) = False Then TempVar1 = recSet.Fields("MActAmt").Value
                        If IsDBNull(recSet.Fields("MadjAmt").Value) = False Then
                            If recSet.Fields("MadjAmt").Value > 0 Then
                                TempVar1 = TempVar1 + (recSet.Fields("MadjAmt").Value * -1)
                            End If
                            If recSet.Fields("MadjAmt").Value < 0 Then
                                TempVar1 = TempVar1 + recSet.Fields("MadjAmt").Value
                            End If
                        End If
                        ' Price is the amount over the current PendingQty, and a zero pending
                        ' shows 0.00 instead of dividing. Example: an amount of 700 over a pending
                        ' of 65 gives about 10.77.
                        If PendingQty <> 0 Then
                            listdata(i) = FormatDecimal(TempVar1 / PendingQty, 2)
                        Else
                            listdata(i) = FormatDecimal(0, 2)
                        End If
                        i = i + 1

                        listdata(i) = FormatDecimal(TempVar1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + TempVar1, 2)
                        i = i + 1
                    End If

                    ' This uses the same flag as the Process header, so the column exists exactly
                    ' when this cell is written.
                    If FeatureFlags.EnableProcessManagement Then
                        If IsDBNull(recSet.Fields("Processname").Value) = False Then
                            listdata(i) = recSet.Fields("Processname").Value
                        End If
                        i = i + 1
                    End If

                    ' The adjustment block is left blank on the issue row, and these writes only
                    ' move i on, since the array was already blanked for this record. i passes
                    ' four slots, two more when prices are on, and then one for remarks.
                    If ReportFilters.Item(18) = "Y" Then
                        listdata(i) = ""
                        i = i + 1
                        listdata(i) = ""
                        i = i + 1
                        listdata(i) = ""
                        i = i + 1
                        listdata(i) = ""
                        i = i + 1
                        If ReportFilters.Item(17) = "Y" Then
                            listdata(i) = ""
                            i = i + 1
                            listdata(i) = ""
                            i = i + 1
                        End If
                        listdata(i) = ""
                        i = i + 1
                    End If

                    ' Op values are copied as returned, and a NULL leaves its cell blank.
                    If ReportFilters.Item(23) = "Y" Then
                        If IsDBNull(recSet.Fields("opp1").Value) = False Then
                            listdata(i) = recSet.Fields("opp1").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp2").Value) = False Then
                            listdata(i) = recSet.Fields("opp2").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp3").Value) = False Then
                            listdata(i) = recSet.Fields("opp3").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp4").Value) = False Then
                            listdata(i) = recSet.Fields("opp4").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp5").Value) = False Then
                            listdata(i) = recSet.Fields("opp5").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp6").Value) = False Then
                            listdata(i) = recSet.Fields("opp6").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp7").Value) = False Then
                            listdata(i) = recSet.Fields("opp7").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp8").Value) = False Then
                            listdata(i) = recSet.Fields("opp8").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp9").Value) = False Then
                            listdata(i) = recSet.Fields("opp9").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp10").Value) = False Then
                            listdata(i) = recSet.Fields("opp10").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp11").Value) = False Then
                            listdata(i) = recSet.Fields("opp11").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp12").Value) = False Then
                            listdata(i) = recSet.Fields("opp12").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp13").Value) = False Then
                            listdata(i) = recSet.Fields("opp13").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp14").Value) = False Then
                            listdata(i) = recSet.Fields("opp14").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp15").Value) = False Then
                            listdata(i) = recSet.Fields("opp15").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp16").Value) = False Then
                            listdata(i) = recSet.Fields("opp16").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp17").Value) = False Then
                            listdata(i) = recSet.Fields("opp17").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp18").Value) = False Then
                            listdata(i) = recSet.Fields("opp18").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp19").Value) = False Then
                            listdata(i) = recSet.Fields("opp19").Value
                        End If
                        i = i + 1
                        If IsDBNull(recSet.Fields("opp20").Value) = False Then
                            listdata(i) = recSet.Fields("opp20").Value
                        End If
                        i = i + 1

                    End If
                    ' CallToAddTotals receives the finished array and the row's target-location
                    ' code before the row is added. The same call with the same code is made for
                    ' each adjustment row.
                    Call CallToAddTotals(MastList, listdata, 0, 1, 1, 1, recSet.Fields("masterCode2").Value)

                    ' The ListViewItem takes listdata in slot order, with the first slot as the
                    ' item text and the rest as subitems.
                    Dim ItemX As New ListViewItem(listdata)

                    ' Rows with nothing pending, meaning 0 or less, are drawn in red.
                    If PendingQty <= 0 Then ItemX.ForeColor = Color.Red

                    ' The Tag is a semicolon list: "InternalChallanDetailed", the names of the
                    ' target location, item, source location and process, the refcode, then filter
                    ' items 12 to 24, each followed by a semicolon. That makes 19 fields, and
                    ' splitting on ";" gives a 20th empty one.
                    ItemX.Tag = "InternalChallanDetailed;" & MasterData.MasterCode2Name(recSet.Fields("mastercode2").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("mastercode1").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("mastercode3").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("processid").Value) & ";" & recSet.Fields("refcode").Value & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(16) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & ReportFilters.Item(19) & ";" & ReportFilters.Item(20) & ";" & ReportFilters.Item(21) & ";" & ReportFilters.Item(22) & ";" & ReportFilters.Item(23) & ";" & ReportFilters.Item(24) & ";"
                    MastList.Items.Add(ItemX)

                    Dim sStr2 As String
                    ' The refcode's method 2 lines are grouped by date, voucher type, voucher
                    ' number and remarks, and each group becomes a red row. These rows are added
                    ' right after their issue row, so each issue row is followed by its own
                    ' adjustments.
                    If ReportFilters.Item(18) = "Y" Then
                        sStr2 = "select dated,vchtype,vchno,sum(v3) as qty,sum(v8) as altqty,sum(v13) as subqty,sum(v17) as Wqty,sum(v15) as amt,remarks"
                        ' The refcode is spliced in from the current issue record, so the query
                        ' sees only that issue's adjustments.
                        sStr2 = sStr2 & " from vchjobdetails where method=2  and refcode=" & recSet.Fields("refcode").Value & " and rectype in (801) "
                        sStr2 = sStr2 & " group by dated,vchtype,vchno,remarks"
                        ' Runs once for each shown issue row, so item 18 adds one query per row.
                        recSet2 = QueryExecutor.RunSqlQueryReturn(sStr2, 1)
                        Do While Not recSet2.EOF
                            ' listdata is not cleared here. The blank writes below cover the slots
                            ' before the adjustment values, and any slot none of them reaches
                            ' keeps what the issue row or the previous adjustment row left in it.
                            i = 0
                            listdata(i) = ""
                            i = i + 1
                            listdata(i) = ""
                            i = i + 1
                            If ReportFilters.Item(21) = "Y" Then
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                            End If
                            If ReportFilters.Item(22) = "Y" Then
                                listdata(i) = ""
                                i = i + 1
                            End If
                            listdata(i) = ""
                            i = i + 1
                            listdata(i) = ""
                            i = i + 1
                            listdata(i) = ""
                            i = i + 1
                            listdata(i) = ""
                            i = i + 1

                            ' These blanks step i over the quantity block: six slots for "All" and
                            ' three for "Main" or "Alternate", the same counts the issue row used.
                            If ReportFilters.Item(16) = "All" Then
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                            ElseIf ReportFilters.Item(16) = "Main" Then
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                            ElseIf ReportFilters.Item(16) = "Alternate" Then
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                            End If

                            If ReportFilters.Item(17) = "Y" Then
                                listdata(i) = ""
                                i = i + 1
                                listdata(i) = ""
                                i = i + 1
                            End If
                            listdata(i) = ""
                            i = i + 1

                            ' The adjustment date follows the same calendar rule as the issue row.
                            If AppGlobals.Comp_CompanyDateType = CalenderType_AD Then
                                listdata(i) = ConvertDate_ForDisplay(CDate(recSet2.Fields("dated").Value))
                            Else
                                listdata(i) = Format(recSet2.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            i = i + 1

                            If IsDBNull(recSet2.Fields("vchno").Value) = False Then
                                ' The voucher cell joins the voucher type's short name and the
                                ' voucher number with " ; ". With a NULL number, the slot keeps
                                ' its earlier content.
                                listdata(i) = MasterData.Vchtype2ShortName(recSet2.Fields("vchtype").Value) & " ; " & Trim(recSet2.Fields("vchno").Value)
                            End If
                            i = i + 1

                            Dim AdjQty As Double = 0
                            Dim AdjAltQty As Double = 0
                            ' Adjusted quantities are negated, so negative method 2 sums show as
                            ' positive; a group with qty -30 shows 30.00. In "Alternate" mode
                            ' AdjQty stays 0.
                            If ReportFilters.Item(16) = "All" Then
                                If IsDBNull(recSet2.Fields("qty").Value) = False Then
                                    AdjQty = CDbl(FormatDecimal(recSet2.Fields("qty").Value * -1, 2))
                                End If
                                listdata(i) = FormatDecimal(AdjQty, 2)
                                i = i + 1
                                If IsDBNull(recSet2.Fields("altqty").Value) = False Then
                                    AdjAltQty = CDbl(FormatDecimal(recSet2.Fields("altqty").Value * -1, 2))
                                End If
                                listdata(i) = FormatDecimal(AdjAltQty, 2)
                                i = i + 1
                            ElseIf ReportFilters.Item(16) = "Main" Then
                                If IsDBNull(recSet2.Fields("qty").Value) = False Then
                                    AdjQty = CDbl(FormatDecimal(recSet2.Fields("qty").Value * -1, 2))
                                End If
                                listdata(i) = FormatDecimal(AdjQty, 2)
                                i = i + 1
                            ElseIf ReportFilters.Item(16) = "Alternate" Then
                                If IsDBNull(recSet2.Fields("altqty").Value) = False Then
                                    AdjAltQty = CDbl(FormatDecimal(recSet2.Fields("altqty").Value * -1, 2))
                                End If
                                listdata(i) = FormatDecimal(AdjAltQty, 2)
                                i = i + 1
                            End If
                            ' The main adjusted quantity is added to the footer slot that follows
                            ' the quantity cells, and i moves past that slot without writing its
                            ' cell. In "Alternate" mode this adds 0.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + AdjQty, 2)
                            i = i + 1

                            Dim WasteQty As Double = 0
                            ' Waste is shown as stored, not negated. It appears only when both the
                            ' standard wastage and the manufacturing flags are on, the same test
                            ' the header uses.
                            If FeatureFlags.udtInvManufFeatureDet.EnableStandardWastage And FeatureFlags.EnableManufactureFeatures Then
                                If IsDBNull(recSet2.Fields("Wqty").Value) = False Then
                                    WasteQty = CDbl(FormatDecimal(recSet2.Fields("Wqty").Value, 2))
                                End If
                                listdata(i) = FormatDecimal(WasteQty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + WasteQty, 2)
                                i = i + 1
                            End If

                            ' AdjAmt is always 0 or negative: a positive amt is negated, a
                            ' negative one is kept, and 0 or NULL leaves 0. With amt 300 and
                            ' AdjQty 30 the price is -300 / 30 = -10.00, and with AdjQty 0 the
                            ' price shows 0.00.
                            If ReportFilters.Item(17) = "Y" Then
                                Dim AdjAmt As Double = 0
                                If IsDBNull(recSet2.Fields("amt").Value) = False Then
                                    If recSet2.Fields("amt").Value > 0 Then
                                        AdjAmt = recSet2.Fields("amt").Value * -1
                                    End If
                                    If recSet2.Fields("amt").Value < 0 Then
                                        AdjAmt = recSet2.Fields("amt").Value
                                    End If
                                End If
                                If AdjQty <> 0 Then
                                    listdata(i) = FormatDecimal(AdjAmt / AdjQty, 2)
                                Else
                                    listdata(i) = FormatDecimal(0, 2)
                                End If
                                i = i + 1
                                listdata(i) = FormatDecimal(AdjAmt, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + AdjAmt, 2)
                                i = i + 1
                            End If

                            ' Remarks is one of the grouping columns, so adjustments on one
                            ' voucher that have different remarks give separate rows.
                            If IsDBNull(recSet2.Fields("remarks").Value) = False Then
                                listdata(i) = recSet2.Fields("remarks").Value
                            End If
                            i = i + 1

                            If ReportFilters.Item(23) = "Y" Then
                                ' For the Op columns, OtherInfoSettings.OptFld sets how many blank
                                ' slots are passed: one per count, for cases 1 to 20. Any other
                                ' value passes none.
                                Select Case OtherInfoSettings.OptFld
                                    Case 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 2
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 3
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 4
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 5
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 6
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 7
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 8
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 9
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 10
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 11
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 12
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 13
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 14
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 15
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 16
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 17
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 18
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 19
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                    Case 20
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                        listdata(i) = ""
                                        i = i + 1
                                End Select
                            End If

                            Call CallToAddTotals(MastList, listdata, 0, 1, 1, 1, recSet.Fields("masterCode2").Value)

                            Dim ItemX2 As New ListViewItem(listdata)
                            ' The adjustment row's Tag is built from the issue record's fields, so
                            ' it is identical to its issue row's Tag.
                            ItemX2.Tag = "InternalChallanDetailed;" & MasterData.MasterCode2Name(recSet.Fields("mastercode2").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("mastercode1").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("mastercode3").Value) & ";" & MasterData.MasterCode2Name(recSet.Fields("processid").Value) & ";" & recSet.Fields("refcode").Value & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(16) & ";" & ReportFilters.Item(17) & ";" & ReportFilters.Item(18) & ";" & ReportFilters.Item(19) & ";" & ReportFilters.Item(20) & ";" & ReportFilters.Item(21) & ";" & ReportFilters.Item(22) & ";" & ReportFilters.Item(23) & ";" & ReportFilters.Item(24) & ";"
                            ' Adjustment rows are always red, whatever their quantities.
                            ItemX2.ForeColor = Color.Red
                            MastList.Items.Add(ItemX2)

                            ' This advances only the adjustment recordset. The issue recordset
                            ' moves on after all of its adjustments have been added.
                            recSet2.MoveNext()
                        Loop

                    End If


                End If
                ' Records dropped by the item 19 test also advance here, so the progress count
                ' still covers them.
                recSet.MoveNext()
            End While
        End If

        ' Both branches end here: EndUpdate runs, both flags are set True, the progress bar is
        ' hidden and DoEvents lets pending window messages run. On the abort path these steps
        ' repeat what that branch has already done.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
