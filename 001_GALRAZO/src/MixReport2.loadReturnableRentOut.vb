' Builds the report headed "Pending RGP (Party Wise)- details" for one party and one item into a
' ListView, reading every filter by position from ReportFilters. A call that finds RefreshReport
' checked and ReportReload already True only raises the abort flags. Any other call clears the
' list and takes one of two paths. The parameter-wise path reads the item group's parameterconfig
' row to add parameter columns and picks unit columns by mode; the plain path shows a single main
' unit. Each path builds a SQL string of correlated sums over vchitemref, runs it through
' QueryExecutor and turns each row into a ListViewItem whose cells line up with the columns added
' just before. Quantity and amount totals are kept in Throw_Total_Footer by column index, and
' every path ends at ReportDone, which sets the list view style and hides the progress bar.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the party name and 1 the item name. Index 2 is
    ''' "ALL" or another value that turns on the mccode filter, and 4 is the name of the type-11
    ''' master used for that filter. Indexes 5 and 6 are the from and to dates, 7 is "Y" for price
    ''' and amount columns, 8 is "Y" for the parameter-wise layout, and 9 is the unit mode.
    ''' Throw_Total_Footer is indexed by column and needs a slot for each quantity or amount column
    ''' of the widest layout. With five parameters, "All" mode and prices, that reaches index 19.
    ''' </summary>
    Sub loadReturnableRentOut(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList _
                                     , ByRef Throw_Total_Footer() As String,
                                     ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                     ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                         ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' ITmRecordSet holds the item rows of the parameter-wise path and ItemName those of the
        ' plain path. Both are filled by QueryExecutor.RunSqlQueryReturn with the SQL text built
        ' below, and both are read row by row with EOF and MoveNext.
        Dim ITmRecordSet As ADODB.Recordset, ItemName As ADODB.Recordset
        ' ref keeps the refcode of the previous parameter-wise row so a reference number is
        ' printed only on the first row of each run of equal refcodes. It starts at -1 so the
        ' first row always prints its number, unless a stored refcode is itself -1.
        Dim itemcode As Long, ref As Long
        ' Item-group settings for the item named in ReportFilters(1). Only ParameterConfigType is
        ' read, to choose between the query that looks up group -1 and the query that looks up the
        ' item's parent group.
        Dim ParaWise1 As MasterConfig.udtMasterItemGrp
        Dim iSQL As String
        ' Rows of parameterconfig for the item's group. numberofparameter and p1 to p5 of the
        ' current row decide both the parameter headers and how many para fields each report row
        ' shows. The row loop therefore reads the same current row that the headers were built
        ' from, and the row only moves after all report rows are written.
        Dim ITM_Groupset As ADODB.Recordset
        ' Next free cell index in Item_Array_Column for the current parameter-wise row. Every
        ' written cell moves it on by one, and the same value addresses that cell's footer total
        ' in Throw_Total_Footer, so cell position and total position never differ.
        Dim cnt As Integer


        ' ReportReload is True once a call has started building, because the Else branch sets it.
        ' A later call made while RefreshReport is checked therefore loads nothing: it raises the
        ' abort flags, hides the progress bar and falls through to ReportDone. A call with the box
        ' unchecked always rebuilds.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            ' tmpentercnt is only set here; this method never reads it.
            AppGlobals.tmpentercnt = True
            ' A row loop already running checks reportAbort before each row and stops when it sees
            ' True. DoEvents in the next lines gives the form a chance to process pending
            ' messages.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar and handle pending input before
            ' ReportDone runs.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work, so a later call with RefreshReport checked takes the abort
            ' branch instead of building a second time.
            ReportReload = True
            ' The heading text is the same for both layouts; the filter-specific lines go into the
            ' header labels further down.
            LableHading.Text = "Pending RGP (Party Wise)- details "

            ' Items and columns are removed before new columns are added. Otherwise the new
            ' columns would follow those of the previous report and the cell indexes written by
            ' the row loops would no longer match their headers.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The heading labels and Throw_Total_Footer go through Clear_Label_Heading before this
            ' method writes new headings and adds row values to the totals.
            Call Clear_Label_Heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call Clear_Label_Heading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(8) = "Y" selects the parameter-wise layout, in which rows and sums are
            ' split by para1 to para5. Any other value takes the plain layout at the Else branch
            ' near the end.
            If ReportFilters(8) = "Y" Then
                ' The item name from ReportFilters(1) becomes its master code with type 6, then
                ' the parent group code of that item, and the group's settings are loaded from it.
                ParaWise1 = MasterFileConfig.LoadItemGrpMaster(AccessToMaster.MasterCode2ParGrpCode(AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0)))

                ' With no parameter configuration the query asks for itemgrpcode in(-1). It
                ' matches only parameterconfig rows stored under group -1; if there are none,
                ' RecordCount is 0 and the branch adds no columns and no rows.
                If ParaWise1.ParameterConfigType = MasterConfig.ParameterWiseConfig.NoParameter Then
                    iSQL = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' The subquery takes parentgrp from the item's master1 row, so the
                    ' configuration read belongs to the item's own group. The item code is joined
                    ' into the SQL as text.
                    iSQL = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & ")"
                End If

                ITM_Groupset = New ADODB.Recordset
                ITM_Groupset = QueryExecutor.RunSqlQueryReturn(iSQL, 1)
                ' Guard: with no configuration row the parameter-wise report stays empty, without
                ' columns, and control goes straight to ReportDone.
                If ITM_Groupset.RecordCount > 0 Then
                    ' Each configuration row adds its own full column set and runs the item query
                    ' again. With one row the list gets one set of columns and one pass over the
                    ' items.
                    Do While ITM_Groupset.EOF = False
                        ' Columns are added in the order the row loop writes cells: reference
                        ' number, item name, parameters, unit blocks, then amount. Adding,
                        ' removing or reordering a column here needs the matching change in the
                        ' cell code, or later values land under the wrong headers.
                        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

                        If ReportFilters(8) = "Y" Then
                            ' A numberofparameter from 1 to 5 adds that many columns, headed P1 to
                            ' P5 with the configured name in brackets, e.g. "P1(Size)" when p1
                            ' holds Size. Any other value adds no parameter columns, and the row
                            ' loop then writes no parameter cells either.
                            If ITM_Groupset.Fields("numberofparameter").Value = 1 Then
                                MastList.Columns.Add("P1(" & ITM_Groupset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf ITM_Groupset.Fields("numberofparameter").Value = 2 Then
                                MastList.Columns.Add("P1(" & ITM_Groupset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & ITM_Groupset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf ITM_Groupset.Fields("numberofparameter").Value = 3 Then
                                MastList.Columns.Add("P1(" & ITM_Groupset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & ITM_Groupset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & ITM_Groupset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf ITM_Groupset.Fields("numberofparameter").Value = 4 Then
                                MastList.Columns.Add("P1(" & ITM_Groupset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & ITM_Groupset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & ITM_Groupset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & ITM_Groupset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf ITM_Groupset.Fields("numberofparameter").Value = 5 Then
                                MastList.Columns.Add("P1(" & ITM_Groupset.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & ITM_Groupset.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & ITM_Groupset.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & ITM_Groupset.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P5(" & ITM_Groupset.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            End If
                        End If

                        ' ReportFilters(9) picks the unit columns. "All" shows main, alternate and
                        ' sub units; "Both" shows blocks according to the AltUnit and SubUnit
                        ' flags; every other value gets one block. A block is unit name, ordered
                        ' quantity and pending quantity, plus a price when ReportFilters(7) is
                        ' "Y".
                        If ReportFilters(9) = "All" Then
                            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                            ' Price columns appear only when ReportFilters(7) is "Y". The row loop
                            ' writes a price cell under the same test, which keeps header and cell
                            ' counts equal.
                            If ReportFilters(7) = "Y" Then
                                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                            End If
                            MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters(7) = "Y" Then
                                MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                            End If
                            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters(7) = "Y" Then
                                MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                            End If
                        ElseIf ReportFilters(9) = "Both" Then
                            ' In "Both" mode each true flag adds a block that begins with the
                            ' main-unit columns. With both flags on, the main-unit columns appear
                            ' twice: once before the alternate columns and once before the sub
                            ' columns. The row loop writes the main values twice to match.
                            If Comp_UnitManagement.AltUnit = True Then
                                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters(7) = "Y" Then
                                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                                End If
                                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters(7) = "Y" Then
                                    MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                                End If
                            End If

                            ' The sub part repeats the main-unit columns ahead of the sub-unit
                            ' columns whether or not the alternate part already added them.
                            If Comp_UnitManagement.SubUnit = True Then
                                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters(7) = "Y" Then
                                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                                End If
                                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters(7) = "Y" Then
                                    MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                                End If
                            End If
                        Else
                            ' Used for "Main", "Alternate", "Sub" and any other value. For the
                            ' first three, the query names the fields unit, qty1, pqty1 and amt
                            ' whichever unit is chosen, so one header set fits all of them.
                            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters(7) = "Y" Then
                                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                            End If
                        End If
                        ' One amount column closes every parameter-wise layout when prices are on.
                        ' Its cell is written after all unit blocks, at the end of the row code.
                        If ReportFilters(7) = "Y" Then
                            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                        End If

                        ' Header labels show the party and item names as given in the filters.
                        ' Lbl_Header3 is not written by this method.
                        Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
                        Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
                        ' When the company date type is FiscalYear, the dates go through
                        ' GetDateFormatString. Otherwise CDate parses the stored filter text and
                        ' Format writes day, month and four-digit year separated by hyphens.
                        If AppGlobals.Comp_CompanyDateType = FiscalYear Then
                            Lbl_Header5.Text = "From : " & GetDateFormatString(ReportFilters(5)) & " To : " & GetDateFormatString(ReportFilters(6))
                        Else
                            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                        End If

                        ' Cells of one list row: 41 slots, indexes 0 to 40, of which the widest
                        ' layout uses 0 to 19. All slots are handed to the ListViewItem, so unused
                        ' ones become empty subitems beyond the visible columns.
                        Dim Item_Array_Column(40) As String
                        Dim rowCount As Integer

                        ' Reset before each query so the first row of the new result prints its
                        ' reference number.
                        itemcode = -1
                        ref = -1
                        Dim SQLQuery As String
                        ' The inner select reads each matching voucher row plus names looked up in
                        ' master1: mcname from type 11, the party name (pname) and the item name
                        ' (Iname). It also reads the series code from tran1. The trailing comma
                        ' expects the unit-mode fields appended next.
                        SQLQuery = "select * from(select dated,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

                        ' Each unit block appends four correlated subqueries: ordered quantity,
                        ' pending quantity, unit name and amount. The sums are tied to the outer
                        ' row by refcode and all five para fields, so each parameter combination
                        ' of a reference gets its own figures.
                        If ReportFilters(9) = "All" Then
                            ' ReportFilters(2) = "ALL" leaves mccode out of the sums. Any other
                            ' value adds ip.mccode equal to the code of the type-11 master named
                            ' in ReportFilters(4) to every sum, and the outer rows are filtered
                            ' the same way further down.
                            If ReportFilters(2) = "ALL" Then
                                ' mqty1 sums Mainqty over rows with vchtype 11, rectype 64 and
                                ' method 1 for the same item, party, refcode and parameters. There
                                ' is no date condition here, so rows dated outside the report
                                ' period still count.
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                ' mpqty1 drops the vchtype 11 and method 1 conditions. It sums
                                ' Mainqty of every rectype-64 row with a nonzero vchtype for the
                                ' same reference and parameters, so entries of other voucher types
                                ' and methods add in alongside the ordered rows.
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                ' The item's master1 row (type 6) keeps the main unit code in v1;
                                ' the name of the master1 row with that code becomes munit. The
                                ' alternate and sub blocks read v4 and v8 in the same way.
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                ' mamt sums the amount column under exactly the conditions of
                                ' mqty1. The row loop divides it by mqty1 for the main price and
                                ' shows it in the amount column.
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            Else
                                ' Same four fields as the "ALL" branch, each with the extra
                                ' ip.mccode condition; the aliases stay the same so the row loop
                                ' does not depend on the mccode choice.
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            End If

                            If ReportFilters(2) = "ALL" Then
                                ' The alternate block mirrors the main block with Altqty and the
                                ' aliases aqty1, apqty1, aunit and aamt. aamt sums the same amount
                                ' column as mamt under the same conditions.
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                            Else
                                ' Alternate fields with the mccode condition added, under the same
                                ' aliases as the "ALL" branch.
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                            End If

                            If ReportFilters(2) = "ALL" Then
                                ' The sub block uses Subqty and the unit code in v8. samt ends
                                ' without a comma because it is the last field before the from
                                ' clause in "All" mode.
                                SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                            Else
                                ' Sub fields with the mccode condition; this branch also ends at
                                ' samt with no comma.
                                SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                            End If
                        ElseIf ReportFilters(9) = "Both" Then
                            ' "Both" builds the alternate part only when AltUnit is True. The part
                            ' ends at aamt with no comma, and the sub part below supplies its own
                            ' leading comma.
                            If Comp_UnitManagement.AltUnit = True Then
                                If ReportFilters(2) = "ALL" Then
                                    ' Main fields for the alternate part of "Both"; the trailing
                                    ' comma lets the alternate fields follow directly.
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                                Else
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                                End If

                                If ReportFilters(2) = "ALL" Then
                                    ' The alternate fields end at aamt, so with SubUnit False this
                                    ' is the end of the select list before the from clause.
                                    SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"
                                Else
                                    SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"
                                End If
                            End If

                            ' The sub part is appended only when SubUnit is True, and its
                            ' main-field section depends on AltUnit. Whichever route is taken, the
                            ' select list ends with samt, the last field before the from clause.
                            If Comp_UnitManagement.SubUnit = True Then
                                If Comp_UnitManagement.AltUnit = True Then
                                    ' The main-unit fields are already selected above, so only the
                                    ' separator is added before the sub-unit fields.
                                    SQLQuery = SQLQuery & ","
                                ElseIf ReportFilters(2) = "ALL" Then
                                    ' Without AltUnit the main fields are appended here, ending in
                                    ' a comma so the sub fields follow directly. The row loop
                                    ' reads these same aliases for the main block of the sub part.
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                                Else
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                                End If

                                If ReportFilters(2) = "ALL" Then
                                    ' Sub fields of "Both", named as in "All" mode, so the row
                                    ' code reads sqty1, spqty1, sunit and samt under either mode.
                                    SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                                Else
                                    SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                    SQLQuery = SQLQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                                End If
                            End If
                        ElseIf ReportFilters(9) = "Main" Then
                            ' "Main", "Alternate" and "Sub" each append one block under the shared
                            ' aliases qty1, pqty1, unit and amt. They differ only in the quantity
                            ' column (Mainqty, Altqty, subqty) and the unit field (v1, v4, v8).
                            ' The row loop's final Else branch reads these aliases.
                            If ReportFilters(2) = "ALL" Then
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        ElseIf ReportFilters(9) = "Alternate" Then
                            If ReportFilters(2) = "ALL" Then
                                ' Alternate-only mode: Altqty sums and the v4 unit under the
                                ' shared aliases.
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        ElseIf ReportFilters(9) = "Sub" Then
                            If ReportFilters(2) = "ALL" Then
                                ' Sub-only mode: subqty sums and the v8 unit under the shared
                                ' aliases.
                                SQLQuery = SQLQuery & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                SQLQuery = SQLQuery & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                SQLQuery = SQLQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        End If

                        ' The outer rows are the vchtype 11, method 1, rectype 64 rows of the
                        ' chosen item and party. The condition refcode=vchitemref.refcode compares
                        ' each row with itself, so it only excludes rows whose refcode is null.
                        SQLQuery = SQLQuery & "  from vchitemref where vchtype in(11) and method=1 and rectype = 64    and refcode=vchitemref.refcode and itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  "

                        ' Both ends of the date range are inclusive. Only the outer rows are
                        ' limited by date; the subquery sums are not.
                        SQLQuery = SQLQuery & "  and dated>=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(6)), 0, False)

                        ' The empty Then branch means "ALL" adds no mccode condition to the outer
                        ' rows.
                        If ReportFilters(2) = "ALL" Then
                        Else
                            SQLQuery = SQLQuery & " and mccode =" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & " "
                        End If

                        ' Grouping on every plain column collapses identical voucher rows into
                        ' one. The outer select then sorts by item name, refcode, date and voucher
                        ' code, which keeps rows of one reference together for the
                        ' reference-number test in the loop.
                        SQLQuery = SQLQuery & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,para1,para2,para3,para4,para5,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

                        ITmRecordSet = New ADODB.Recordset
                        ' The same SQL text is built and run again for each configuration row of
                        ' ITM_Groupset.
                        ITmRecordSet = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)


                        ' i counts the rows reached so far and drives the progress bar.
                        Dim i As Integer
                        i = 1
                        ' One list row per query row. A raised reportAbort jumps to ReportDone,
                        ' which leaves both this loop and the configuration loop at once.
                        Do While ITmRecordSet.EOF = False
                            If AppGlobals.reportAbort Then GoTo ReportDone
                            ' Progress is the share of rows reached. With 8 rows, the first sets
                            ' 1/8*100 = 12.5, which converts to 12 for the integer Value, and the
                            ' last sets 100.
                            PrgressBar.Value = (i / ITmRecordSet.RecordCount) * 100
                            i = i + 1
                            ' Slots 0 to 15 are blanked one by one and slots 16 and above in the
                            ' loop after them, so no slot keeps the previous row's text. With five
                            ' parameters, "All" mode and prices, a row reaches index 19.
                            Item_Array_Column(0) = ""
                            Item_Array_Column(1) = ""
                            Item_Array_Column(2) = ""
                            Item_Array_Column(3) = ""
                            Item_Array_Column(4) = ""
                            Item_Array_Column(5) = ""
                            Item_Array_Column(6) = ""
                            Item_Array_Column(7) = ""
                            Item_Array_Column(8) = ""
                            Item_Array_Column(9) = ""
                            Item_Array_Column(10) = ""
                            Item_Array_Column(11) = ""
                            Item_Array_Column(12) = ""
                            Item_Array_Column(13) = ""
                            Item_Array_Column(14) = ""
                            Item_Array_Column(15) = ""
                            For k As Integer = 16 To UBound(Item_Array_Column)
                                Item_Array_Column(k) = ""
                            Next

                            cnt = 0
                            ' Rows arrive sorted by refcode within an item name, so the reference
                            ' number shows only on the first row of each run. For example,
                            ' refcodes 7, 7, 9 give refno, an empty cell, then refno.
                            If ref <> ITmRecordSet.Fields("refcode").Value Then
                                Item_Array_Column(cnt) = ITmRecordSet.Fields("refno").Value
                                cnt = cnt + 1
                            Else
                                Item_Array_Column(cnt) = ""
                                cnt = cnt + 1
                            End If

                            ' Updated after the test, so the next row compares with this one.
                            ref = ITmRecordSet.Fields("refcode").Value
                            Item_Array_Column(cnt) = ITmRecordSet.Fields("Iname").Value
                            cnt = cnt + 1
                            ' Parameter cells follow the same numberofparameter rule as the
                            ' headers, using the current ITM_Groupset row. Each stored para code
                            ' is turned into its name by MasterParameterCode2Name.
                            If ReportFilters(8) = "Y" Then
                                If ITM_Groupset.Fields("numberofparameter").Value = 1 Then
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para1").Value)
                                    cnt = cnt + 1
                                ElseIf ITM_Groupset.Fields("numberofparameter").Value = 2 Then
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para1").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para2").Value)
                                    cnt = cnt + 1
                                ElseIf ITM_Groupset.Fields("numberofparameter").Value = 3 Then
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para1").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para2").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para3").Value)
                                    cnt = cnt + 1
                                ElseIf ITM_Groupset.Fields("numberofparameter").Value = 4 Then
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para1").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para2").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para3").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para4").Value)
                                    cnt = cnt + 1
                                ElseIf ITM_Groupset.Fields("numberofparameter").Value = 5 Then
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para1").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para2").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para3").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para4").Value)
                                    cnt = cnt + 1
                                    Item_Array_Column(cnt) = AccessToMaster.MasterParameterCode2Name(ITmRecordSet.Fields("para5").Value)
                                    cnt = cnt + 1
                                End If
                            End If

                            ' The unit-mode test repeats the header test, so the cells written
                            ' here fill the columns added for the same mode.
                            If ReportFilters(9) = "All" Then
                                ' A DBNull sum, from no matching rows, writes neither the unit nor
                                ' the ordered quantity and leaves cnt unchanged. The next value
                                ' written then takes this column's place.
                                If Not IsDBNull(ITmRecordSet.Fields("mqty1").Value) Then
                                    Item_Array_Column(cnt) = ITmRecordSet.Fields("munit").Value
                                    cnt = cnt + 1
                                    ' Quantities are shown and totalled as absolute values: -5
                                    ' becomes 5.00. Zero takes the Else branch as 0 * -1 = 0 and
                                    ' shows 0.00.
                                    If ITmRecordSet.Fields("mqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value, 2)
                                        ' An empty total slot is seeded with 0 so CDbl can read
                                        ' it. The slot then grows by the row value and is stored
                                        ' back as two-decimal text, e.g. "12.50" plus 3 gives
                                        ' "15.50".
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If

                                End If

                                ' The pending quantity takes the next column under the same sign
                                ' rule and adds to its own footer slot. It has no unit cell of its
                                ' own and shares the unit shown before the ordered quantity.
                                If Not IsDBNull(ITmRecordSet.Fields("mpqty1").Value) Then
                                    If ITmRecordSet.Fields("mpqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                ' The price is the amount sum divided by the ordered quantity:
                                ' mamt 500 with mqty1 20 gives 25.00. The price adds nothing to
                                ' the footer.
                                If ReportFilters(7) = "Y" Then
                                    Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mamt").Value / ITmRecordSet.Fields("mqty1").Value, 2)
                                    cnt = cnt + 1
                                End If

                                ' The alternate block follows the same pattern with aqty1, apqty1
                                ' and aunit, starting at whatever cnt the main block left.
                                If Not IsDBNull(ITmRecordSet.Fields("aqty1").Value) Then
                                    Item_Array_Column(cnt) = ITmRecordSet.Fields("aunit").Value
                                    cnt = cnt + 1
                                    If ITmRecordSet.Fields("aqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("aqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("aqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If Not IsDBNull(ITmRecordSet.Fields("apqty1").Value) Then
                                    If ITmRecordSet.Fields("apqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("apqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("apqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("apqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("apqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If ReportFilters(7) = "Y" Then
                                    ' aamt holds the same amount sum as mamt, so the alternate
                                    ' price divides one amount by the alternate quantity. Amount
                                    ' 600 with mqty1 12 and aqty1 2 gives a main price of 50.00
                                    ' and an alternate price of 300.00.
                                    Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aamt").Value / ITmRecordSet.Fields("aqty1").Value, 2)
                                    cnt = cnt + 1
                                End If

                                ' Sub-unit block, same pattern with sqty1, spqty1 and sunit. It is
                                ' the last unit block in "All" mode, so the amount cell follows
                                ' it.
                                If Not IsDBNull(ITmRecordSet.Fields("sqty1").Value) Then
                                    Item_Array_Column(cnt) = ITmRecordSet.Fields("sunit").Value
                                    cnt = cnt + 1
                                    If ITmRecordSet.Fields("sqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("sqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("sqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("sqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If Not IsDBNull(ITmRecordSet.Fields("spqty1").Value) Then
                                    If ITmRecordSet.Fields("spqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("spqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("spqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("spqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("spqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If ReportFilters(7) = "Y" Then
                                    ' samt also equals the shared amount sum; the sub price is
                                    ' that amount over sqty1.
                                    Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("samt").Value / ITmRecordSet.Fields("sqty1").Value, 2)
                                    cnt = cnt + 1
                                End If

                            ElseIf ReportFilters(9) = "Both" Then
                                ' "Both" with AltUnit writes the main block and then the alternate
                                ' block, reading the fields the query built for that flag.
                                If Comp_UnitManagement.AltUnit = True Then
                                    If Not IsDBNull(ITmRecordSet.Fields("mqty1").Value) Then
                                        Item_Array_Column(cnt) = ITmRecordSet.Fields("munit").Value
                                        cnt = cnt + 1
                                        If ITmRecordSet.Fields("mqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If

                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("mpqty1").Value) Then
                                        If ITmRecordSet.Fields("mpqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If ReportFilters(7) = "Y" Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mamt").Value / ITmRecordSet.Fields("mqty1").Value, 2)
                                        cnt = cnt + 1
                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("aqty1").Value) Then
                                        Item_Array_Column(cnt) = ITmRecordSet.Fields("aunit").Value
                                        cnt = cnt + 1
                                        If ITmRecordSet.Fields("aqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("aqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("aqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("apqty1").Value) Then
                                        If ITmRecordSet.Fields("apqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("apqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("apqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("apqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("apqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If ReportFilters(7) = "Y" Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("aamt").Value / ITmRecordSet.Fields("aqty1").Value, 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                ' With SubUnit, the main block is written again from the same
                                ' mqty1, mpqty1, munit and mamt fields before the sub block. This
                                ' matches the second set of main-unit headers.
                                If Comp_UnitManagement.SubUnit = True Then
                                    If Not IsDBNull(ITmRecordSet.Fields("mqty1").Value) Then
                                        Item_Array_Column(cnt) = ITmRecordSet.Fields("munit").Value
                                        cnt = cnt + 1
                                        If ITmRecordSet.Fields("mqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If

                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("mpqty1").Value) Then
                                        If ITmRecordSet.Fields("mpqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mpqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("mpqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If ReportFilters(7) = "Y" Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("mamt").Value / ITmRecordSet.Fields("mqty1").Value, 2)
                                        cnt = cnt + 1
                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("sqty1").Value) Then
                                        Item_Array_Column(cnt) = ITmRecordSet.Fields("sunit").Value
                                        cnt = cnt + 1
                                        If ITmRecordSet.Fields("sqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("sqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("sqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("sqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("sqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If Not IsDBNull(ITmRecordSet.Fields("spqty1").Value) Then
                                        If ITmRecordSet.Fields("spqty1").Value > 0 Then
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("spqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("spqty1").Value), 2)
                                            cnt = cnt + 1
                                        Else
                                            Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("spqty1").Value * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                            Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("spqty1").Value * (-1)), 2)
                                            cnt = cnt + 1
                                        End If
                                    End If

                                    If ReportFilters(7) = "Y" Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("samt").Value / ITmRecordSet.Fields("sqty1").Value, 2)
                                        cnt = cnt + 1
                                    End If
                                End If
                            Else
                                ' Every other unit mode reads the shared aliases qty1, pqty1, unit
                                ' and amt into one block of unit, ordered quantity, pending
                                ' quantity and optional price.
                                If Not IsDBNull(ITmRecordSet.Fields("qty1").Value) Then
                                    Item_Array_Column(cnt) = ITmRecordSet.Fields("unit").Value
                                    cnt = cnt + 1
                                    If ITmRecordSet.Fields("qty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("qty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("qty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("qty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If

                                End If

                                If Not IsDBNull(ITmRecordSet.Fields("pqty1").Value) Then
                                    If ITmRecordSet.Fields("pqty1").Value > 0 Then
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("pqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("pqty1").Value), 2)
                                        cnt = cnt + 1
                                    Else
                                        Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("pqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields("pqty1").Value * (-1)), 2)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If ReportFilters(7) = "Y" Then
                                    ' Price for the single-unit modes: amt over qty1, e.g. 300
                                    ' over 12 gives 25.00.
                                    Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields("amt").Value / ITmRecordSet.Fields("qty1").Value, 2)
                                    cnt = cnt + 1
                                End If
                            End If

                            ' The amount cell takes the column after the last unit block. "All"
                            ' and "Both" read mamt and other modes read amt. In "All" mode mamt,
                            ' aamt and samt hold the same sum, so the choice of field does not
                            ' change the figure there.
                            If ReportFilters(7) = "Y" Then
                                Dim AmtField As String = If(CStr(ReportFilters(9)) = "All" OrElse CStr(ReportFilters(9)) = "Both", "mamt", "amt")
                                ' The amount is shown with two decimals and added to its footer
                                ' slot as it stands, without the sign change applied to
                                ' quantities.
                                Item_Array_Column(cnt) = FormatDecimal(ITmRecordSet.Fields(AmtField).Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = 0
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(ITmRecordSet.Fields(AmtField).Value), 2)
                                cnt = cnt + 1
                            End If

                            Dim ListItm As System.Windows.Forms.ListViewItem
                            ' The constructor uses the first array element as the item text and
                            ' the rest as subitems, so index 0, the reference number, fills the
                            ' first column.
                            ListItm = New System.Windows.Forms.ListViewItem(Item_Array_Column)
                            ' The Tag packs fixed positions separated by ';': a report key, the
                            ' party name, the item name, "ONE", an empty field, the mccode name,
                            ' both dates, the price flag, refcode and para1 to para5. A name that
                            ' itself contains ';' shifts every later position for anything that
                            ' splits the Tag.
                            ListItm.Tag = "ReturnableMaterialIssueParadet;" & ITmRecordSet.Fields("pname").Value & ";" & ITmRecordSet.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & ITmRecordSet.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ITmRecordSet.Fields("refcode").Value & ";" & ITmRecordSet.Fields("para1").Value & ";" & ITmRecordSet.Fields("para2").Value & ";" & ITmRecordSet.Fields("para3").Value & ";" & ITmRecordSet.Fields("para4").Value & ";" & ITmRecordSet.Fields("para5").Value & ";"
                            MastList.Items.Add(ListItm)
                            ' MoveNext is the last step of the row; without it the loop would stay
                            ' on the same record.
                            ITmRecordSet.MoveNext()
                        Loop
                        ' Advancing the configuration row ends the outer loop after the last
                        ' configuration. A further row, if present, adds another full column set
                        ' and reruns the query.
                        ITM_Groupset.MoveNext()
                    Loop
                End If
            Else 'Without Parameter
                ' Without parameters the layout is fixed: reference number, item name, main unit,
                ' ordered and pending quantity, then price and amount when ReportFilters(7) is
                ' "Y". That is at most 7 columns, indexes 0 to 6.
                MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)


                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                ' Same heading lines as the parameter-wise path, including the date format choice.
                Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
                If AppGlobals.Comp_CompanyDateType = FiscalYear Then
                    Lbl_Header5.Text = "From : " & GetDateFormatString(ReportFilters(5)) & " To : " & GetDateFormatString(ReportFilters(6))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                End If

                ' Declared in this branch, separate from the parameter-wise array. Slots 0 to 15
                ' are cleared for each row, which covers the at most 7 cells used here.
                Dim Item_Array_Column(40) As String
                ' rowno plays the role cnt has in the other path: it is the next cell index and
                ' also the footer slot for that cell.
                Dim ListItm As System.Windows.Forms.ListViewItem, rowno As Integer
                ' ref1 starts at -1 so the first row prints its reference number; itemcode1 is
                ' only initialised.
                Dim itemcode1 As Long = -1
                Dim ref1 As Long = -1

                Dim SQLQuery As String
                ' Same shape as the parameter-wise query but without para1 to para5. Sums here are
                ' per reference only, so all parameter combinations of a reference add up
                ' together.
                SQLQuery = "select * from(select dated,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                If ReportFilters(2) = "ALL" Then
                    ' Only the main unit is used here: Mainqty sums and the v1 unit of the item
                    ' master, under the aliases qty1, pqty1, unit and amt.
                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                    ' pqty1 has no vchtype 11 or method condition; it differs from qty1 in the
                    ' same way mpqty1 differs from mqty1 in the other path.
                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
                Else
                    ' The mccode condition from ReportFilters(4) is added to each sum when
                    ' ReportFilters(2) is not "ALL".
                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                    SQLQuery = SQLQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                    SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    SQLQuery = SQLQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 64    and ip.itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
                End If

                ' The outer row conditions match the parameter-wise path; the self-comparison on
                ' refcode only drops rows with a null refcode.
                SQLQuery = SQLQuery & "  from vchitemref where vchtype in(11) and method=1 and rectype = 64    and refcode=vchitemref.refcode and itemcode=" & AccessToMaster.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & AccessToMaster.MasterName2Code(ReportFilters(0), 2, 0) & "  "

                ' Inclusive date range on the outer rows only; the sums above are not limited by
                ' date.
                SQLQuery = SQLQuery & "  and dated>=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & GetSQLDate(CDate(ReportFilters(6)), 0, False)

                If ReportFilters(2) = "ALL" Then
                Else
                    SQLQuery = SQLQuery & " and mccode =" & AccessToMaster.MasterName2Code(ReportFilters(4), 11, 0) & " "
                End If

                ' The para fields are absent from the grouping, so rows that differ only in
                ' parameters collapse into one row per voucher and reference.
                SQLQuery = SQLQuery & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"


                ItemName = New ADODB.Recordset
                ItemName = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)

                Dim i As Integer
                i = 1
                ' An abort stops at the next row through Exit Do. Control still reaches
                ' ReportDone, because the code after this loop leads straight there.
                Do While ItemName.EOF = False
                    If AppGlobals.reportAbort Then Exit Do
                    ' Progress works as in the other path: the share of rows reached, as a whole
                    ' number.
                    PrgressBar.Value = (i / ItemName.RecordCount) * 100
                    i = i + 1
                    Item_Array_Column(0) = ""
                    Item_Array_Column(1) = ""
                    Item_Array_Column(2) = ""
                    Item_Array_Column(3) = ""
                    Item_Array_Column(4) = ""
                    Item_Array_Column(5) = ""
                    Item_Array_Column(6) = ""
                    Item_Array_Column(7) = ""
                    Item_Array_Column(8) = ""
                    Item_Array_Column(9) = ""
                    Item_Array_Column(10) = ""
                    Item_Array_Column(11) = ""
                    Item_Array_Column(12) = ""
                    Item_Array_Column(13) = ""
                    Item_Array_Column(14) = ""
                    Item_Array_Column(15) = ""
                    rowno = 0

                    ' Same reference-number test as the parameter-wise loop; it relies on the sort
                    ' by Iname and then refcode.
                    If ref1 <> ItemName.Fields("refcode").Value Then
                        Item_Array_Column(rowno) = ItemName.Fields("refno").Value
                        rowno = rowno + 1
                    Else
                        Item_Array_Column(rowno) = ""
                        rowno = rowno + 1
                    End If

                    ref1 = ItemName.Fields("refcode").Value
                    Item_Array_Column(rowno) = ItemName.Fields("Iname").Value
                    rowno = rowno + 1

                    ' A DBNull qty1 writes neither the unit nor the ordered quantity, and rowno
                    ' stays, so later cells move one place left.
                    If Not IsDBNull(ItemName.Fields("qty1").Value) Then
                        Item_Array_Column(rowno) = ItemName.Fields("unit").Value
                        rowno = rowno + 1
                        ' Absolute value again: a negative sum is multiplied by -1 before it is
                        ' shown and totalled, and zero shows as 0.00.
                        If ItemName.Fields("qty1").Value > 0 Then
                            Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("qty1").Value, 2)
                            ' An empty slot is seeded through Val, which gives 0 for an empty or
                            ' blank string, the same seed the other sites write directly.
                            If Len(Trim(Throw_Total_Footer(rowno))) = 0 Then Throw_Total_Footer(rowno) = CStr(Val(Throw_Total_Footer(rowno)))
                            ' CDbl reads the stored total whole, group and decimal separators included,
                            ' as at the other sites.
                            Throw_Total_Footer(rowno) = FormatDecimal(CDbl(Throw_Total_Footer(rowno)) + CDbl(ItemName.Fields("qty1").Value), 2)
                            rowno = rowno + 1
                        Else
                            Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("qty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(rowno))) = 0 Then Throw_Total_Footer(rowno) = 0
                            Throw_Total_Footer(rowno) = FormatDecimal(CDbl(Throw_Total_Footer(rowno)) + CDbl(ItemName.Fields("qty1").Value * (-1)), 2)
                            rowno = rowno + 1
                        End If
                    End If

                    ' The pending quantity takes the next cell and footer slot under the same sign
                    ' rule.
                    If Not IsDBNull(ItemName.Fields("pqty1").Value) Then
                        If ItemName.Fields("pqty1").Value > 0 Then
                            Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("pqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(rowno))) = 0 Then Throw_Total_Footer(rowno) = 0
                            Throw_Total_Footer(rowno) = FormatDecimal(CDbl(Throw_Total_Footer(rowno)) + CDbl(ItemName.Fields("pqty1").Value), 2)
                            rowno = rowno + 1
                        Else
                            Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("pqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(rowno))) = 0 Then Throw_Total_Footer(rowno) = 0
                            Throw_Total_Footer(rowno) = FormatDecimal(CDbl(Throw_Total_Footer(rowno)) + CDbl(ItemName.Fields("pqty1").Value * (-1)), 2)
                            rowno = rowno + 1
                        End If
                    End If

                    ' With prices on, the price is amt over qty1 and the amount cell comes right
                    ' after it. Only the amount adds to a footer slot, at index 6 when both
                    ' quantities were written.
                    If ReportFilters(7) = "Y" Then
                        Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("amt").Value / ItemName.Fields("qty1").Value, 2)
                        rowno = rowno + 1

                        Item_Array_Column(rowno) = FormatDecimal(ItemName.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(rowno))) = 0 Then Throw_Total_Footer(rowno) = 0
                        Throw_Total_Footer(rowno) = FormatDecimal(CDbl(Throw_Total_Footer(rowno)) + CDbl(ItemName.Fields("amt").Value), 2)
                        rowno = rowno + 1

                    End If

                    ' As in the other path, all 41 array slots become the item text and subitems.
                    ListItm = New System.Windows.Forms.ListViewItem(Item_Array_Column)
                    ' This Tag uses a different report key and stops after refcode, with no para
                    ' fields, because rows here are not split by parameters.
                    ListItm.Tag = "ReturnableMaterialIssuedet;" & ItemName.Fields("pname").Value & ";" & ItemName.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & ItemName.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ItemName.Fields("refcode").Value & ";"
                    MastList.Items.Add(ListItm)
                    ItemName.MoveNext()
                Loop
            End If
        End If

' Every path ends here: the abort branch, the GoTo from the parameter-wise loop, or normal
' completion of either layout.
ReportDone:
        ' Details view is required for the columns and subitems to show as a grid; grid lines and
        ' full-row selection are set on every run.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True after each run. The row loops above stop at once if it is still
        ' True when they start.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the list and the hidden progress bar repaint before control returns to the
        ' caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
