' Builds the job work out statement in a ListView from a positional filter list. It sets the
' columns, the header captions and one SQL query over vchjobdetails, then turns each issue line
' into a main row of issued, cleared and pending quantity, with optional price, amount, process
' and Op values. When adjustment detail is on, each main row is followed by red rows read by a
' second query, one per grouped method-2 entry with the same refcode. Three things must stay in
' step: the column order, the cell order of both row kinds, and the indices of Throw_Total_Footer,
' which holds running totals per column. The load shares MainModule.gAppState.reportAbort,
' tmpentercnt and ReportRowCounter with the rest of the program, and the ByRef ReportReload flag
' makes a second call with RefreshReport checked act as a cancel.
Partial Public Class JobWorkRepModule

#Region "Job Work Module Reports"

    ''' <summary>
    ''' ReportFilters is read by position. Slots 0–2 hold the account mode and names, 3–5 the item
    ''' mode and names, 6–7 the from and to dates, 8 the master1 column used for the item name, 9
    ''' the unit caption, and 16–18 the process mode and names. Slots 10 (price and amount), 11
    ''' (adjustment rows), 12 (pending lines only), 13 (hand-off to JobWorkOutParaStatement), 14
    ''' (job id and due date), 15 (tracking id) and 19 (Op1–Op20) are "Y" switches. Index 19 is
    ''' read, so the list must hold at least 20 entries.
    ''' </summary>
    Public Sub loadJobWorkOutStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When a load has already been marked and the refresh box is checked, this call cancels
        ' instead of loading. It raises reportAbort, which the row loop below tests before each
        ' record, and hides the progress bar. Nothing is queried, and control then drops to the
        ' shared tail at the end of the method.
        If RefreshReport.Checked = True And ReportReload = True Then
            MainModule.gAppState.tmpentercnt = True
            MainModule.gAppState.reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending window messages so the hidden progress bar is repainted before the
            ' method returns.
            Application.DoEvents()
        Else
            ' The flag is marked before any work is done, so a later call with RefreshReport
            ' checked takes the cancel branch above. ReportReload is ByRef, so the caller's own
            ' variable carries the mark between calls.
            ReportReload = True
            LableHading.Text = "Job Work Out Statements"
            ' Items and columns are both cleared because the column set depends on the switches
            ' and may differ from the previous run's layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' This method never resets Throw_Total_Footer. It only seeds blank entries with 0 and
            ' adds to them, so totals build on whatever the entries hold after this call, and a
            ' non-blank entry that is not numeric would fail in CDbl.
            Call MainModule.su(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' With switch 13 on, column setup goes to JobWorkOutParaStatement with the same
            ' arguments. Only the column block below is skipped: the header captions, the query
            ' and the row fill that follow still run afterwards against the same list.
            If ReportFilters(13) = "Y" Then
                JobWorkOutParaStatement(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
            Else
                ' The order here fixes the index of every cell. Both row builders below advance
                ' ListCount in exactly this order and skip the same optional groups, and
                ' Throw_Total_Footer uses the same index. Adding, removing or reordering a column
                ' needs the matching change in the main row, the detail row and the blank padding
                ' each one writes.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
                If ReportFilters(14) = "Y" Then
                    MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters(15) = "Y" Then
                    MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
                End If
                ' Party, Item and Unit show the PartyName, ItemName and UnitName lookups from the
                ' query. Qty., Cleared Qty and Pending Qty show the MActQty, MAdjQty and MPenQty
                ' sums.
                MastList.Columns.Add("Party", 220, HorizontalAlignment.Left)
                MastList.Columns.Add("Item", 220, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ' Switch 10 adds Price and Amount here and Adj. Price and Adj. Amount in the
                ' adjustment group further down. The row code tests the same switch in both
                ' places.
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' This column depends on a company setting rather than a filter. The row code
                ' reads the same flag, so the cell appears only when the column does.
                If gcompinfo.EnableProcessManagement Then
                    MastList.Columns.Add("Process", 220, HorizontalAlignment.Left)
                End If
                ' Main rows leave every column of this adjustment group blank. Each detail row
                ' fills the group and leaves all columns to its left blank, so one adjustment
                ' reads under its issue line.
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    ' Waste Qty needs both company flags. The same combined test guards the blank
                    ' cell in the main row and the filled cell in the detail row.
                    If gcompinfo.udtInvManufFeatureDet.EnableStandardWastage And gcompinfo.EnableManufactureFeatures Then
                        MastList.Columns.Add("Waste Qty", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(10) = "Y" Then
                        MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
                End If
                ' All twenty Op columns are added whatever gOtherInfo.OptFld holds. Main rows fill
                ' all twenty from opp1 to opp20, while detail rows leave them empty.
                If ReportFilters(19) = "Y" Then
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

            ' Runs after the column set is final, since the columns are already in place when it
            ' is called.
            MainModule.SetListViewColor(MastList)

            ' Each mode is tested separately with no Else. A mode outside these five leaves the
            ' caption's text as it was before this method ran.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Accounts"
            End If

            If ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Accounts"
            End If

            If ReportFilters(0) = "GROUP" Then
                ' GROUP shows the group name from slot 1, while ONE and CATEGORY both show slot 2,
                ' so slot 2 holds either an account name or a category name depending on the mode.
                Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
            End If

            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            End If

            If ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            End If

            ' Item captions follow the same pattern: slot 4 holds the group name, and slot 5 holds
            ' the item or category name.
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

            ' The unit caption only repeats slot 9. The query never filters on it, and it travels
            ' on in each row's Tag.
            Lbl_Header4.Text = "Unit : " & ReportFilters(9) & ""


            ' Company setting COMPANY_DATE_TYPE_AD routes dates through MainModule.cdtfo. Any
            ' other setting uses a fixed dd-MM-yyyy pattern. The row Date columns make the same
            ' choice.
            If MainModule.gAppState.Comp_CompanyDateType = MainModule.COMPANY_DATE_TYPE_AD Then
                Lbl_Header5.Text = "From : " & MainModule.cdtfo(CDate(ReportFilters(6))) & " To : " & MainModule.cdtfo(CDate(ReportFilters(7)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' The array has 41 slots (0–40), exactly the widest row. That row has 21 cells when
            ' every optional group before Op1 is on (2+2+1+6+2+1+3+1+2+1), plus 20 Op cells. One
            ' more column anywhere would need a larger array.
            Dim ListArray(40) As String
            Dim Str, str1 As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Holds the adjustment rows of one refcode. It is reassigned by each detail query
            ' inside the main loop.
            Dim rs1 As New ADODB.Recordset

            ' The outer query reads issue lines of vchjobdetails and wraps them as derived table
            ' v. The closing clause then sorts them by dated, vchno and vchcode.
            Str = "select * from (select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid "
            ' This lookup and the others below are scalar subqueries on master1 by code. A NULL
            ' code gives a NULL name, which the row code leaves blank.
            Str = Str & " ,processid,duedated,(select name from master1 where code=vchjobdetails.processid) as Processname"
            ' Slot 8 is spliced in as a column name of master1, so it must name a real column
            ' there. The Item cell shows that column's value for the item code.
            Str = Str & " ,mastercode1,(select " & ReportFilters(8) & "  from master1 where code=vchjobdetails.mastercode1) as ItemName,"
            ' The twenty opp subqueries are scalar, so vchotherinfo may hold at most one row per
            ' vchcode. They are fetched whether or not switch 19 shows them. A voucher without a
            ' vchotherinfo row yields NULLs, which stay blank in the grid.
            Str = Str & "  (select op1 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp1,"
            Str = Str & "  (select op2 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp2,"
            Str = Str & "  (select op3 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp3,"
            Str = Str & "  (select op4 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp4,"
            Str = Str & "  (select op5 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp5,"
            Str = Str & "  (select op6 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp6,"
            Str = Str & "  (select op7 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp7,"
            Str = Str & "  (select op8 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp8,"
            Str = Str & "  (select op9 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp9,"
            Str = Str & "  (select op10 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp10,"
            Str = Str & "  (select op11 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp11,"
            Str = Str & "  (select op12 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp12,"
            Str = Str & "  (select op13 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp13,"
            Str = Str & "  (select op14 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp14,"
            Str = Str & "  (select op15 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp15,"
            Str = Str & "  (select op16 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp16,"
            Str = Str & "  (select op17 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp17,"
            Str = Str & "  (select op18 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp18,"
            Str = Str & "  (select op19 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp19,"
            Str = Str & "  (select op20 from vchotherinfo as v where v.vchcode=vchjobdetails.vchcode) as opp20"
            Str = Str & " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            ' The unit name comes from the code stored in v2 of the same line.
            Str = Str & " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' MActQty totals v3 over every issue line sharing this line's refcode, not only this
            ' line. Issue lines with the same refcode therefore all show the same refcode-wide
            ' figure.
            Str = Str & " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (801))  as MActQty"
            ' MAdjQty totals v3 minus v17 over the method-2 lines of the refcode. If either SUM is
            ' NULL, for example when there are no method-2 lines, the addition gives NULL, and the
            ' row code then shows nothing under Cleared Qty.
            Str = Str & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (801))  as MAdjQty"
            ' MPenQty runs the same sum over methods 1 and 2 together. Take an issue line with v3
            ' 100 and v17 0, plus one method-2 line with v3 -60 and v17 5. That gives MActQty 100,
            ' MAdjQty -65 and MPenQty 35, so the grid shows Qty 100, Cleared Qty 65 and Pending
            ' Qty 35.
            Str = Str & " ,(select sum(vjd.v3)+sum(vjd.v17*-1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (801))  as MPenQty"
            ' MActAmt and MadjAmt total v15 per refcode for issue lines and method-2 lines. The
            ' Price and Amount cells later combine them with MPenQty.
            Str = Str & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (801))  as MActAmt"
            Str = Str & " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (801))  as MadjAmt"
            ' The base filter keeps only method-1 lines of vchtype 11 or 39. Together with rectype
            ' 801 below, this defines the issue lines that become main rows.
            Str = Str & "  from vchjobdetails where vchtype in (11,39) and method=1  "

            ' The two dates are inserted without quotes, so the text returned by FormatDateTime
            ' must already be a form the database reads as a date. Both ends of the range are
            ' inclusive.
            Str = Str & " and dated>=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(7)), 0, False) & " "
            Str = Str & " and rectype in (801)"

            ' The item filter is appended according to slot 3. ALL adds nothing, and a value
            ' outside the five modes also adds nothing.
            If ReportFilters(3) = "ALL" Then
                Str = Str & ""
            End If
            If ReportFilters(3) = "GROUP" Then
                ' The text from MainModule.SF sits directly before "-1" inside the IN list. It
                ' therefore has to be empty or end in a comma for the list to parse, and the -1
                ' keeps the list from ever being empty.
                Str = Str & " and  mastercode1 in (select code from master1 where parentgrp in (" & MainModule.SF(ReportFilters(4)) & "-1))"
            End If
            If ReportFilters(3) = "ONE" Then
                ' The item code is looked up by name through MasterData.MasterName2Code and
                ' appended as a bare number. Each lookup in this query passes its own second
                ' argument for the kind of master being searched.
                Str = Str & " and mastercode1 = " & MasterData.MasterName2Code(CStr(ReportFilters(5)), 6, 0) & ""
            End If
            If ReportFilters(3) = "SELECTED" Then
                ' SELECTED splices AppGlobals.TempSelectedItem in as it stands. It must be a
                ' non-empty, comma-separated list of codes, because "in ( )" does not parse.
                Str = Str & " and mastercode1 in ( " & MainModule.gAppState.TempSelectedItem & ") "
            End If
            If ReportFilters(3) = "CATEGORY" Then
                ' CATEGORY keeps items listed in mastercategory under the category whose name is
                ' in slot 5.
                Str = Str & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(CStr(ReportFilters(5)), 121, 0) & "))"
            End If

            ' The account filter on mastercode2 mirrors the item filter. ALL and any unrecognised
            ' mode add nothing.
            If ReportFilters(0) = "ALL" Then
                Str = Str & ""
            End If
            If ReportFilters(0) = "GROUP" Then
                ' Only masters with mastertype 2 under the listed parent groups qualify. The
                ' Ledger2Groups text sits before "-1" in the same way as the item group list
                ' above.
                Str = Str & " and mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & MainModule.Ledger2Groups(CStr(ReportFilters(1)), False) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                Str = Str & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                ' TempSelectedAccount is spliced in the same way as TempSelectedItem, so it too
                ' must be a non-empty, comma-separated list of codes.
                Str = Str & " and mastercode2 in (" & MainModule.gAppState.TempSelectedAccount & ")"
            End If
            If ReportFilters(0) = "CATEGORY" Then
                Str = Str & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & "))"
            End If

            ' The process filter reads slot 16. GROUP keeps processes whose parent group matches
            ' the name in slot 17, ONE keeps the single process named in slot 18, and anything
            ' else adds no condition.
            If ReportFilters(16) = "ALL" Then
                Str = Str & ""
            End If
            If ReportFilters(16) = "GROUP" Then
                Str = Str & " and processid in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(17)), 207, 0) & "))"

            End If
            If ReportFilters(16) = "ONE" Then
                Str = Str & " and processid=" & MasterData.MasterName2Code(CStr(ReportFilters(18)), 206, 0) & ""
            End If
            ' Closes derived table v. Sorting here makes rows of one date appear by voucher
            ' number, then by voucher code.
            Str = Str & " ) as v order by dated,vchno,vchcode "

            Dim rs2 As New ADODB.Recordset
            ' rs2 drives the main loop. Its RecordCount is also the divisor for the progress bar
            ' below.
            rs2 = gQueryExec.RunSqlQueryReturn(Str, 1)

            ' ReportRowCounter is a MainModule field shared with other code. It starts at 1 so
            ' that the first record already shows progress.
            MainModule.ReportRowCounter = 1
            ' Pairs with EndUpdate in the shared tail, so the list redraws once after all rows are
            ' added.
            MastList.BeginUpdate()
            Dim ListCount As Integer
            ListCount = 0
            Dim penqty As Double
            ' pendingerror decides whether the current issue line is shown at all. It is reset for
            ' every record.
            Dim pendingerror As Boolean = False
            While Not rs2.EOF
                ' This method never sets reportAbort to False. A caller must clear it before a
                ' load, or the loop leaves on the first record and the grid keeps only its
                ' columns.
                If MainModule.gAppState.reportAbort = True Then
                    Exit While
                End If
                ' The value is the counter as a share of the record count. With 4 records the bar
                ' reads 25, 50, 75 and 100, because the counter is raised only after this
                ' assignment.
                PrgressBar.Value = (MainModule.ReportRowCounter / rs2.RecordCount) * 100

                MainModule.ReportRowCounter = MainModule.ReportRowCounter + 1


                Dim ij As Integer

                ' Every slot is blanked for each main row. The row builder only writes non-NULL
                ' fields and the detail rows reuse the array, so no value from the previous record
                ' can carry over.
                For ij = 0 To 40
                    ListArray(ij) = ""
                Next

                ListCount = 0

                penqty = 0
                pendingerror = False

                ' A NULL MPenQty leaves penqty at 0. The value passes through FormatNumber with 2
                ' places before being stored back as a Double.
                If Not IsDBNull(rs2.Fields("MPenQty").Value) Then
                    penqty = FormatNumber(CDbl(rs2.Fields("MPenQty").Value), 2)
                End If
                ' With switch 12 on, only lines whose pending quantity is above zero are shown: a
                ' penqty of 0 or -2 hides the line and its adjustments. With the switch off, every
                ' line is shown.
                If ReportFilters(12) = "Y" Then
                    If penqty > 0 Then
                        pendingerror = True
                    End If
                Else
                    pendingerror = True
                End If
                If pendingerror = True Then


                    ' Fills cell 0 with the voucher date in the same format choice as the header
                    ' range.
                    If MainModule.gAppState.Comp_CompanyDateType = MainModule.COMPANY_DATE_TYPE_AD Then
                        ListArray(ListCount) = MainModule.cdtfo(CDate(rs2.Fields("dated").Value))
                    Else
                        ListArray(ListCount) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ListCount = ListCount + 1

                    If Not IsDBNull(rs2.Fields("vchno").Value) Then
                        ListArray(ListCount) = Trim(rs2.Fields("vchno").Value)
                    End If
                    ListCount = ListCount + 1

                    ' Job Id and Due Date take two cells only when switch 14 is on. The due date
                    ' is shown as the field's default text conversion, not through the company
                    ' date format used for the voucher date.
                    If ReportFilters(14) = "Y" Then
                        If Not IsDBNull(rs2.Fields("jobid").Value) Then
                            ListArray(ListCount) = rs2.Fields("jobid").Value
                        End If
                        ListCount = ListCount + 1
                        If Not IsDBNull(rs2.Fields("duedated").Value) Then
                            ListArray(ListCount) = rs2.Fields("duedated").Value
                        End If
                        ListCount = ListCount + 1
                    End If

                    ' The Tracking ID cell exists only under switch 15, matching the column block.
                    If ReportFilters(15) = "Y" Then
                        If Not IsDBNull(rs2.Fields("trackingid").Value) Then
                            ListArray(ListCount) = rs2.Fields("trackingid").Value
                        End If
                        ListCount = ListCount + 1
                    End If


                    ' Party, Item and Unit are always present. Each index is advanced even when
                    ' its value is NULL, so later cells stay aligned with their columns.
                    If Not IsDBNull(rs2.Fields("PartyName").Value) Then
                        ListArray(ListCount) = rs2.Fields("PartyName").Value
                    End If
                    ListCount = ListCount + 1

                    If Not IsDBNull(rs2.Fields("ItemName").Value) Then
                        ListArray(ListCount) = rs2.Fields("ItemName").Value
                    End If
                    ListCount = ListCount + 1

                    If Not IsDBNull(rs2.Fields("UnitName").Value) Then
                        ListArray(ListCount) = rs2.Fields("UnitName").Value
                    End If
                    ListCount = ListCount + 1

                    If Not IsDBNull(rs2.Fields("MActQty").Value) Then
                        ' The footer entry at the same index as the cell is the column total. A
                        ' blank entry is seeded with 0 first so CDbl receives a number, and every
                        ' summed cell below repeats this pattern.
                        ListArray(ListCount) = gcf(CDbl(rs2.Fields("MActQty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                            Throw_Total_Footer(ListCount) = 0
                        End If
                        Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(rs2.Fields("MActQty").Value), 2)
                    End If
                    ListCount = ListCount + 1

                    If Not IsDBNull(rs2.Fields("MAdjQty").Value) Then
                        ' The refcode-wide adjustment sum is sign-flipped for display and for the
                        ' total, so an MAdjQty of -65 shows and adds as 65.
                        ListArray(ListCount) = gcf(CDbl(rs2.Fields("MAdjQty").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                            Throw_Total_Footer(ListCount) = 0
                        End If
                        Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(rs2.Fields("MAdjQty").Value * -1), 2)
                    End If
                    ListCount = ListCount + 1

                    ' Pending is always written, even when MPenQty was NULL and penqty stayed 0.
                    ' Every shown line therefore contributes to the Pending Qty total.
                    ListArray(ListCount) = gcf(penqty, 2)
                    If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                        Throw_Total_Footer(ListCount) = 0
                    End If
                    Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(penqty), 2)
                    ListCount = ListCount + 1

                    ' Amount is the issued value reduced by the size of the adjusted value:
                    ' MadjAmt is subtracted whether it is stored as 600 or -600. With MActAmt
                    ' 1000, either sign gives amt 400, and a MadjAmt of 0 or NULL changes nothing.
                    If ReportFilters(10) = "Y" Then
                        Dim amt As Double
                        amt = 0
                        If Not IsDBNull(rs2.Fields("MActAmt").Value) Then
                            amt = CDbl(rs2.Fields("MActAmt").Value)
                        End If
                        If Not IsDBNull(rs2.Fields("MadjAmt").Value) Then
                            If rs2.Fields("MadjAmt").Value > 0 Then
                                amt = amt + rs2.Fields("MadjAmt").Value * -1
                            End If
                            If rs2.Fields("MadjAmt").Value < 0 Then
                                amt = amt + (rs2.Fields("MadjAmt").Value)
                            End If
                        End If
                        ' Price is the remaining amount per pending unit, for example 400 / 35,
                        ' about 11.43. A pending quantity of zero shows 0 instead of dividing by
                        ' zero. Price is not totalled; Amount is.
                        If penqty <> 0 Then
                            ListArray(ListCount) = gcf((amt) / penqty, 2)
                        Else
                            ListArray(ListCount) = gcf(0, 2)
                        End If
                        ListCount = ListCount + 1
                        ListArray(ListCount) = gcf(amt, 2)
                        If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                            Throw_Total_Footer(ListCount) = 0
                        End If
                        Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(amt), 2)
                        ListCount = ListCount + 1
                    End If

                    If gcompinfo.EnableProcessManagement Then
                        If Not IsDBNull(rs2.Fields("Processname").Value) Then
                            ListArray(ListCount) = rs2.Fields("Processname").Value
                        End If
                        ListCount = ListCount + 1
                    End If

                    ' Blank cells fill the adjustment group on the main row so that the Op values
                    ' after it land under the Op headers. The count must match the columns that
                    ' switch 10 and the wastage flags added.
                    If ReportFilters(11) = "Y" Then
                        ListArray(ListCount) = ""
                        ListCount = ListCount + 1

                        ListArray(ListCount) = ""
                        ListCount = ListCount + 1

                        ListArray(ListCount) = ""
                        ListCount = ListCount + 1

                        If gcompinfo.udtInvManufFeatureDet.EnableStandardWastage And gcompinfo.EnableManufactureFeatures Then
                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1
                        End If

                        If ReportFilters(10) = "Y" Then
                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1
                        End If

                        ListArray(ListCount) = ""
                        ListCount = ListCount + 1
                    End If

                    ' Each opp value is copied when not NULL, and the index is advanced either
                    ' way. Twenty cells are always produced to match the twenty Op columns.
                    If ReportFilters(19) = "Y" Then
                        If Not IsDBNull(rs2.Fields("opp1").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp1").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp2").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp2").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp3").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp3").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp4").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp4").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp5").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp5").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp6").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp6").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp7").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp7").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp8").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp8").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp9").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp9").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp10").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp10").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp11").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp11").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp12").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp12").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp13").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp13").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp14").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp14").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp15").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp15").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp16").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp16").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp17").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp17").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp18").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp18").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp19").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp19").Value
                        End If
                        ListCount = ListCount + 1

                        If Not IsDBNull(rs2.Fields("opp20").Value) Then
                            ListArray(ListCount) = rs2.Fields("opp20").Value
                        End If
                        ListCount = ListCount + 1
                    End If


                    ' MainModule.ListView_Add receives the finished array and the party code of
                    ' this line.
                    MainModule.ListView_Add(MastList, ListArray, 0, 1, 1, 1, CLng(rs2.Fields("masterCode2").Value))
                    ' The item's subitems are created from the array's current strings. This is
                    ' why ListArray can be overwritten for the detail rows afterwards.
                    Dim ListItem As ListViewItem = New ListViewItem(ListArray)
                    ' Lines with no positive pending quantity, whether fully or over-cleared, are
                    ' drawn in red. They can appear only when switch 12 is off.
                    If penqty <= 0 Then
                        ListItem.ForeColor = Color.Red
                    End If
                    ' The Tag is a semicolon-separated record with a trailing semicolon, in this
                    ' order: marker text, party name, item name, process name, slots 6–10,
                    ' refcode, slot 15. The names are looked up from the codes on every row.
                    ListItem.Tag = "JobWorkOutStatementdet" & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("mastercode2").Value)) & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("mastercode1").Value)) & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("processid").Value)) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & rs2.Fields("refcode").Value & ";" & ReportFilters(15) & ";"
                    MastList.Items.Add(ListItem)

                    ' With switch 11 on, each shown issue line gets its own adjustment query. A
                    ' large statement therefore issues one extra query per visible row.
                    If ReportFilters(11) = "Y" Then
                        ' Method-2 lines of the refcode are grouped by date, voucher type, voucher
                        ' number and remarks. Two entries on one voucher with different remarks
                        ' produce two detail rows.
                        str1 = "select dated,vchtype,vchno,sum(v3) as qty,sum(v17) as Wqty,sum(v15) as amt,remarks"

                        ' The refcode is spliced in as a bare value from the current outer record.
                        str1 = str1 & " from vchjobdetails where method=2  and refcode=" & rs2.Fields("refcode").Value & " and rectype in (801) "
                        str1 = str1 & " group by dated,vchtype,vchno,remarks"

                        rs1 = gQueryExec.RunSqlQueryReturn(str1, 1)

                        ' There is no abort check inside this loop. A cancel takes effect only at
                        ' the next issue line, after all adjustments of the current one are added.
                        While Not rs1.EOF

                            ' Only the index is reset, not the array. Every slot up to Remarks is
                            ' overwritten below, and with switch 19 on the loop after the Op
                            ' padding blanks the rest, so nothing from the main row shows.
                            ListCount = 0

                            ' Blank cells cover Date, Vch. No. and the optional job and tracking
                            ' columns. Their count must match the column block for the same
                            ' switches.
                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1


                            If ReportFilters(14) = "Y" Then
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                            End If


                            ' Six blanks cover Party, Item, Unit, Qty., Cleared Qty and Pending
                            ' Qty. The optional Price/Amount and Process blanks follow.
                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            ListArray(ListCount) = ""
                            ListCount = ListCount + 1

                            If ReportFilters(10) = "Y" Then
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                            End If


                            If gcompinfo.EnableProcessManagement Then
                                ListArray(ListCount) = ""
                                ListCount = ListCount + 1
                            End If

                            ' The adjustment's own date fills the second Date column, which sits
                            ' at the start of the adjustment group.
                            If MainModule.gAppState.Comp_CompanyDateType = MainModule.COMPANY_DATE_TYPE_AD Then
                                ListArray(ListCount) = MainModule.cdtfo(CDate(rs1.Fields("dated").Value))
                            Else
                                ListArray(ListCount) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            ListCount = ListCount + 1

                            If Not IsDBNull(rs1.Fields("vchno").Value) Then
                                ' Adj. By shows the voucher type's short name and the voucher
                                ' number joined by " ; ". If vchno is NULL the cell is blank, and
                                ' the type is not shown either.
                                ListArray(ListCount) = MasterData.Vchtype2ShortName(CLng(rs1.Fields("vchtype").Value)) & " ; " & Trim((rs1.Fields("vchno").Value))
                            Else
                                ListArray(ListCount) = ""
                            End If
                            ListCount = ListCount + 1

                            Dim penqty1 As Double
                            penqty1 = 0
                            If Not IsDBNull(rs1.Fields("qty").Value) Then
                                ' The stored quantity is sign-flipped. A grouped qty of -60 shows
                                ' and adds to the Adj. Qty total as 60, matching the positive
                                ' Cleared Qty on the main row.
                                penqty1 = gcf(CDbl(rs1.Fields("qty").Value * -1), 2)
                            End If
                            ListArray(ListCount) = gcf(penqty1, 2)
                            If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                                Throw_Total_Footer(ListCount) = 0
                            End If
                            Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(penqty1), 2)
                            ListCount = ListCount + 1

                            Dim penqty11 As Double
                            penqty11 = 0
                            ' Waste Qty keeps the sign of the summed v17 and is not flipped. Its
                            ' footer slot is the Waste Qty column index.
                            If gcompinfo.udtInvManufFeatureDet.EnableStandardWastage And gcompinfo.EnableManufactureFeatures Then
                                If Not IsDBNull(rs1.Fields("Wqty").Value) Then
                                    penqty11 = gcf(CDbl(rs1.Fields("Wqty").Value), 2)
                                End If
                                ListArray(ListCount) = gcf(penqty11, 2)
                                If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                                    Throw_Total_Footer(ListCount) = 0
                                End If
                                Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(penqty11), 2)
                                ListCount = ListCount + 1
                            End If

                            ' Adj. Amount is always zero or negative: a positive sum is negated
                            ' and a negative one kept. With qty -60 and amt 600, amt1 is -600,
                            ' penqty1 60, and Adj. Price -10.
                            If ReportFilters(10) = "Y" Then
                                Dim amt1 As Double
                                amt1 = 0
                                If Not IsDBNull(rs1.Fields("amt").Value) Then

                                    If rs1.Fields("amt").Value > 0 Then
                                        amt1 = (rs1.Fields("amt").Value) * -1
                                    End If
                                    If rs1.Fields("amt").Value < 0 Then
                                        amt1 = rs1.Fields("amt").Value
                                    End If

                                End If

                                If penqty1 <> 0 Then
                                    ListArray(ListCount) = gcf((amt1) / penqty1, 2)
                                Else
                                    ListArray(ListCount) = gcf(0, 2)
                                End If
                                ListCount = ListCount + 1
                                ListArray(ListCount) = gcf(amt1, 2)
                                If Len(Trim(Throw_Total_Footer(ListCount))) = 0 Then
                                    Throw_Total_Footer(ListCount) = 0
                                End If
                                Throw_Total_Footer(ListCount) = gcf(CDbl(Throw_Total_Footer(ListCount)) + CDbl(amt1), 2)
                                ListCount = ListCount + 1
                            End If

                            ' A NULL remark leaves the cell blank. The index still advances so the
                            ' Op padding starts right after Remarks.
                            If Not IsDBNull(rs1.Fields("remarks").Value) Then
                                ListArray(ListCount) = rs1.Fields("remarks").Value
                            Else
                                ListArray(ListCount) = ""
                            End If
                            ListCount = ListCount + 1


                            If ReportFilters(19) = "Y" Then
                                ' The number of blank cells written equals gOtherInfo.OptFld, from
                                ' 1 to 20. Any other value writes none.
                                If gOtherInfo.OptFld = 1 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 2 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 3 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 4 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 5 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 6 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 7 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 8 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 9 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 10 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 11 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 12 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 13 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 14 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 15 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 16 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 17 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 18 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 19 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                ElseIf gOtherInfo.OptFld = 20 Then
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                    ListArray(ListCount) = ""
                                    ListCount = ListCount + 1
                                End If
                                ' Every slot from the current index to 40 is blanked, so whatever
                                ' OptFld holds, no Op value of the main row survives. With
                                ' switches 11 and 19 on and the rest off, Op1 is index 12: OptFld
                                ' 3 blanks 12–14 and this loop blanks 15–40.
                                For ij = ListCount To 40
                                    ListArray(ij) = ""
                                Next

                            End If

                            ' The detail row is handed to ListView_Add with the parent's party
                            ' code, like the main row.
                            MainModule.ListView_Add(MastList, ListArray, 0, 1, 1, 1, CLng(rs2.Fields("masterCode2").Value))
                            Dim ListItem1 As ListViewItem = New ListViewItem(ListArray)
                            ' The detail row carries the parent line's exact Tag, so it points at
                            ' the same refcode as its issue line. Every detail row is drawn in
                            ' red.
                            ListItem1.Tag = "JobWorkOutStatementdet" & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("mastercode2").Value)) & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("mastercode1").Value)) & ";" & MasterData.MasterCode2Name(CLng(rs2.Fields("processid").Value)) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & rs2.Fields("refcode").Value & ";" & ReportFilters(15) & ";"
                            ListItem1.ForeColor = Color.Red
                            MastList.Items.Add(ListItem1)

                            rs1.MoveNext()

                        End While
                    End If

                End If
                ' The outer record advances whether or not the line was shown, so lines hidden by
                ' switch 12 are still counted in the progress bar.
                rs2.MoveNext()

            End While
        End If

        ' This shared tail runs after both the cancel branch and a completed or aborted load. It
        ' leaves reportAbort True, so the next load depends on a caller clearing it.
        MastList.EndUpdate()
        MainModule.gAppState.tmpentercnt = True
        MainModule.gAppState.reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending window messages so the finished list and the hidden progress bar are
        ' painted before control returns.
        Application.DoEvents()

    End Sub
#End Region

End Class
