' Fills a WinForms ListView with a job card status report: issued item lines (vchitemref method=1)
' for one job card voucher and date range, each followed in red by the received lines (method=2)
' that share its refcode. ReportFilters drives the run: index 0 and 1 give the date range, 2 the
' job card voucher code, 3 whether item parameter columns appear, and 4 which quantity/unit pair
' (Main, Alternate or Sub) is shown. In the parameter layout, index 1 is also resolved as a master
' name to find the parameter configuration. Columns are built first, then each row is written into
' a reused string buffer by advancing an index k in the same order, so a cell's position always
' matches its header. The quantity column's running sum is kept in Throw_Total_Footer at that same
' index, and the row loops poll AppGlobals.reportAbort so a load can be stopped between rows.
Partial Public Class ProdRepModule


    ''' <summary>
    ''' Entry point for the report. The method changes ReportReload, Throw_Total_Footer, the labels,
    ''' the bar and the list for the caller. Throw_Total_Footer is only added to here, so whatever
    ''' Department_Company_header_footer leaves in it is where the totals start. Rows are rebuilt
    ''' only when the refresh checkbox is clear or ReportReload is False on entry; otherwise the
    ''' short path below just resets the flags.
    ''' </summary>
    Public Sub LoadOpenJobCardDetailed3(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Used only to load the item group master in the parameter layout.
        Dim objMaster As MasterConfig = AppGlobals.MasterSettings
        ' Compared with AppGlobals.Comp_CompanyDateType before every date is written. A match
        ' formats through FormatSysDate; any other date type is shown as dd-MM-yyyy.
        Const CompDtOnSysDt As String = CompanyDateTypeAD
        ' With the refresh box ticked after a load has already run (ReportReload True), nothing is
        ' rebuilt. Only the end-of-load state is applied: both global flags set and the progress
        ' bar hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending UI messages, such as the bar being hidden, be handled before returning.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marking the load as done at the start means the next call with the refresh box
            ' ticked takes the short path, even if this pass ends early through an abort. Example:
            ' a first call with ReportReload False builds the list, and a second call with the box
            ' ticked only resets the flags.
            ReportReload = True
            ' The heading is set before any query runs, so it shows even when no rows come back.
            LableHading.Text = "Job Card Status"
            ' Items and columns are both cleared because the column set depends on the layout and
            ' the parameter count. Columns left from an earlier run would shift every cell written
            ' by index.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Fills the header and footer labels and receives Throw_Total_Footer before any
            ' quantity is added to it below.
            Call Department_Company_header_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' k is the column cursor reused by every row. Although declared Double, it only ever
            ' holds whole numbers from 0 upward and is used directly as an array index.
            Dim k As Double
            k = 0


            ' "Y" in ReportFilters(3) selects the layout with item parameter columns; any other
            ' value goes to the plain layout in the Else branch.
            If ReportFilters(3) = "Y" Then

                Dim sql As String
                ' deptrs holds the parameter configuration rows and deptrs2 the issued lines. Each
                ' issued line gets its own deptrs3 for its received lines.
                Dim deptrs, deptrs2 As ADODB.Recordset
                Dim MasterItemGrp As MasterConfig.udtMasterItemGrp
                ' The master name in ReportFilters(1) is turned into a code (with the type
                ' argument 6), then into its parent group code. That group's master record decides
                ' how the parameter configuration is looked up.
                MasterItemGrp = objMaster.LoadItemGrpMaster(objMasterService.MasterCode2ParGrpCode(objMasterService.MasterName2Code(ReportFilters(1), 6)))
                ' ParameterConfigType 0 reads the configuration stored under item group code -1.
                ' Any other value reads the configuration of the named master's parent group,
                ' which the SQL subquery finds itself.
                If MasterItemGrp.ParameterConfigType = 0 Then
                    sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & objMasterService.MasterName2Code(ReportFilters(1), 6) & ")"
                End If
                deptrs = New ADODB.Recordset
                ' The query result replaces the Recordset just created. Each configuration row
                ' drives one full pass of column building and data loading. With no row, this
                ' layout adds neither columns nor items, and control falls through to the final
                ' cleanup.
                deptrs = objExecuteQuery.RunSqlQueryReturn(sql, 1)
                Do While Not deptrs.EOF
                    ' Columns are added inside the configuration loop, so they follow this row.
                    ' The order is four fixed columns, then one per parameter, then the optional
                    ' quantity/unit pair, then Tracking Id and Duedated.
                    MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
                    ' numberofparameter picks how many P columns appear, and each header carries
                    ' the configured name from p1..p5 in brackets. A value outside 1 to 5 adds no
                    ' parameter columns. The row code tests the same field, so its cells stay
                    ' aligned with these headers.
                    If deptrs.Fields("numberofparameter").Value = 1 Then
                        MastList.Columns.Add("P1(" & deptrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf deptrs.Fields("numberofparameter").Value = 2 Then
                        MastList.Columns.Add("P1(" & deptrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & deptrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf deptrs.Fields("numberofparameter").Value = 3 Then
                        MastList.Columns.Add("P1(" & deptrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & deptrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & deptrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf deptrs.Fields("numberofparameter").Value = 4 Then
                        MastList.Columns.Add("P1(" & deptrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & deptrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & deptrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & deptrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf deptrs.Fields("numberofparameter").Value = 5 Then
                        MastList.Columns.Add("P1(" & deptrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & deptrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & deptrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & deptrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & deptrs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If

                    ' ReportFilters(4) chooses at most one quantity/unit pair. Alternate and Sub
                    ' also need OWNER.AltUnit or OWNER.SubUnit to be True. The row code tests the
                    ' same flags, so when a pair is left out, headers and cells both move up by
                    ' two.
                    If ReportFilters(4) = "Main" Then
                        MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                    End If
                    If ReportFilters(4) = "Alternate" Then
                        If OWNER.AltUnit = True Then MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                        If OWNER.AltUnit = True Then MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                    End If
                    If ReportFilters(4) = "Sub" Then
                        If OWNER.SubUnit = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                        If OWNER.SubUnit = True Then MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    End If

                    ' These two closing columns are filled from t4 and duedate at the end of each
                    ' row.
                    MastList.Columns.Add("Tracking Id", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Duedated", 100, HorizontalAlignment.Left)
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    ' TitleReport gets the report key and the list once all columns exist. The
                    ' view, grid line and full-row settings are applied again after it, so they
                    ' hold when rows are added.
                    Call TitleReport("OpenJobCardDetailed3", MastList)
                    ' Row buffer reused for every line. Its 51 slots exceed the 13 cells the
                    ' widest row fills (4 fixed + 5 parameters + 2 quantity/unit + 2 closing).
                    Dim Tarray(50) As String
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True

                    ' Shows the selected range from ReportFilters(0) and (1). For the non-matching
                    ' date type, both filters go through CDate, so they must be valid date text or
                    ' the conversion raises an error.
                    If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                        Lbl_Header5.Text = "From : " & FormatSysDate(ReportFilters(0)) & " To : " & FormatSysDate(ReportFilters(1))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
                    End If

                    ' Each method=1 line of vchitemref becomes one issued row. Correlated
                    ' subqueries fetch the series code from tran1 and names from master1 for the
                    ' item and the machine code. They also fetch the names of the units whose
                    ' codes sit in the item's v1, v4 and v8, and the first para1..para5 from
                    ' ItemParameterDetails for the same voucher.
                    sql = " select refcode,refno,dated,mainqty,altqty,subqty,duedate,vchtype,vchcode,srno,t4,"
                    sql += "  (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                    sql += " (select name from master1 as m where m.code=vchitemref.itemcode) as itemname,"
                    sql += "  (select name from master1 as m where m.code=vchitemref.mccode) as mcname,"
                    sql += " (select name from master1 as m where code in(select v1 from master1 as m where m.code=vchitemref.itemcode)) as main_unit,"
                    sql += " (select name from master1 as m where code in(select v4 from master1 as m where m.code=vchitemref.itemcode)) as alt_unit,"
                    sql += "  (select name from master1 as m where code in(select v8 from master1 as m where m.code=vchitemref.itemcode)) as sub_unit,"
                    sql += "  " & vbTab & "(select top 1 para1 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter1, "
                    sql += "  " & vbTab & "(select top 1 para2 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter2, "
                    sql += "  (select top 1 para3 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter3,"
                    sql += "  (select top 1 para4 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter4, "
                    sql += "  (select top 1 para5 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter5 "
                    ' Only lines of vouchers tied to the chosen job card voucher with JCrdRequire
                    ' not zero are listed. Val gives 0 for text that does not start with a number,
                    ' so such a filter matches JCrdVchcode = 0.
                    sql += "   from vchitemref where method=1 and vchcode in (select vchcode from tran1 as t where JCrdVchcode = " & Val(ReportFilters(2)) & " and JCrdRequire <>0)"
                    ' Both date bounds are inclusive. GetSelDtQS converts each filter date into
                    ' the text spliced into the query.
                    sql += " and dated >= " & GetSelDtQS(ReportFilters(0)) & "  and dated <= " & GetSelDtQS(ReportFilters(1)) & "" & ""
                    ' Ordering by date, then voucher code, gives a stable chronological list. Each
                    ' issued line's received lines are inserted right after it.
                    sql += " order by dated,vchcode  "

                    deptrs2 = New ADODB.Recordset
                    deptrs2 = objExecuteQuery.RunSqlQueryReturn(sql, 1)
                    ' reccnt is not declared in this method. It is set to 1 here and again before
                    ' each received-line loop, so the bar follows whichever recordset is being
                    ' read.
                    reccnt = 1
                    Do While Not deptrs2.EOF
                        ' Abort is checked before every row. Exit Sub leaves at once, so rows
                        ' already added stay in the list and the end-of-load lines (flags, hiding
                        ' the bar) do not run.
                        If AppGlobals.reportAbort = True Then
                            Exit Sub
                        Else
                            ' Percentage of rows read. Example: the 3rd of 12 rows gives (3 / 12)
                            ' * 100 = 25.
                            PrgressBar.Value = (reccnt / deptrs2.RecordCount) * 100
                            reccnt = reccnt + 1
                            ' Blanking slots 0 to 17 covers every index any row writes. It keeps
                            ' values from the previous row out of cells this row leaves empty,
                            ' such as a NULL parameter or unit.
                            Tarray(0) = "" : Tarray(1) = "" : Tarray(2) = "" : Tarray(3) = "" : Tarray(4) = "" : Tarray(5) = "" : Tarray(6) = "" : Tarray(7) = ""
                            Tarray(8) = "" : Tarray(9) = "" : Tarray(10) = "" : Tarray(11) = "" : Tarray(12) = "" : Tarray(13) = "" : Tarray(14) = "" : Tarray(15) = "" : Tarray(16) = "" : Tarray(17) = ""
                            ' k restarts at 0 for each row and is advanced after each cell whether
                            ' or not the cell got a value, so every cell lands under its own
                            ' header.
                            k = 0
                            If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                ' The line date follows the same date-type rule as the header
                                ' range.
                                Tarray(k) = FormatSysDate(deptrs2.Fields("dated").Value)
                            Else
                                Tarray(k) = Format(deptrs2.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            k += 1
                            ' Reference number is trimmed before display.
                            Tarray(k) = Trim(deptrs2.Fields("refno").Value)
                            k += 1
                            ' The voucher type code is shown as its short name from
                            ' objMasterService.
                            Tarray(k) = objMasterService.Vchtype2ShortName(deptrs2.Fields("vchtype").Value)
                            k += 1
                            Tarray(k) = deptrs2.Fields("itemname").Value
                            k += 1
                            ' The parameter count comes from the configuration row (deptrs), not
                            ' from this voucher line, so the parameter cells match the P columns
                            ' added for this configuration. Example: with 2 parameters, indexes 4
                            ' and 5 hold parameters and the quantity starts at index 6.
                            If deptrs.Fields("numberofparameter").Value = 1 Then
                                ' A NULL parameter leaves the cell blank but still uses up its
                                ' index. Other values are passed through MasterParameterCode2Name
                                ' before display.
                                If IsDBNull(deptrs2.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter1").Value))
                                k += 1
                            ElseIf deptrs.Fields("numberofparameter").Value = 2 Then
                                If IsDBNull(deptrs2.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter1").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter2").Value))
                                k += 1
                            ElseIf deptrs.Fields("numberofparameter").Value = 3 Then
                                If IsDBNull(deptrs2.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter1").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter2").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter3").Value))
                                k += 1
                            ElseIf deptrs.Fields("numberofparameter").Value = 4 Then
                                If IsDBNull(deptrs2.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter1").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter2").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter3").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter4").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter4").Value))
                                k += 1
                            ElseIf deptrs.Fields("numberofparameter").Value = 5 Then
                                If IsDBNull(deptrs2.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter1").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter2").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter3").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter4").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter4").Value))
                                k += 1
                                If IsDBNull(deptrs2.Fields("parameter5").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs2.Fields("parameter5").Value))
                                k += 1
                            End If


                            ' Example: with Main chosen and 2 parameters, the quantity goes to
                            ' index 6 and the unit to 7.
                            If ReportFilters(4) = "Main" Then
                                Tarray(k) = FormatFloat(deptrs2.Fields("mainqty").Value, 2)
                                ' The footer cell for this column is seeded with 0 when blank,
                                ' because CDbl cannot convert an empty string.
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                ' Running total for the column, stored back as text and converted
                                ' again on the next row. Example: lines of 5 and 2.5 give 0 + 5 =
                                ' 5, then 5 + 2.5 = 7.5 in the same slot. The index is the
                                ' column's own, so the total sits under the quantity column.
                                Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs2.Fields("mainqty").Value), 2)

                                k += 1
                                ' The unit name is optional: NULL leaves the cell blank, but k
                                ' still moves past it.
                                If IsDBNull(deptrs2.Fields("main_unit").Value) = False Then Tarray(k) = deptrs2.Fields("main_unit").Value
                                k += 1
                            End If
                            If ReportFilters(4) = "Alternate" Then
                                ' With AltUnit off, no Alt columns were added, so no cell or total
                                ' is written and k stays put. The Tracking Id then follows the
                                ' last parameter or the item name.
                                If OWNER.AltUnit = True Then
                                    Tarray(k) = FormatFloat(deptrs2.Fields("altqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs2.Fields("altqty").Value), 2)
                                    k += 1
                                    If IsDBNull(deptrs2.Fields("alt_unit").Value) = False Then Tarray(k) = deptrs2.Fields("alt_unit").Value
                                    k += 1
                                End If
                            End If
                            If ReportFilters(4) = "Sub" Then
                                ' Same rule as for Alternate, using OWNER.SubUnit.
                                If OWNER.SubUnit = True Then
                                    Tarray(k) = FormatFloat(deptrs2.Fields("subqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs2.Fields("subqty").Value), 2)
                                    k += 1
                                    If IsDBNull(deptrs2.Fields("sub_unit").Value) = False Then Tarray(k) = deptrs2.Fields("sub_unit").Value
                                    k += 1
                                End If
                            End If
                            ' The Tracking Id column shows t4.
                            Tarray(k) = deptrs2.Fields("t4").Value
                            k += 1
                            ' The due date follows the same date-type rule as the line date.
                            If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                Tarray(k) = FormatSysDate(deptrs2.Fields("duedate").Value)
                            Else
                                Tarray(k) = Format(deptrs2.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            k += 1
                            ' The item is built from the whole buffer; entries past the last
                            ' column are blank.
                            Dim lvitm As New ListViewItem(Tarray)
                            ' The tag joins vchcode, vchtype and series with semicolons, including
                            ' a trailing one, e.g. "1250;12;3;". Received lines use the same
                            ' format.
                            lvitm.Tag = deptrs2.Fields("vchcode").Value & ";" & deptrs2.Fields("vchtype").Value & ";" & deptrs2.Fields("series").Value & ";"
                            MastList.Items.Add(lvitm)


                            ' Received lines use the same query with method=2, limited to the
                            ' refcode of this issued row. They are added after it and shown in
                            ' red.
                            Dim sql3 As String = " select refcode,refno,dated,mainqty,altqty,subqty,duedate,vchtype,vchcode,srno,t4,"
                            sql3 += "  (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                            sql3 += " (select name from master1 as m where m.code=vchitemref.itemcode) as itemname,"
                            sql3 += "  (select name from master1 as m where m.code=vchitemref.mccode) as mcname,"
                            sql3 += " (select name from master1 as m where code in(select v1 from master1 as m where m.code=vchitemref.itemcode)) as main_unit,"
                            sql3 += " (select name from master1 as m where code in(select v4 from master1 as m where m.code=vchitemref.itemcode)) as alt_unit,"
                            sql3 += "  (select name from master1 as m where code in(select v8 from master1 as m where m.code=vchitemref.itemcode)) as sub_unit,"
                            sql3 += "  " & vbTab & "(select top 1 para1 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter1, "
                            sql3 += "  " & vbTab & "(select top 1 para2 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter2, "
                            sql3 += "  (select top 1 para3 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter3,"
                            sql3 += "  (select top 1 para4 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter4, "
                            sql3 += "  (select top 1 para5 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter5 "
                            sql3 += "   from vchitemref where method=2 and vchcode in (select vchcode from tran1 as t where JCrdVchcode = " & Val(ReportFilters(2)) & " and JCrdRequire <>0)"
                            sql3 += " and dated >= " & GetSelDtQS(ReportFilters(0)) & "  and dated <= " & GetSelDtQS(ReportFilters(1)) & "" & ""
                            sql3 += " and refcode = ?"
                            sql3 += " order by dated,vchcode  "

                            Dim deptrs3 As New ADODB.Recordset
                            ' The issued row's refcode is bound to the ? placeholder through
                            ' RunParamQuery, not spliced into the text. The job card and date
                            ' filters match the issued query.
                            deptrs3 = AccountingVoucherUDT.RunParamQuery(sql3, New Object() {deptrs2.Fields("refcode").Value})
                            ' Restarts the bar count for this issued row's received lines.
                            reccnt = 1
                            Do While Not deptrs3.EOF
                                ' An abort here ends the whole method, not just the received-line
                                ' loop.
                                If AppGlobals.reportAbort = True Then
                                    Exit Sub
                                Else
                                    ' Percentage within this issued row's received lines. Example:
                                    ' the 1st of 4 gives 25.
                                    PrgressBar.Value = (reccnt / deptrs3.RecordCount) * 100
                                    reccnt = reccnt + 1
                                    Tarray(0) = "" : Tarray(1) = "" : Tarray(2) = "" : Tarray(3) = "" : Tarray(4) = "" : Tarray(5) = "" : Tarray(6) = "" : Tarray(7) = ""
                                    Tarray(8) = "" : Tarray(9) = "" : Tarray(10) = "" : Tarray(11) = "" : Tarray(12) = "" : Tarray(13) = "" : Tarray(14) = "" : Tarray(15) = "" : Tarray(16) = "" : Tarray(17) = ""
                                    ' Cells are laid out exactly as for the issued row, so
                                    ' received lines sit under the same headers.
                                    k = 0
                                    If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                        Tarray(k) = FormatSysDate(deptrs3.Fields("dated").Value)
                                    Else
                                        Tarray(k) = Format(deptrs3.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    k += 1
                                    Tarray(k) = Trim(deptrs3.Fields("refno").Value)
                                    k += 1
                                    Tarray(k) = objMasterService.Vchtype2ShortName(deptrs3.Fields("vchtype").Value)
                                    k += 1
                                    Tarray(k) = deptrs3.Fields("itemname").Value
                                    k += 1
                                    ' The same configuration row supplies the parameter count, so
                                    ' received lines fill the same P columns as issued ones.
                                    If deptrs.Fields("numberofparameter").Value = 1 Then
                                        If IsDBNull(deptrs3.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter1").Value))
                                        k += 1
                                    ElseIf deptrs.Fields("numberofparameter").Value = 2 Then
                                        If IsDBNull(deptrs3.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter1").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter2").Value))
                                        k += 1
                                    ElseIf deptrs.Fields("numberofparameter").Value = 3 Then
                                        If IsDBNull(deptrs3.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter1").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter2").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter3").Value))
                                        k += 1
                                    ElseIf deptrs.Fields("numberofparameter").Value = 4 Then
                                        If IsDBNull(deptrs3.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter1").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter2").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter3").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter4").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter4").Value))
                                        k += 1
                                    ElseIf deptrs.Fields("numberofparameter").Value = 5 Then
                                        If IsDBNull(deptrs3.Fields("parameter1").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter1").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter2").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter2").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter3").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter3").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter4").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter4").Value))
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("parameter5").Value) = False Then Tarray(k) = objMasterService.MasterParameterCode2Name(objMasterService.MasterParameterCode2Name(deptrs3.Fields("parameter5").Value))
                                        k += 1
                                    End If


                                    If ReportFilters(4) = "Main" Then
                                        Tarray(k) = FormatFloat(deptrs3.Fields("mainqty").Value, 2)
                                        ' Received quantities go into the same footer total as
                                        ' issued ones, so the footer sums both kinds of line.
                                        ' Example: issued 10 and received 4 give 14 in that cell.
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("mainqty").Value), 2)
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("main_unit").Value) = False Then Tarray(k) = deptrs3.Fields("main_unit").Value
                                        k += 1
                                    End If
                                    If ReportFilters(4) = "Alternate" Then
                                        If OWNER.AltUnit = True Then
                                            Tarray(k) = FormatFloat(deptrs3.Fields("altqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                            Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("altqty").Value), 2)
                                            k += 1
                                            If IsDBNull(deptrs3.Fields("alt_unit").Value) = False Then Tarray(k) = deptrs3.Fields("alt_unit").Value
                                            k += 1
                                        End If
                                    End If
                                    If ReportFilters(4) = "Sub" Then
                                        If OWNER.SubUnit = True Then
                                            Tarray(k) = FormatFloat(deptrs3.Fields("subqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                            Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("subqty").Value), 2)
                                            k += 1
                                            If IsDBNull(deptrs3.Fields("sub_unit").Value) = False Then Tarray(k) = deptrs3.Fields("sub_unit").Value
                                            k += 1
                                        End If
                                    End If
                                    ' t4 and duedate close the row, as they do for issued lines.
                                    Tarray(k) = deptrs3.Fields("t4").Value
                                    k += 1
                                    If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                        Tarray(k) = FormatSysDate(deptrs3.Fields("duedate").Value)
                                    Else
                                        Tarray(k) = Format(deptrs3.Fields("duedate").Value, "dd-MM-yyyy")
                                    End If
                                    k += 1
                                    Dim lvitm1 As New ListViewItem(Tarray)
                                    ' Same tag format as issued rows, so both kinds of line carry
                                    ' their own voucher identity.
                                    lvitm1.Tag = deptrs3.Fields("vchcode").Value & ";" & deptrs3.Fields("vchtype").Value & ";" & deptrs3.Fields("series").Value & ";"
                                    lvitm1.ForeColor = Color.Red
                                    MastList.Items.Add(lvitm1)
                                End If
                                ' The received-line recordset is read to its end before the issued
                                ' recordset moves, so every received line follows its issued line.
                                deptrs3.MoveNext()
                            Loop
                        End If
                        ' Moves on to the next issued line only after its received lines are
                        ' listed.
                        deptrs2.MoveNext()
                    Loop
                    ' Moves to the next configuration row. Any further row repeats the column
                    ' setup, the header text and the voucher queries under that row's parameter
                    ' count.
                    deptrs.MoveNext()

                Loop

            Else

                ' Plain layout: the same four leading columns with no parameter columns, so the
                ' quantity starts at index 4.
                MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)

                ' Same quantity/unit choice as the parameter layout, gated by the same OWNER flags
                ' used when cells are written.
                If ReportFilters(4) = "Main" Then
                    MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters(4) = "Alternate" Then
                    If OWNER.AltUnit = True Then MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                    If OWNER.AltUnit = True Then MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters(4) = "Sub" Then
                    If OWNER.SubUnit = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                    If OWNER.SubUnit = True Then MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                End If

                MastList.Columns.Add("Tracking Id", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Duedated", 100, HorizontalAlignment.Left)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Same report key as the parameter layout, given after all columns exist. The view
                ' settings are applied again after it.
                Call TitleReport("OpenJobCardDetailed3", MastList)
                ' A separate buffer for this branch, sized and blanked the same way as in the
                ' parameter branch.
                Dim Tarray(50) As String
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' Same date-range header rule as the parameter layout.
                If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                    Lbl_Header5.Text = "From : " & FormatSysDate(ReportFilters(0)) & " To : " & FormatSysDate(ReportFilters(1))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
                End If

                ' Same issued-line query as the parameter layout: method=1, the chosen job card,
                ' an inclusive date range, ordered by date then voucher code.
                Dim Sql As String = " select refcode,refno,dated,mainqty,altqty,subqty,duedate,vchtype,vchcode,srno,t4,"
                Sql += "  (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                Sql += " (select name from master1 as m where m.code=vchitemref.itemcode) as itemname,"
                Sql += "  (select name from master1 as m where m.code=vchitemref.mccode) as mcname,"
                Sql += " (select name from master1 as m where code in(select v1 from master1 as m where m.code=vchitemref.itemcode)) as main_unit,"
                Sql += " (select name from master1 as m where code in(select v4 from master1 as m where m.code=vchitemref.itemcode)) as alt_unit,"
                Sql += "  (select name from master1 as m where code in(select v8 from master1 as m where m.code=vchitemref.itemcode)) as sub_unit,"
                Sql += "  " & vbTab & "(select top 1 para1 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter1, "
                Sql += "  " & vbTab & "(select top 1 para2 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter2, "
                Sql += "  (select top 1 para3 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter3,"
                Sql += "  (select top 1 para4 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter4, "
                Sql += "  (select top 1 para5 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter5 "
                Sql += "   from vchitemref where method=1 and vchcode in (select vchcode from tran1 as t where JCrdVchcode = " & Val(ReportFilters(2)) & " and JCrdRequire <>0)"
                Sql += " and dated >= " & GetSelDtQS(ReportFilters(0)) & "  and dated <= " & GetSelDtQS(ReportFilters(1)) & "" & ""
                Sql += " order by dated,vchcode  "

                ' Here deptrs holds the issued lines, unlike the configuration recordset of the
                ' same name in the other branch.
                Dim deptrs As New ADODB.Recordset
                deptrs = objExecuteQuery.RunSqlQueryReturn(Sql, 1)
                ' reccnt starts at 1 here and is set again before each received-line loop.
                reccnt = 1
                Do While Not deptrs.EOF
                    ' Abort check before every issued line. Exiting skips the end-of-load lines
                    ' below.
                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    Else
                        ' Example: the 5th of 20 lines gives (5 / 20) * 100 = 25.
                        PrgressBar.Value = (reccnt / deptrs.RecordCount) * 100
                        reccnt = reccnt + 1
                        ' Blanking keeps the previous row's values out of cells this row leaves
                        ' empty, such as a NULL unit name.
                        Tarray(0) = "" : Tarray(1) = "" : Tarray(2) = "" : Tarray(3) = "" : Tarray(4) = "" : Tarray(5) = "" : Tarray(6) = "" : Tarray(7) = ""
                        Tarray(8) = "" : Tarray(9) = "" : Tarray(10) = "" : Tarray(11) = "" : Tarray(12) = "" : Tarray(13) = "" : Tarray(14) = "" : Tarray(15) = "" : Tarray(16) = "" : Tarray(17) = ""
                        ' With Main chosen, the cells are date 0, ref no 1, type 2, item 3,
                        ' quantity 4, unit 5, tracking id 6 and due date 7.
                        k = 0
                        If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                            Tarray(k) = FormatSysDate(deptrs.Fields("dated").Value)
                        Else
                            Tarray(k) = Format(deptrs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        k += 1
                        Tarray(k) = Trim(deptrs.Fields("refno").Value)
                        k += 1
                        Tarray(k) = objMasterService.Vchtype2ShortName(deptrs.Fields("vchtype").Value)
                        k += 1
                        Tarray(k) = deptrs.Fields("itemname").Value
                        k += 1


                        If ReportFilters(4) = "Main" Then
                            Tarray(k) = FormatFloat(deptrs.Fields("mainqty").Value, 2)
                            ' Seeded with 0 when blank, since CDbl cannot read an empty string. In
                            ' this layout the Main total lands in Throw_Total_Footer(4).
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            ' Example: quantities of 3 and 1.5 leave 4.5 in the slot after two
                            ' lines.
                            Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs.Fields("mainqty").Value), 2)
                            k += 1
                            If IsDBNull(deptrs.Fields("main_unit").Value) = False Then Tarray(k) = deptrs.Fields("main_unit").Value
                            k += 1
                        End If
                        If ReportFilters(4) = "Alternate" Then
                            ' With AltUnit off, no Alt cells are written and k does not move,
                            ' matching the missing columns.
                            If OWNER.AltUnit = True Then
                                Tarray(k) = FormatFloat(deptrs.Fields("altqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs.Fields("altqty").Value), 2)
                                k += 1
                                If IsDBNull(deptrs.Fields("alt_unit").Value) = False Then Tarray(k) = deptrs.Fields("alt_unit").Value
                                k += 1
                            End If
                        End If
                        If ReportFilters(4) = "Sub" Then
                            ' Same rule as for Alternate, using OWNER.SubUnit.
                            If OWNER.SubUnit = True Then
                                Tarray(k) = FormatFloat(deptrs.Fields("subqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs.Fields("subqty").Value), 2)
                                k += 1
                                If IsDBNull(deptrs.Fields("sub_unit").Value) = False Then Tarray(k) = deptrs.Fields("sub_unit").Value
                                k += 1
                            End If
                        End If
                        ' The Tracking Id column shows t4.
                        Tarray(k) = deptrs.Fields("t4").Value
                        k += 1
                        If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                            Tarray(k) = FormatSysDate(deptrs.Fields("duedate").Value)
                        Else
                            Tarray(k) = Format(deptrs.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        k += 1
                        Dim lvitm As New ListViewItem(Tarray)
                        ' Same semicolon-joined tag as in the parameter layout.
                        lvitm.Tag = deptrs.Fields("vchcode").Value & ";" & deptrs.Fields("vchtype").Value & ";" & deptrs.Fields("series").Value & ";"
                        MastList.Items.Add(lvitm)

                        ' Received rows in this layout have the same shape, the same refcode
                        ' limit and the same red marking as in the parameter branch.
                        Dim Sql3 As String = " select refcode,refno,dated,mainqty,altqty,subqty,duedate,vchtype,vchcode,srno,t4,"
                        Sql3 += "  (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                        Sql3 += " (select name from master1 as m where m.code=vchitemref.itemcode) as itemname,"
                        Sql3 += "  (select name from master1 as m where m.code=vchitemref.mccode) as mcname,"
                        Sql3 += " (select name from master1 as m where code in(select v1 from master1 as m where m.code=vchitemref.itemcode)) as main_unit,"
                        Sql3 += " (select name from master1 as m where code in(select v4 from master1 as m where m.code=vchitemref.itemcode)) as alt_unit,"
                        Sql3 += "  (select name from master1 as m where code in(select v8 from master1 as m where m.code=vchitemref.itemcode)) as sub_unit,"
                        Sql3 += "  " & vbTab & "(select top 1 para1 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter1, "
                        Sql3 += "  " & vbTab & "(select top 1 para2 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter2, "
                        Sql3 += "  (select top 1 para3 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter3,"
                        Sql3 += "  (select top 1 para4 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter4, "
                        Sql3 += "  (select top 1 para5 from ItemParameterDetails as i where i.vchcode=vchitemref.vchcode) as parameter5 "
                        Sql3 += "   from vchitemref where method=2 and vchcode in (select vchcode from tran1 as t where JCrdVchcode = " & Val(ReportFilters(2)) & " and JCrdRequire <>0)"
                        Sql3 += " and dated >= " & GetSelDtQS(ReportFilters(0)) & "  and dated <= " & GetSelDtQS(ReportFilters(1)) & "" & ""
                        Sql3 += " and refcode = ?"
                        Sql3 += " order by dated,vchcode  "

                        Dim deptrs3 As New ADODB.Recordset
                        ' The issued line's refcode is bound to the ? placeholder. Each issued
                        ' line runs one such query.
                        deptrs3 = AccountingVoucherUDT.RunParamQuery(Sql3, New Object() {deptrs.Fields("refcode").Value})
                        ' Restarts the bar count for this issued line's received lines.
                        reccnt = 1
                        Do While Not deptrs3.EOF
                            ' An abort inside the received-line loop also ends the whole method.
                            If AppGlobals.reportAbort = True Then
                                Exit Sub
                            Else
                                PrgressBar.Value = (reccnt / deptrs3.RecordCount) * 100
                                reccnt = reccnt + 1
                                Tarray(0) = "" : Tarray(1) = "" : Tarray(2) = "" : Tarray(3) = "" : Tarray(4) = "" : Tarray(5) = "" : Tarray(6) = "" : Tarray(7) = ""
                                Tarray(8) = "" : Tarray(9) = "" : Tarray(10) = "" : Tarray(11) = "" : Tarray(12) = "" : Tarray(13) = "" : Tarray(14) = "" : Tarray(15) = "" : Tarray(16) = "" : Tarray(17) = ""
                                ' Received lines use the same cell order as issued ones in this
                                ' layout, with no parameter cells.
                                k = 0
                                If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                    Tarray(k) = FormatSysDate(deptrs3.Fields("dated").Value)
                                Else
                                    Tarray(k) = Format(deptrs3.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                                k += 1
                                Tarray(k) = Trim(deptrs3.Fields("refno").Value)
                                k += 1
                                Tarray(k) = objMasterService.Vchtype2ShortName(deptrs3.Fields("vchtype").Value)
                                k += 1
                                Tarray(k) = deptrs3.Fields("itemname").Value
                                k += 1


                                If ReportFilters(4) = "Main" Then
                                    Tarray(k) = FormatFloat(deptrs3.Fields("mainqty").Value, 2)
                                    ' Received quantities go into the same footer total as issued
                                    ' ones.
                                    If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("mainqty").Value), 2)
                                    k += 1
                                    If IsDBNull(deptrs3.Fields("main_unit").Value) = False Then Tarray(k) = deptrs3.Fields("main_unit").Value
                                    k += 1
                                End If
                                If ReportFilters(4) = "Alternate" Then
                                    If OWNER.AltUnit = True Then
                                        Tarray(k) = FormatFloat(deptrs3.Fields("altqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("altqty").Value), 2)
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("alt_unit").Value) = False Then Tarray(k) = deptrs3.Fields("alt_unit").Value
                                        k += 1
                                    End If
                                End If
                                If ReportFilters(4) = "Sub" Then
                                    If OWNER.SubUnit = True Then
                                        Tarray(k) = FormatFloat(deptrs3.Fields("subqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatFloat(CDbl(Throw_Total_Footer(k)) + CDbl(deptrs3.Fields("subqty").Value), 2)
                                        k += 1
                                        If IsDBNull(deptrs3.Fields("sub_unit").Value) = False Then Tarray(k) = deptrs3.Fields("sub_unit").Value
                                        k += 1
                                    End If
                                End If
                                Tarray(k) = deptrs3.Fields("t4").Value
                                k += 1
                                If AppGlobals.Comp_CompanyDateType = CompDtOnSysDt Then
                                    Tarray(k) = FormatSysDate(deptrs3.Fields("duedate").Value)
                                Else
                                    Tarray(k) = Format(deptrs3.Fields("duedate").Value, "dd-MM-yyyy")
                                End If
                                k += 1
                                Dim lvitm1 As New ListViewItem(Tarray)
                                ' Same tag format as issued rows.
                                lvitm1.Tag = deptrs3.Fields("vchcode").Value & ";" & deptrs3.Fields("vchtype").Value & ";" & deptrs3.Fields("series").Value & ";"
                                lvitm1.ForeColor = Color.Red
                                MastList.Items.Add(lvitm1)
                            End If
                            ' The inner recordset is read to its end before the outer one
                            ' advances, which keeps the received lines grouped under their issued
                            ' line.
                            deptrs3.MoveNext()
                        Loop
                    End If

                    ' Next issued line.
                    deptrs.MoveNext()
                Loop
            End If
            ' End of a completed load: both flags end up True, the same state the refresh path
            ' sets.
            AppGlobals.tmpentercnt = True
            ' The row loops stop as soon as reportAbort is True, and this method only ever sets it
            ' True. A later rebuild needs it cleared before the call, or it exits before the first
            ' row.
            AppGlobals.reportAbort = True
            ' The bar is hidden only here and on the refresh path; an abort exit leaves it
            ' visible.
            PrgressBar.Visible = False
            ' Lets the UI process the hidden bar and added rows before control returns.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
