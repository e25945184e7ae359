' Builds a list-view report of pending job charge references: each original reference line for
' voucher types 4 and 39 is shown with its pending and cleared quantities, optional charges and a
' drill-down tag. Report settings arrive by position in ReportFilters, and caller-owned controls
' and arrays are filled through ByRef arguments. When ReportFilters(12) is "Y", each
' parameterconfig row first fixes how many parameter columns to show. A second layout does without
' parameters. In both layouts, headers are added in the same order that each row's cells are
' written, and Throw_Total_Footer builds up column totals at the matching indexes. The shared
' flags reportAbort, tmpentercnt and ReportReload control whether a call rebuilds the report and
' when the row loops stop.
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the account scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), with 1 and 2 giving the group or the name. Indexes 3 and 4 are the from and to
    ''' dates. Index 5 is put into the SQL as the item master column to show. Index 6 is Main,
    ''' Alternate or Sub. Index 7 "Y" adds charges. Indexes 8 to 10 pick the item scope. Index 11
    ''' "Due" filters on due date. Index 12 "Y" adds parameter columns. Throw_Total_Footer needs at
    ''' least as many slots as the widest row, which is 16.
    ''' </summary>
    Public Sub LoadPending_job_charges_statement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' Comp_CompanyDateType is compared with this constant. When they match, header and row
        ' dates go through eCDate; otherwise they are formatted as dd-MM-yyyy.
        Const CompanyDateTypeEnm As String = CompanyDateTypeAD
        ' When the refresh box is ticked and a report was already loaded, nothing is queried or
        ' rebuilt. The method only sets the same flags as the closing steps, hides the progress
        ' bar and lets pending window messages run.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded before building it, so a later call with RefreshReport
            ' ticked takes the short branch above instead of rebuilding.
            ReportReload = True


            ' The heading is set before any query runs, so it shows while rows are still loading.
            LableHading.Text = "Pending Job Charges Statement(OUT)"
            ' Both items and columns are cleared because the column set depends on the filters and
            ' is added again below. Stale columns would misalign every cell, since cells are
            ' placed by position.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            'labels
            LabelsHide(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Parameter layout. Extra P1 to P5 columns come from parameterconfig, and the whole
            ' column, query and row build below runs once per configuration row returned.
            If ReportFilters.Item(12) = "Y" Then


                ' Loaded only for the ONE and GROUP item scopes. Its ParameterConfigType then
                ' decides whether that group's own parameter set or the common set with
                ' itemgrpcode -1 is used.
                Dim ItemGrpMaster As MasterConfig.udtMasterItemGrp

                Dim strPara As String
                ' For ONE, the item name in filter 10 is resolved as master type 6, then turned
                ' into its parent group code, and that group's configuration is loaded.
                If ReportFilters.Item(8) = "ONE" Then
                    ItemGrpMaster = GlobalObjects.ObjMasterConfig.LoadItemGrpMaster(GlobalObjects.ObjMasterService.MasterCode2ParGrpCode(GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(10), 6, 0)))
                ElseIf ReportFilters.Item(8) = "GROUP" Then
                    ' For GROUP, the group name in filter 9 is resolved directly as master type 5.
                    ItemGrpMaster = GlobalObjects.ObjMasterConfig.LoadItemGrpMaster(GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(9), 5, 0))
                End If

                ' ALL and SELECTED item scopes do not look at any group. They read only the common
                ' parameter set stored under itemgrpcode -1.
                If ReportFilters.Item(8) = "ALL" Or ReportFilters.Item(8) = "SELECTED" Then
                    strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                ElseIf ReportFilters.Item(8) = "GROUP" Then
                    ' ParameterConfigType 0 means the group has no parameter set of its own, so
                    ' the common -1 row is used in its place.
                    If ItemGrpMaster.ParameterConfigType = 0 Then
                        'Not defined that group so that it should get all parameter group
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ' The group's own code goes into the IN list, so only the parameterconfig
                        ' row stored for that group is returned.
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(9), 5, 0) & ")"
                    End If
                ElseIf ReportFilters.Item(8) = "ONE" Then
                    ' Same fallback rule for a single item: a zero type sends the query to the
                    ' common -1 row.
                    If ItemGrpMaster.ParameterConfigType = 0 Then
                        'Not defined that group so that it should get all parameter group
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ' The item's parent group is looked up inside SQL through
                        ' master1.parentgrp, not through the code path used to load ItemGrpMaster
                        ' above.
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(10), 6, 0) & ")"
                    End If

                ElseIf ReportFilters.Item(8) = "CATEGORY" Then
                    ' Same fallback rule for the category scope.
                    If ItemGrpMaster.ParameterConfigType = 0 Then
                        'Not defined that group so that it should get all parameter group
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ' Every item in the category (filter 10, resolved as master type 121)
                        ' gives its parent group. Several groups can give several parameterconfig
                        ' rows, and the loop below makes one full pass for each.
                        strPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(10), 121, 0) & "))"
                    End If
                End If

                Dim Rs_mastPara As New ADODB.Recordset
                ' The second argument 1 is passed through to RunSqlQueryReturn unchanged. Each
                ' returned row controls one pass of the loop below, which builds the columns,
                ' headers, query and rows.
                Rs_mastPara = GlobalObjects.ObjExecuteQuery.RunSqlQueryReturn(strPara, 1)
                ' The loop runs once per parameterconfig row. If no row comes back, the report
                ' stays empty, with no columns and no rows.
                Do While Not Rs_mastPara.EOF = True


                    ' These five fixed columns match the first five cells of every row: date,
                    ' voucher number, type, party and item, at indexes 0 to 4.
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Type", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)

                    ' numberofparameter from 1 to 5 adds that many parameter columns, each headed
                    ' with its stored label. For example, 2 with p1 "Size" and p2 "Colour" gives
                    ' headers "P1(Size)" and "P2(Colour)". Any other value adds no parameter
                    ' columns.
                    If Rs_mastPara.Fields("numberofparameter").Value = 1 Then
                        MastList.Columns.Add("P1(" & Rs_mastPara.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf Rs_mastPara.Fields("numberofparameter").Value = 2 Then
                        MastList.Columns.Add("P1(" & Rs_mastPara.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs_mastPara.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf Rs_mastPara.Fields("numberofparameter").Value = 3 Then
                        MastList.Columns.Add("P1(" & Rs_mastPara.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs_mastPara.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs_mastPara.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf Rs_mastPara.Fields("numberofparameter").Value = 4 Then
                        MastList.Columns.Add("P1(" & Rs_mastPara.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs_mastPara.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs_mastPara.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & Rs_mastPara.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf Rs_mastPara.Fields("numberofparameter").Value = 5 Then
                        MastList.Columns.Add("P1(" & Rs_mastPara.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & Rs_mastPara.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & Rs_mastPara.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & Rs_mastPara.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & Rs_mastPara.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If

                    ' Filter 6 holds one value, so at most one of these three blocks runs. Each
                    ' adds four columns in the same order the row code fills them: the line
                    ' quantity, pending, cleared, then the unit name.
                    If ReportFilters.Item(6) = "Main" Then
                        MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Right)
                    End If

                    If ReportFilters.Item(6) = "Alternate" Then
                        MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Right)
                    End If


                    If ReportFilters.Item(6) = "Sub" Then
                        MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Right)
                    End If

                    ' The charges column appears only when filter 7 is "Y". The row code checks
                    ' the same flag, so header and cell stay aligned.
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Charges", 100, HorizontalAlignment.Right)
                    End If
                    ' The reference number is always the last column, whatever other columns were
                    ' added.
                    MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Center)

                    ' The Details view is required for the added columns and their headers to show
                    ' at all.
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    'titles
                    MastListColTitles("Pending_job_charges_statement", MastList)

                    'labels
                    If Comp_CompanyDateType = CompanyDateTypeEnm Then
                        ' The date-range header uses the same choice of date format as the row
                        ' dates below.
                        Lbl_Header5.Text = "Date From : " & eCDate(ReportFilters.Item(3)) & " To : " & eCDate(ReportFilters.Item(4))
                    Else 'Georgian
                        Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
                    End If

                    ' Header 4 describes the account scope. SELECTED has no branch here, so the
                    ' label keeps whatever state LabelsHide left it in.
                    If ReportFilters.Item(0) = "ALL" Then
                        Lbl_Header4.Text = "All Accounts"
                    ElseIf ReportFilters.Item(0) = "GROUP" Then
                        Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(1)
                    ElseIf ReportFilters.Item(0) = "ONE" Then
                        Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(2)
                    ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                        Lbl_Header4.Text = "Account Category : " & ReportFilters.Item(2)
                    End If

                    'For main(Pending & Cleared) way of date should be refbalaance Date
                    Dim DateBatch As String
                    If ReportFilters.Item(11) = "Due" Then
                        DateBatch = " and ip.duedate>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                    Else
                        DateBatch = " and ip.dated>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                    End If
                    Dim DateBatch1 As String
                    If ReportFilters.Item(11) = "Due" Then
                        DateBatch1 = " and v.duedate>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and v.duedate<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                    Else
                        DateBatch1 = " and v.dated>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and v.dated<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                    End If
                    ' This buffer becomes the row's cells. The widest row in this branch has 16
                    ' cells: 5 fixed, 5 parameters, 4 quantity, 1 charges and 1 reference, at
                    ' indexes 0 to 15. That is why only the first 16 entries are reset for each
                    ' record.
                    Dim List(40) As String

                    Dim strsql As String

                    Dim itm As ListViewItem
                    Dim clearedqty As Double = 0
                    ' Outer select. Each VchItemRef row is returned with its parameter codes and
                    ' looked-up values, so that the quantity sums can be computed per reference.
                    strsql = "     select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,itemsrno,duedate,refcode, mainqty,altqty,subqty,para1,para2,para3,para4,para5,"
                    ' seriescode1 is read only when building the Tag of a row that has nothing
                    ' cleared.
                    strsql = strsql & " (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1, "
                    strsql = strsql & "  (select name from master1 as m where m.code=VchItemRef.partycode) as partyname, "

                    'Unit Add
                    strsql = strsql & "    (select name from master1 as m where m.code in  (select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit,"
                    ' Unit names come from the item's master row (mastertype 6). v1 points to the
                    ' main unit, v4 to the alternate unit and v8 to the sub unit, and each pointer
                    ' is resolved to a name in master1.
                    strsql = strsql & "   (select name from master1 as m where m.code in (select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit,"
                    strsql = strsql & " (select name from master1 as m where m.code in (select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit,"
                    'Unit add
                    strsql = strsql & "  (select " & ReportFilters(5) & " from master1 as m where m.code in  (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname,"
                    ' The pending sum covers every VchItemRef row with the same refcode, whatever
                    ' its method. The clear sum covers only method 2 rows. For example, a method 1
                    ' row of 10 plus method 2 rows totalling -4 gives pending 6 and clear -4, and
                    ' clear is shown negated later as 4.
                    strsql = strsql & "  (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as mainpendingqty,"
                    strsql = strsql & " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as mainclearqty,"

                    ' Same pair of sums over the alternate quantity.
                    strsql = strsql & " (select sum(altqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as altpendingqty,"
                    strsql = strsql & " (select sum(altqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as altclearqty,"

                    ' Same pair of sums over the sub quantity.
                    strsql = strsql & "  (select sum(subqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as subpendingqty,"
                    strsql = strsql & " (select sum(subqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as subclearqty"

                    ' Only method 1 rows with adjrectype 29 and voucher type 39 or 4 are listed.
                    ' Each report row is therefore an original reference line, and the Tag logic
                    ' below only has to handle types 4 and 39.
                    strsql = strsql & " from VchItemRef where    adjrectype in(29) and vchtype in (39,4) and method=1 "


                    ' Filter 11 decides whether the from/to range applies to duedate or to the
                    ' voucher date. Both ends of the range are inclusive.
                    If ReportFilters.Item(11) = "Due" Then
                        strsql = strsql & " and duedate >= " & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & " and duedate <= " & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & " "
                    Else
                        strsql = strsql & " and dated >= " & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & " "
                    End If
                    ' ALL adds no party condition.
                    If ReportFilters.Item(0) = "ALL" Then
                        strsql = strsql & ""
                    ElseIf ReportFilters.Item(0) = "GROUP" Then
                        ' GROUP keeps parties (mastertype 2) whose parentgrp is in the list built
                        ' by CH_identical from filter 1, with -1 appended after it.
                        strsql = strsql & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & CH_identical(ReportFilters.Item(1), False) + "-1))"
                    ElseIf ReportFilters.Item(0) = "ONE" Then
                        ' ONE matches the party by name or alias. Quotes are doubled so the value
                        ' stays inside the SQL string; for example A'B becomes A''B.
                        strsql = strsql & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                    ElseIf ReportFilters.Item(0) = "SELECTED" Then
                        ' SELECTED puts TempSelectedAccount into the IN clause as it is. It must
                        ' already hold a comma-separated list of party codes, or the query will
                        ' not parse.
                        strsql = strsql & "  and partycode in (" & TempSelectedAccount & ")"
                    ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                        ' CATEGORY keeps parties listed in mastercategory under the category named
                        ' in filter 2, resolved as master type 101.
                        strsql = strsql & "  and partycode in(select mastercode from mastercategory where catecode in (" & GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
                    End If



                    ' Wrapping the select as a derived table v lets the whole result, computed
                    ' columns included, be sorted by voucher date.
                    strsql = strsql & "  ) as v order by dated"


                    Dim Rs_VchItemRef As New ADODB.Recordset
                    ' The record set is walked once, top to bottom. Each row that passes the
                    ' pending check below becomes one list item.
                    Rs_VchItemRef = GlobalObjects.ObjExecuteQuery.RunSqlQueryReturn(strsql, 1)
                    ' i starts at 1 so that the bar reaches 100 on the last record. For example,
                    ' record 3 of 12 sets CInt(3 / 12 * 100) = 25.
                    i = 1
                    With Rs_VchItemRef
                        Do While Not .EOF = True
                            ' reportAbort is checked before each record. When set, the method
                            ' returns at once: rows added so far stay in the list, and the closing
                            ' steps at the end of the method do not run.
                            If reportAbort = True Then Exit Sub
                            PrgressBar.Value = (CInt(((i) / .RecordCount) * 100))
                            i = i + 1
                            ' Clearing the cells first stops values from the previous record
                            ' showing through when a field below is null and its cell is skipped.
                            List(0) = ""
                            List(1) = ""
                            List(2) = ""
                            List(3) = ""
                            List(4) = ""
                            List(5) = ""
                            List(6) = ""
                            List(7) = ""
                            List(8) = ""
                            List(9) = ""
                            List(10) = ""
                            List(11) = ""
                            List(12) = ""
                            List(13) = ""
                            List(14) = ""
                            List(15) = ""

                            ' ln1 is the column cursor. Each block writes its cells and moves ln1
                            ' on by exactly the number of columns it added to the header, so cells
                            ' land under the right headings.
                            Dim ln1 As Integer = 0


                            If IsDBNull(.Fields("mainclearqty").Value) = False Then clearedqty = .Fields("mainclearqty").Value

                            ' A reference whose main pending sum is zero is left out, even when
                            ' the report shows alternate or sub quantities. For example, a
                            ' reference fully cleared at 10 and -10 is skipped.
                            If .Fields("mainpendingqty").Value <> 0 Then
                                ' A null date leaves cell 0 blank, but the cursor still moves on
                                ' so the later cells keep their positions.
                                If Not IsDBNull(.Fields("Dated").Value) Then
                                    If Comp_CompanyDateType = CompanyDateTypeEnm Then
                                        List(ln1) = eCDate(.Fields("Dated").Value)
                                    Else
                                        List(ln1) = Format(.Fields("Dated").Value, "dd-MM-yyyy")
                                    End If

                                End If
                                ln1 = ln1 + 1
                                List(ln1) = Trim(.Fields("vchno").Value)
                                ln1 = ln1 + 1
                                ' The numeric voucher type is turned into its short display name
                                ' for the Type column.
                                List(ln1) = GlobalObjects.ObjMasterService.Vchtype2ShortName(CLng(.Fields("vchtype").Value))
                                ln1 = ln1 + 1
                                List(ln1) = .Fields("Partyname").Value
                                ln1 = ln1 + 1
                                'item
                                If Not IsDBNull(.Fields("itemname").Value) Then List(ln1) = .Fields("itemname").Value
                                ln1 = ln1 + 1

                                'parameters
                                If Rs_mastPara.Fields("numberofparameter").Value = 1 Then
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para1").Value)
                                    ln1 = ln1 + 1
                                ElseIf Rs_mastPara.Fields("numberofparameter").Value = 2 Then
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para1").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para2").Value)
                                    ln1 = ln1 + 1
                                ElseIf Rs_mastPara.Fields("numberofparameter").Value = 3 Then
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para1").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para2").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para3").Value)
                                    ln1 = ln1 + 1
                                ElseIf Rs_mastPara.Fields("numberofparameter").Value = 4 Then
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para1").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para2").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para3").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para4").Value)
                                    ln1 = ln1 + 1
                                ElseIf Rs_mastPara.Fields("numberofparameter").Value = 5 Then
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para1").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para2").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para3").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para4").Value)
                                    ln1 = ln1 + 1
                                    List(ln1) = GlobalObjects.ObjMasterService.MasterParameterCode2Name(.Fields("para5").Value)
                                    ln1 = ln1 + 1
                                End If


                                ' Each quantity cell is rounded to 2 places and added into the
                                ' footer slot with the same index. For example, an empty slot
                                ' becomes 0, then 2.5 after the first row and 3.75 after a second
                                ' row of 1.25.
                                If ReportFilters.Item(6) = "Main" Then
                                    If Not IsDBNull(.Fields("mainqty").Value) Then
                                        List(ln1) = Rnd2(.Fields("mainqty").Value, 2)
                                        ' An empty footer slot is set to 0 first, so that CDbl is
                                        ' never called on a blank string.
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainqty").Value), 2)
                                    End If
                                    ' The cursor moves on even when the field is null. The cell
                                    ' stays blank and its footer total is left unchanged.
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("mainpendingqty").Value) Then
                                        List(ln1) = Rnd2(.Fields("mainpendingqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainpendingqty").Value), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("mainclearqty").Value) Then
                                        ' The cleared sum is shown and totalled with its sign
                                        ' flipped. For example, a stored clear sum of -4 shows as
                                        ' 4.
                                        List(ln1) = Rnd2(.Fields("mainclearqty").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainclearqty").Value * -1), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    ' The unit name is text only and is never added to the footer.
                                    If Not IsDBNull(.Fields("M_unit").Value) Then List(ln1) = .Fields("M_unit").Value
                                    ln1 = ln1 + 1
                                End If


                                ' Same four cells as the Main block, using the alternate quantity,
                                ' its pending and cleared sums, and the alternate unit.
                                If ReportFilters.Item(6) = "Alternate" Then
                                    If Not IsDBNull(.Fields("Altqty").Value) Then
                                        List(ln1) = Rnd2(.Fields("Altqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("Altqty").Value), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("altpendingqty").Value) Then
                                        List(ln1) = Rnd2(.Fields("altpendingqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("altpendingqty").Value), 2)

                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("altclearqty").Value) Then
                                        ' The alternate cleared sum is negated the same way as the
                                        ' main one.
                                        List(ln1) = Rnd2(.Fields("altclearqty").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("altclearqty").Value * -1), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("A_unit").Value) Then List(ln1) = .Fields("A_unit").Value
                                    ln1 = ln1 + 1
                                End If


                                ' Same four cells again, using the sub quantity fields and the sub
                                ' unit.
                                If ReportFilters.Item(6) = "Sub" Then
                                    If Not IsDBNull(.Fields("SubQty").Value) Then
                                        List(ln1) = Rnd2(.Fields("SubQty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("SubQty").Value), 2)

                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("subpendingqty").Value) Then
                                        List(ln1) = Rnd2(.Fields("subpendingqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("subpendingqty").Value), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("subclearqty").Value) Then
                                        ' The sub cleared sum is negated the same way as the main
                                        ' one.
                                        List(ln1) = Rnd2(.Fields("subclearqty").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                        Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("subclearqty").Value * -1), 2)
                                    End If
                                    ln1 = ln1 + 1
                                    If Not IsDBNull(.Fields("S_unit").Value) Then List(ln1) = .Fields("S_unit").Value
                                    ln1 = ln1 + 1
                                End If

                                ' The charges cell shows MarkupPrice rounded to 2 places and adds
                                ' it to its footer slot. Unlike the quantities, it is not checked
                                ' for null first.
                                If ReportFilters.Item(7) = "Y" Then
                                    List(ln1) = Rnd2(.Fields("MarkupPrice").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("MarkupPrice").Value), 2)
                                    ln1 = ln1 + 1
                                End If




                                ' The reference number fills the last cell, matching the Ref No.
                                ' column that is always added last.
                                List(ln1) = .Fields("refno").Value
                                ln1 = ln1 + 1


                                ' The whole 41-entry buffer is passed in. The cells that matter
                                ' are the ones at indexes below ln1.
                                itm = New ListViewItem(List)
                                ' clearedqty is reset and read again here, so the Tag below
                                ' depends only on this record's main clear sum.
                                clearedqty = 0
                                If IsDBNull(.Fields("mainclearqty").Value) = False Then clearedqty = .Fields("mainclearqty").Value
                                ' With nothing cleared, the Tag is "vchcode;vchtype;seriescode;",
                                ' pointing at the voucher itself. With some quantity cleared, it
                                ' starts with a report key ending in 2 for type 4 or 3 for type
                                ' 39, followed by the date range, voucher number, quantity mode
                                ' and charges flag.
                                If (clearedqty = 0 And .Fields("vchtype").Value = 4) Then
                                    itm.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("seriescode1").Value & ";"
                                ElseIf (clearedqty <> 0 And .Fields("vchtype").Value = 4) Then
                                    ' The fields of this drill-down key are separated by
                                    ' semicolons, in this order: key, from date, to date, voucher
                                    ' number, filter 6 and filter 7.
                                    itm.Tag = "Pending_job_charges_statement2;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & .Fields("vchno").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"

                                ElseIf (clearedqty = 0 And .Fields("vchtype").Value = 39) Then
                                    itm.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("seriescode1").Value & ";"

                                ElseIf (clearedqty <> 0 And .Fields("vchtype").Value = 39) Then
                                    itm.Tag = "Pending_job_charges_statement3;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & .Fields("vchno").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"
                                End If

                                ' The item is added only for rows that passed the pending check
                                ' above, so skipped references never show in the list.
                                MastList.Items.Add(itm)
                            End If
                            ' The cursor advances for every record, including skipped ones.
                            ' Without this, the loop would never end.
                            .MoveNext()
                        Loop
                    End With
                    ' Moves to the next parameter configuration. The columns, headers, query and
                    ' rows above are built again for it.
                    Rs_mastPara.MoveNext()
                Loop
            Else


                ' Layout without parameters. The columns and cells are the same as above, minus
                ' the P columns, and everything is built once.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)


                ' At most one quantity mode matches filter 6, and each adds four columns in the
                ' order the row code fills them.
                If ReportFilters.Item(6) = "Main" Then
                    MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Right)
                End If

                If ReportFilters.Item(6) = "Alternate" Then
                    MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Right)
                End If


                If ReportFilters.Item(6) = "Sub" Then
                    MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Right)
                End If

                ' The charges column depends on filter 7, exactly as in the parameter layout.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Charges", 100, HorizontalAlignment.Right)
                End If
                ' Ref No. is always the last column here as well.
                MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Center)

                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                'titles
                MastListColTitles("Pending_job_charges_statement", MastList)

                'labels
                If Comp_CompanyDateType = CompanyDateTypeEnm Then
                    ' The header date format follows the same company date setting as the row
                    ' dates.
                    Lbl_Header5.Text = "Date From : " & eCDate(ReportFilters.Item(3)) & " To : " & eCDate(ReportFilters.Item(4))
                Else 'Georgian
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
                End If

                ' The account header text is the same as in the parameter layout. SELECTED again
                ' gets no text.
                If ReportFilters.Item(0) = "ALL" Then
                    Lbl_Header4.Text = "All Accounts"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(1)
                ElseIf ReportFilters.Item(0) = "ONE" Then
                    Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(2)
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    Lbl_Header4.Text = "Account Category : " & ReportFilters.Item(2)
                End If

                'For main(Pending & Cleared) way of date should be refbalaance Date
                Dim DateBatch As String
                If ReportFilters.Item(11) = "Due" Then

                    DateBatch = " and ip.duedate>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    DateBatch = " and ip.dated>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If
                Dim DateBatch1 As String
                If ReportFilters.Item(11) = "Due" Then
                    DateBatch1 = " and v.duedate>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and v.duedate<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                Else
                    DateBatch1 = " and v.dated>=" & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & "  and v.dated<=" & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & ""
                End If

                ' The widest row in this layout has 11 cells: 5 fixed, 4 quantity, 1 charges and 1
                ' reference. Resetting the first 16 entries therefore covers every index written.
                Dim List(40) As String

                Dim strsql As String

                Dim itm As ListViewItem
                Dim clearedqty As Double = 0
                ' Same query as the parameter layout, except that para1 to para5 are not selected
                ' because no parameter cells are written.
                strsql = "     select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,itemsrno,duedate,refcode, mainqty,altqty,subqty,"
                strsql = strsql & " (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1, "
                strsql = strsql & "  (select name from master1 as m where m.code=VchItemRef.partycode) as partyname, "

                'Unit Add
                strsql = strsql & "    (select name from master1 as m where m.code in  (select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit,"
                strsql = strsql & "   (select name from master1 as m where m.code in (select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit,"
                strsql = strsql & " (select name from master1 as m where m.code in (select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit,"
                'Unit add
                strsql = strsql & "  (select " & ReportFilters(5) & " from master1 as m where m.code in  (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname,"
                ' The pending sum covers all rows with the same refcode, and the clear sum only
                ' method 2 rows, as in the other layout.
                strsql = strsql & "  (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as mainpendingqty,"
                strsql = strsql & " (select sum(mainqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as mainclearqty,"

                strsql = strsql & " (select sum(altqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as altpendingqty,"
                strsql = strsql & " (select sum(altqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as altclearqty,"

                strsql = strsql & "  (select sum(subqty) from VchItemRef as v where v.refcode=VchItemRef.refcode  ) as subpendingqty,"
                strsql = strsql & " (select sum(subqty) from VchItemRef as v where v.refcode=VchItemRef.refcode and v.method=2 ) as subclearqty"

                ' Only original method 1 reference lines of types 39 and 4 with adjrectype 29 are
                ' listed.
                strsql = strsql & " from VchItemRef where    adjrectype in(29) and vchtype in (39,4) and method=1 "


                ' The date range applies to duedate when filter 11 is "Due" and to the voucher
                ' date otherwise, with both ends inclusive.
                If ReportFilters.Item(11) = "Due" Then
                    strsql = strsql & " and duedate >= " & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & " and duedate <= " & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & " "
                Else
                    strsql = strsql & " and dated >= " & SqlDateStr(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & SqlDateStr(CDate(ReportFilters.Item(4)), 0, False) & " "
                End If
                If ReportFilters.Item(0) = "ALL" Then
                    strsql = strsql & ""
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    ' The group party filter is built exactly as in the parameter layout.
                    strsql = strsql & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & CH_identical(ReportFilters.Item(1), False) + "-1))"
                ElseIf ReportFilters.Item(0) = "ONE" Then
                    ' Quotes in the account name or alias are doubled before being placed in the
                    ' literal.
                    strsql = strsql & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    ' TempSelectedAccount must already be a comma-separated list of party codes
                    ' for this IN clause.
                    strsql = strsql & "  and partycode in (" & TempSelectedAccount & ")"
                ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                    strsql = strsql & "  and partycode in(select mastercode from mastercategory where catecode in (" & GlobalObjects.ObjMasterService.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
                End If


                ' The rows are sorted by voucher date so the list reads in date order.
                strsql = strsql & "  ) as v order by dated"

                Dim Rs_VchItemRef As New ADODB.Recordset
                Rs_VchItemRef = GlobalObjects.ObjExecuteQuery.RunSqlQueryReturn(strsql, 1)
                i = 1
                With Rs_VchItemRef
                    Do While Not .EOF = True
                        ' The abort flag is checked before each record. When set, the method
                        ' returns at once and skips the closing steps.
                        If reportAbort = True Then Exit Sub
                        ' Progress is the share of records visited so far, out of RecordCount.
                        PrgressBar.Value = (CInt(((i) / .RecordCount) * 100))

                        i = i + 1
                        ' Resetting these cells stops the previous record's values from leaking
                        ' into cells that are skipped because a field is null.
                        List(0) = ""
                        List(1) = ""
                        List(2) = ""
                        List(3) = ""
                        List(4) = ""
                        List(5) = ""
                        List(6) = ""
                        List(7) = ""
                        List(8) = ""
                        List(9) = ""
                        List(10) = ""
                        List(11) = ""
                        List(12) = ""
                        List(13) = ""
                        List(14) = ""
                        List(15) = ""

                        Dim ln1 As Integer = 0


                        If IsDBNull(.Fields("mainclearqty").Value) = False Then clearedqty = .Fields("mainclearqty").Value

                        ' References with a zero main pending sum are left out, whatever quantity
                        ' mode is chosen.
                        If .Fields("mainpendingqty").Value <> 0 Then
                            If Not IsDBNull(.Fields("Dated").Value) Then
                                If Comp_CompanyDateType = CompanyDateTypeEnm Then
                                    List(ln1) = eCDate(.Fields("Dated").Value)
                                Else
                                    List(ln1) = Format(.Fields("Dated").Value, "dd-MM-yyyy")
                                End If

                            End If
                            ln1 = ln1 + 1
                            List(ln1) = Trim(.Fields("vchno").Value)
                            ln1 = ln1 + 1
                            List(ln1) = GlobalObjects.ObjMasterService.Vchtype2ShortName(CLng(.Fields("vchtype").Value))
                            ln1 = ln1 + 1
                            List(ln1) = .Fields("Partyname").Value
                            ln1 = ln1 + 1
                            'item
                            If Not IsDBNull(.Fields("itemname").Value) Then
                                List(ln1) = .Fields("itemname").Value
                                ln1 = ln1 + 1
                            Else
                                List(ln1) = ""
                                ln1 = ln1 + 1
                            End If

                            If ReportFilters.Item(6) = "Main" Then
                                If Not IsDBNull(.Fields("mainqty").Value) Then
                                    List(ln1) = Rnd2(.Fields("mainqty").Value, 2)
                                    ' Empty footer slots are set to 0 before the rounded quantity
                                    ' is added.
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainqty").Value), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("mainpendingqty").Value) Then
                                    List(ln1) = Rnd2(.Fields("mainpendingqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainpendingqty").Value), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("mainclearqty").Value) Then
                                    ' The main cleared sum is negated for both display and total.
                                    ' For example, -4 shows as 4.
                                    List(ln1) = Rnd2(.Fields("mainclearqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("mainclearqty").Value * -1), 2)
                                End If
                                ln1 = ln1 + 1
                                ' A null unit writes a blank cell and still advances the cursor,
                                ' keeping the charges and reference cells in place.
                                If Not IsDBNull(.Fields("M_unit").Value) Then
                                    List(ln1) = .Fields("M_unit").Value
                                    ln1 = ln1 + 1
                                Else
                                    List(ln1) = ""
                                    ln1 = ln1 + 1
                                End If

                            End If




                            If ReportFilters.Item(6) = "Alternate" Then
                                If Not IsDBNull(.Fields("Altqty").Value) Then
                                    List(ln1) = Rnd2(.Fields("Altqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("Altqty").Value), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("altpendingqty").Value) Then
                                    List(ln1) = Rnd2(.Fields("altpendingqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("altpendingqty").Value), 2)

                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("altclearqty").Value) Then
                                    ' The alternate cleared sum is negated the same way.
                                    List(ln1) = Rnd2(.Fields("altclearqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("altclearqty").Value * -1), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("A_unit").Value) Then
                                    List(ln1) = .Fields("A_unit").Value
                                    ln1 = ln1 + 1
                                Else
                                    List(ln1) = ""
                                    ln1 = ln1 + 1
                                End If
                            End If


                            If ReportFilters.Item(6) = "Sub" Then
                                If Not IsDBNull(.Fields("SubQty").Value) Then
                                    List(ln1) = Rnd2(.Fields("SubQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("SubQty").Value), 2)

                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("subpendingqty").Value) Then
                                    List(ln1) = Rnd2(.Fields("subpendingqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("subpendingqty").Value), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("subclearqty").Value) Then
                                    ' The sub cleared sum is negated the same way.
                                    List(ln1) = Rnd2(.Fields("subclearqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                    Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("subclearqty").Value * -1), 2)
                                End If
                                ln1 = ln1 + 1
                                If Not IsDBNull(.Fields("S_unit").Value) Then
                                    List(ln1) = .Fields("S_unit").Value
                                    ln1 = ln1 + 1
                                Else
                                    List(ln1) = ""
                                    ln1 = ln1 + 1
                                End If
                            End If

                            If ReportFilters.Item(7) = "Y" Then
                                ' MarkupPrice is rounded to 2 places and totalled into the charges
                                ' footer slot.
                                List(ln1) = Rnd2(.Fields("MarkupPrice").Value, 2)
                                If Len(Trim(Throw_Total_Footer(ln1))) = 0 Then Throw_Total_Footer(ln1) = 0
                                Throw_Total_Footer(ln1) = Rnd2(CDbl(Throw_Total_Footer(ln1)) + CDbl(.Fields("MarkupPrice").Value), 2)
                                ln1 = ln1 + 1
                            End If




                            ' The reference number always goes into the last used cell.
                            List(ln1) = .Fields("refno").Value
                            ln1 = ln1 + 1


                            itm = New ListViewItem(List)
                            clearedqty = 0
                            ' The Tag depends on this record's main clear sum. A null sum counts
                            ' as zero, so the row links straight to its voucher.
                            If IsDBNull(.Fields("mainclearqty").Value) = False Then clearedqty = .Fields("mainclearqty").Value
                            ' Zero cleared gives a "vchcode;vchtype;seriescode;" Tag. Nonzero
                            ' gives a drill-down key ending in 2 for type 4 or 3 for type 39,
                            ' carrying the filter dates, voucher number, quantity mode and charges
                            ' flag.
                            If (clearedqty = 0 And .Fields("vchtype").Value = 4) Then
                                itm.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("seriescode1").Value & ";"
                            ElseIf (clearedqty <> 0 And .Fields("vchtype").Value = 4) Then
                                itm.Tag = "Pending_job_charges_statement2;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & .Fields("vchno").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"

                            ElseIf (clearedqty = 0 And .Fields("vchtype").Value = 39) Then
                                itm.Tag = .Fields("vchcode").Value & ";" & .Fields("vchtype").Value & ";" & .Fields("seriescode1").Value & ";"

                            ElseIf (clearedqty <> 0 And .Fields("vchtype").Value = 39) Then
                                itm.Tag = "Pending_job_charges_statement3;" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & .Fields("vchno").Value & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";"
                            End If

                            ' Only rows that passed the pending check are added.
                            MastList.Items.Add(itm)
                        End If
                        ' The cursor advances for skipped records as well, so the loop always
                        ' ends.
                        .MoveNext()
                    Loop
                End With
            End If
            ' The closing steps set the same flags as the short refresh branch at the top,
            ' including reportAbort. The row loops stop as soon as this flag is True.
            tmpentercnt = True
            reportAbort = True
            ' The progress bar is hidden once all rows are in. The message pump then lets the list
            ' and labels repaint before control returns.
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub


End Class
