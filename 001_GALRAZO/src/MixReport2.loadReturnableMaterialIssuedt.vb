' Fills a ListView with a details report headed "Pending RGP (Party Wise)- details" for one party
' and one item over a date range. For each reference it shows an ordered quantity and a pending
' quantity, and optionally a price and an amount. The method reads its choices by position from
' ReportFilters and builds the column set. It then assembles one SQL string of correlated sums
' over vchitemref, runs it through QueryExecutor and writes each record's cells in the same order
' as the columns. In parameter mode one query runs per parameterconfig row and rows split by para1
' to para5; otherwise a simpler grouped query is used. Footer totals build up in
' Throw_Total_Footer, and the shared reportAbort flag can stop the fill between rows.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 machine switch (ALL or a
    ''' specific machine), 4 machine name, 5 and 6 from and to dates, 7 Y to show price and amount,
    ''' 8 Y to split rows by item parameters, 9 unit mode (All, Both, Main, Alternate, Sub).
    ''' ReportReload and Throw_Total_Footer are passed ByRef and written here, so the caller sees
    ''' their new values. The labels, list and progress bar are changed in place.
    ''' </summary>
    Public Sub loadReturnableMaterialIssuedt(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' If the refresh box is ticked and ReportReload is already True, no data is read. The
        ' abort flag is raised, the progress bar is hidden, pending UI events are processed and
        ' control jumps to getout, which only restyles the list. The jump comes before the
        ' clearing below, so the rows and columns already shown stay untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo getout
        Else
            ' A call made with ReportReload False sets it True, which arms the guard above for the
            ' next call made with the refresh box ticked. With the box unticked the guard is never
            ' taken, and every call rebuilds the list from scratch.
            ReportReload = True
        End If
        ' Rows and columns are both cleared before any columns are added, because cells are later
        ' placed purely by position. A leftover column from an earlier run would shift every
        ' header away from its cell.
        LableHading.Text = "Pending RGP (Party Wise)- details "
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The totals below seed a Throw_Total_Footer slot with 0 only when it is blank, and
        ' otherwise add onto whatever text it holds. Whatever resetValues leaves in the array is
        ' therefore the starting point of every footer total.
        Call resetValues(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call resetValues(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' str holds the parameter configuration query and cqr2 its rows; cqr holds the report SQL
        ' and rs its rows. lvitem is the row being built. ilc is the index of the next cell to
        ' write in the current row, and it is also the Throw_Total_Footer index that the cell's
        ' total goes into.
        Dim str As String, rs As ADODB.Recordset, cqr2 As ADODB.Recordset, lvitem As ListViewItem, ilc As Integer, currentGrpCode As Long, currentItemCode As Long, cqr As String

        ' In parameter mode the item's group decides which parameter columns exist. The report
        ' query also groups and matches on para1 to para5, so each parameter combination of a
        ' reference gets its own row and its own sums.
        If ReportFilters(8) = "Y" Then
            Dim itemGrpMast As MasterConfig.udtMasterItemGrp
            ' The item name in ReportFilters(1) is turned into an item code, then into its parent
            ' group code. That group's master settings are then loaded so that ParameterConfigType
            ' can be checked.
            itemGrpMast = MasterSettings.LoadItemGrpMaster(objService.MasterCode2ParGrpCode(objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item)))
            ' A ParameterConfigType of 0 makes the query look up itemgrpcode -1, so the
            ' configuration rows stored under -1 are used instead of those of the item's own
            ' group.
            If itemGrpMast.ParameterConfigType = 0 Then
                str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ' Otherwise the configuration rows are those stored for the item's parent group. A
                ' subquery on master1 finds that group from the item code.
                str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & ")"
            End If
            cqr2 = New ADODB.Recordset
            cqr2 = QueryExecutor.RunSqlQueryReturn(str)
            ' When no configuration row is returned, parameter mode adds nothing at all: the list
            ' ends with no columns and no rows, and control falls through to getout.
            If cqr2.RecordCount > 0 Then
                ' Each configuration row adds a full column set and runs the report query again,
                ' appending its rows to the list; with a single configuration row this happens
                ' once. cqr2 stays on the current configuration row while its report records are
                ' read, so the parameter cells use the same numberofparameter as the headers.
                While Not cqr2.EOF
                    MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                    ' ReportFilters(8) is already Y inside this branch, so this check always
                    ' passes here.
                    If ReportFilters(8) = "Y" Then
                        ' numberofparameter sets how many parameter columns follow Item Name. Each
                        ' is headed P1 to P5 with the matching p1 to p5 text in brackets. For
                        ' example, a value of 3 adds three headers built from p1, p2 and p3. A
                        ' value outside 1 to 5 adds none, and the cell filling below then writes
                        ' none either.
                        If cqr2.Fields("numberofparameter").Value = 1 Then
                            MastList.Columns.Add("P1(" & cqr2.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf cqr2.Fields("numberofparameter").Value = 2 Then
                            MastList.Columns.Add("P1(" & cqr2.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & cqr2.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf cqr2.Fields("numberofparameter").Value = 3 Then
                            MastList.Columns.Add("P1(" & cqr2.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & cqr2.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & cqr2.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf cqr2.Fields("numberofparameter").Value = 4 Then
                            MastList.Columns.Add("P1(" & cqr2.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & cqr2.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & cqr2.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & cqr2.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf cqr2.Fields("numberofparameter").Value = 5 Then
                            MastList.Columns.Add("P1(" & cqr2.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & cqr2.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & cqr2.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & cqr2.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & cqr2.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                        End If
                    End If

                    ' Unit mode All shows three groups in a fixed order: main, then alternate,
                    ' then sub. Each group has a unit, an ordered quantity, a pending quantity
                    ' and, when ReportFilters(7) is Y, a price. The row filling below writes cells
                    ' in exactly this order.
                    If ReportFilters(9) = "All" Then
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

                        MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                        If ReportFilters(7) = "Y" Then
                            MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(9) = "Both" Then
                        ' Mode Both builds its groups from the inventory settings. AltUnit on adds
                        ' main and alternate groups; SubUnit on adds main and sub groups. With
                        ' both settings on, the main group appears twice, once per block. The
                        ' query text and the cell filling follow the same two blocks in the same
                        ' order.
                        If InventorySettings.AltUnit = True Then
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
                        ' The second block of mode Both starts with its own copy of the main
                        ' group, then adds the sub group. Price columns again appear only when
                        ' ReportFilters(7) is Y.
                        If InventorySettings.SubUnit = True Then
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
                        ' Main, Alternate, Sub and any other mode share one unit group. Which
                        ' quantity fills it is decided only when the query is built, through the
                        ' generic aliases qty1, pqty1, unit and amt.
                        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
                        If ReportFilters(7) = "Y" Then
                            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                        End If

                    End If
                    ' When ReportFilters(7) is Y, Amount is the last column, after every unit
                    ' group. This matches the amount cell written last in each row.
                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                    ' The header labels echo the party and item names and the date range exactly
                    ' as entered in the filters, not values read back from the data.
                    Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
                    ' When the company date type is dtEnglishCaption, the range is captioned with
                    ' Ent_Dt; otherwise both filter dates are formatted as dd-MM-yyyy.
                    If AppGlobals.Comp_CompanyDateType = dtEnglishCaption Then
                        Lbl_Header5.Text = "From : " & Ent_Dt(ReportFilters(5)) & " To : " & Ent_Dt(ReportFilters(6))
                    Else
                        Lbl_Header5.Text = "From : " & Format(ReportFilters(5), "dd-MM-yyyy") & " To : " & Format(ReportFilters(6), "dd-MM-yyyy")
                    End If

                    ' myItems1 holds one row's cells in column order. Dim (40) gives 41 elements,
                    ' indexes 0 to 40. The whole array is handed to the ListViewItem, so element
                    ' positions must line up with the columns added above.
                    Dim myItems1(40) As String
                    Dim currentRefCode1 As Long
                    ' currentRefCode1 holds the refcode of the previous row. Starting it at -1
                    ' makes the first row always differ, so that row shows its reference number.
                    currentRefCode1 = -1
                    currentGrpCode = -1
                    currentItemCode = -1
                    ' Cells 0 to 15 are blanked here and again before every row. Elements 16 to 40
                    ' are never assigned by this method.
                    myItems1(0) = ""
                    myItems1(1) = ""
                    myItems1(2) = ""
                    myItems1(3) = ""
                    myItems1(4) = ""
                    myItems1(5) = ""
                    myItems1(6) = ""
                    myItems1(7) = ""
                    myItems1(8) = ""
                    myItems1(9) = ""
                    myItems1(10) = ""
                    myItems1(11) = ""
                    myItems1(12) = ""
                    myItems1(13) = ""
                    myItems1(14) = ""
                    myItems1(15) = ""

                    ' The report query is a grouped select over vchitemref, wrapped as v. The
                    ' final order by then sorts on the wrapper's output columns, including the
                    ' computed item name Iname.
                    cqr = "select * from("
                    ' Each grouped row carries its voucher and reference keys and para1 to para5.
                    ' Correlated subqueries add names: the machine name (mastertype 11), the
                    ' series code from tran1, the party name and the item name. The quantity
                    ' subqueries appended next are correlated on the outer row's refcode and its
                    ' five parameters.
                    cqr = cqr & "select " & _
                    "dated," & _
                    "vchno," & _
                    "vchcode," & _
                    "vchtype," & _
                    "refcode," & _
                    "refno," & _
                    "duedate," & _
                    "itemcode," & _
                    "para1," & _
                    "para2," & _
                    "para3," & _
                    "para4," & _
                    "para5," & _
                    "bincode," & _
                    "mccode," & _
                    "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode" & _
                    ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & _
                    ",(select name from master1 as m where m.code=vchitemref.partycode) as pname" & _
                    ",(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

                    ' Mode All sums each quantity three times: for the main, alternate and sub
                    ' units. The aliases for each group (mqty1, mpqty1, munit, mamt and their a
                    ' and s counterparts) are the names the row loop later reads.
                    If ReportFilters(9) = "All" Then
                        If ReportFilters(2) = "ALL" Then
                            ' mqty1 sums Mainqty over rows that share this reference and its para1
                            ' to para5 values and match the outer filter: vchtype 11, rectype 6,
                            ' method 1, this item and this party.
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                            ' mpqty1 keeps the item, party, reference, rectype and parameter match
                            ' but drops the vchtype 11 and method 1 conditions. It therefore nets
                            ' every row of the reference that has a non-zero vchtype. For example,
                            ' an issue row of 10 that matches the outer filter plus another row of
                            ' the reference carrying -4 gives mqty1 10 and mpqty1 6.
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                            ' The main unit name is the master1 name whose code is stored in the
                            ' item's v1 column, read from the item's own master row (mastertype
                            ' 6).
                            cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                            ' mamt sums amount under the same conditions as mqty1, so the amount
                            ' covers exactly the rows counted in the ordered quantity.
                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                        Else
                            ' When a specific machine is chosen, every subquery also requires
                            ' ip.mccode to equal that machine's code. Apart from that, the text
                            ' matches the ALL branch.
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                        End If


                        ' The alternate group repeats the main group's three sums on Altqty and
                        ' takes its unit name from the item's v4 column.
                        If ReportFilters(2) = "ALL" Then
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                        Else
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                        End If

                        ' The sub group repeats the same sums on Subqty and takes its unit name
                        ' from the item's v8 column.
                        If ReportFilters(2) = "ALL" Then
                            cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                            cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                            ' samt is the last selected column in mode All, so its fragment has no
                            ' trailing comma before the FROM clause appended below.
                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                        Else
                            cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                            cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                        End If
                    ElseIf ReportFilters(9) = "Both" Then
                        ' With AltUnit on, mode Both first appends the main sums (mqty1, mpqty1,
                        ' munit, mamt) and then the alternate sums (aqty1, apqty1, aunit, aamt).
                        ' Each is built with or without the machine condition.
                        If InventorySettings.AltUnit = True Then
                            If ReportFilters(2) = "ALL" Then
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            Else
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            End If
                            If ReportFilters(2) = "ALL" Then
                                cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"
                            Else
                                cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"

                            End If
                        End If
                        ' With SubUnit on, the main sums are appended again, followed by the sub
                        ' sums (sqty1, spqty1, sunit, samt), in the same order as this block's
                        ' columns.
                        If InventorySettings.SubUnit = True Then
                            If ReportFilters(2) = "ALL" Then
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            Else
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mamt,"
                            End If
                            If ReportFilters(2) = "ALL" Then
                                cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                            Else
                                cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                cqr = cqr & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"

                            End If
                        End If
                    ElseIf ReportFilters(9) = "Main" Then
                        ' The single-unit modes alias their sums as qty1, pqty1, unit and amt
                        ' whatever the unit, so the row loop reads only one set of names. Main
                        ' sums Mainqty and takes its unit from v1.
                        If ReportFilters(2) = "ALL" Then
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        Else
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        End If


                    ElseIf ReportFilters(9) = "Alternate" Then
                        ' Alternate sums Altqty and takes its unit name from v4, under the same
                        ' generic aliases.
                        If ReportFilters(2) = "ALL" Then
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        Else
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        End If
                    ElseIf ReportFilters(9) = "Sub" Then
                        ' Sub sums subqty and takes its unit name from v8, under the same generic
                        ' aliases.
                        If ReportFilters(2) = "ALL" Then
                            cqr = cqr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        Else
                            cqr = cqr & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                            cqr = cqr & " (select sum(subqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                            cqr = cqr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                            cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                        End If
                    End If
                    ' Outer rows are limited to vchtype 11, method 1, rectype 6, the chosen item
                    ' and the chosen party. These rows decide which references appear; the pending
                    ' sums above also count rows outside this filter.
                    cqr = cqr & "  from vchitemref where vchtype in(11) and method=1 and rectype = 6 and refcode=vchitemref.refcode and itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  "
                    ' Both date bounds are inclusive. Each filter date goes through CDate, and
                    ' FormatDateTime writes it into the SQL text in general date format.
                    cqr = cqr & "  and dated>=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
                    ' With ALL chosen, no machine condition is added. Otherwise the outer rows,
                    ' like the subqueries, are limited to the chosen machine's code.
                    If ReportFilters(2) = "ALL" Then
                    Else
                        cqr = cqr & " and mccode =" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & " "
                    End If
                    ' Grouping on the voucher, reference and parameter keys gives one output row
                    ' per distinct combination of them. Sorting by Iname, refcode, dated and
                    ' vchcode keeps the rows of one reference together, which the reference-number
                    ' blanking in the loop depends on.
                    cqr = cqr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,para1,para2,para3,para4,para5,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

                    rs = New ADODB.Recordset
                    ' QueryExecutor returns the recordset that the loop walks. Its RecordCount is
                    ' also the divisor for the progress bar.
                    rs = QueryExecutor.RunSqlQueryReturn(cqr)
                    ' ProgressCounter counts rows for the progress bar. Starting at 1 means the first
                    ' row already counts as done.
                    ProgressCounter = 1
                    ' Each record becomes one list row. The loop ends at EOF, or earlier through
                    ' getout when the abort flag is found set.
                    While Not rs.EOF
                        ' reportAbort is tested before each row, and this method never sets it
                        ' False. The caller must therefore clear it before the call, or the loop
                        ' leaves at the first row. Rows already added when the loop leaves stay in
                        ' the list.
                        If AppGlobals.reportAbort = True Then
                            GoTo getout
                        End If
                        ' The bar shows the share of rows reached. With 4 records it reads 25, 50,
                        ' 75 and 100 as rows 1 to 4 are processed.
                        PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                        ' The previous row's cells are blanked so that any column this row leaves
                        ' unwritten shows empty rather than stale values.
                        myItems1(0) = ""
                        myItems1(1) = ""
                        myItems1(2) = ""
                        myItems1(3) = ""
                        myItems1(4) = ""
                        myItems1(5) = ""
                        myItems1(6) = ""
                        myItems1(7) = ""
                        myItems1(8) = ""
                        myItems1(9) = ""
                        myItems1(10) = ""
                        myItems1(11) = ""
                        myItems1(12) = ""
                        myItems1(13) = ""
                        myItems1(14) = ""
                        myItems1(15) = ""
                        ' ilc restarts at 0 and goes up by one after each cell written, so a
                        ' cell's position follows the order of the code below.
                        ilc = 0
                        ' The reference number appears only on the first row of each refcode. For
                        ' rows with refcodes 10, 10 and 12, the first cells read the refno of 10,
                        ' blank, then the refno of 12.
                        If currentRefCode1 <> rs.Fields("refcode").Value Then
                            myItems1(ilc) = rs.Fields("refno").Value
                            ilc = ilc + 1
                        Else
                            myItems1(ilc) = ""
                            ilc = ilc + 1
                        End If
                        ' The current refcode is stored after the comparison, so the next row is
                        ' compared with this one.
                        currentRefCode1 = rs.Fields("refcode").Value
                        myItems1(ilc) = rs.Fields("Iname").Value
                        ilc = ilc + 1
                        ' Parameter cells follow Item Name, one per configured parameter.
                        ' MasterParameterCode2Name turns each para code into its name, and the
                        ' cells match the P1 to P5 headers built from the same configuration row.
                        If ReportFilters(8) = "Y" Then
                            If cqr2.Fields("numberofparameter").Value = 1 Then
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para1").Value)
                                ilc = ilc + 1
                            ElseIf cqr2.Fields("numberofparameter").Value = 2 Then
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para1").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para2").Value)
                                ilc = ilc + 1
                            ElseIf cqr2.Fields("numberofparameter").Value = 3 Then
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para1").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para2").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para3").Value)
                                ilc = ilc + 1
                            ElseIf cqr2.Fields("numberofparameter").Value = 4 Then
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para1").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para2").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para3").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para4").Value)
                                ilc = ilc + 1
                            ElseIf cqr2.Fields("numberofparameter").Value = 5 Then
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para1").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para2").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para3").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para4").Value)
                                ilc = ilc + 1
                                myItems1(ilc) = objService.MasterParameterCode2Name(rs.Fields("para5").Value)
                                ilc = ilc + 1
                            End If
                        End If

                        ' Mode All writes cells in the same order as its columns: the main unit,
                        ' ordered quantity, pending quantity and price, then the alternate and sub
                        ' groups in the same pattern.
                        If ReportFilters(9) = "All" Then
                            ' A null mqty1 means no rows were summed. In that case neither the
                            ' unit cell nor the quantity cell is written, and ilc does not move.
                            If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                myItems1(ilc) = rs.Fields("munit").Value
                                ilc = ilc + 1
                                ' Positive quantities are shown as they are. Zero or negative ones
                                ' are multiplied by -1, so both the cell and the footer total use
                                ' the magnitude. For example, -3 is shown and added as 3.
                                If rs.Fields("mqty1").Value > 0 Then

                                    myItems1(ilc) = Numformat(rs.Fields("mqty1").Value, 2)
                                    ' A blank footer slot at this index is seeded with 0 so that
                                    ' the addition below starts from a number. The slot index
                                    ' equals the cell index, so each total sits under its own
                                    ' column.
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    ' Throw_Total_Footer stores text. Adding a number converts the
                                    ' stored text back to a number, and the sum is stored again
                                    ' through Numformat with 2. For example, a slot holding 12
                                    ' plus a row quantity of 3 becomes Numformat(15, 2).
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mqty1").Value), 2)
                                    ilc = ilc + 1

                                Else

                                    myItems1(ilc) = Numformat(rs.Fields("mqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            ' The pending quantity uses the same sign handling and footer
                            ' totalling as the ordered quantity, at the next cell index.
                            If Not IsDBNull(rs.Fields("mpqty1").Value) Then
                                If rs.Fields("mpqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mpqty1").Value), 2)
                                    ilc = ilc + 1

                                Else
                                    myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mpqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            ' The price cell comes right after the pending quantity, so it falls
                            ' under the Main Price column added when ReportFilters(7) is Y. It is
                            ' not added to any footer total.
                            If ReportFilters(7) = "Y" Then
                                myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("mqty1").Value), 2)
                                ilc = ilc + 1
                            End If

                            ' The alternate group repeats the main group's steps using aunit,
                            ' aqty1 and apqty1, at the cell indexes that follow the main group.
                            If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                myItems1(ilc) = rs.Fields("aunit").Value
                                ilc = ilc + 1
                                If rs.Fields("aqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("aqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("aqty1").Value), 2)
                                    ilc = ilc + 1

                                Else

                                    myItems1(ilc) = Numformat(rs.Fields("aqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("aqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            If Not IsDBNull(rs.Fields("apqty1").Value) Then
                                If rs.Fields("apqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("apqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("apqty1").Value), 2)
                                    ilc = ilc + 1

                                Else
                                    myItems1(ilc) = Numformat(rs.Fields("apqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("apqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            If ReportFilters(7) = "Y" Then
                                ' This price cell falls under the Alt. Price column, right after
                                ' the alternate pending quantity.
                                myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("aqty1").Value), 2)
                                ilc = ilc + 1
                            End If

                            ' The sub group repeats the same steps using sunit, sqty1 and spqty1,
                            ' after the alternate group.
                            If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                myItems1(ilc) = rs.Fields("sunit").Value
                                ilc = ilc + 1
                                If rs.Fields("sqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("sqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("sqty1").Value), 2)
                                    ilc = ilc + 1

                                Else

                                    myItems1(ilc) = Numformat(rs.Fields("sqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("sqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            If Not IsDBNull(rs.Fields("spqty1").Value) Then
                                If rs.Fields("spqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("spqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("spqty1").Value), 2)
                                    ilc = ilc + 1

                                Else
                                    myItems1(ilc) = Numformat(rs.Fields("spqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("spqty1").Value * -1), 2)

                                    ilc = ilc + 1

                                End If

                            End If
                            If ReportFilters(7) = "Y" Then
                                ' This price cell falls under the Sub Price column, the last one
                                ' before Amount.
                                myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("sqty1").Value), 2)
                                ilc = ilc + 1
                            End If

                        ElseIf ReportFilters(9) = "Both" Then
                            ' In mode Both the cells follow the same AltUnit and SubUnit blocks
                            ' used for the columns and the query. With both settings on, the main
                            ' group's cells are therefore written twice.
                            If InventorySettings.AltUnit = True Then
                                If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                    myItems1(ilc) = rs.Fields("munit").Value
                                    ilc = ilc + 1
                                    If rs.Fields("mqty1").Value > 0 Then

                                        myItems1(ilc) = Numformat(rs.Fields("mqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else

                                        myItems1(ilc) = Numformat(rs.Fields("mqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mpqty1").Value) Then
                                    If rs.Fields("mpqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mpqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else
                                        myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mpqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                ' Price for the main group of the AltUnit block, written right
                                ' after its pending quantity.
                                If ReportFilters(7) = "Y" Then
                                    myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("mqty1").Value), 2)
                                    ilc = ilc + 1
                                End If

                                If Not IsDBNull(rs.Fields("aqty1").Value) Then
                                    myItems1(ilc) = rs.Fields("aunit").Value
                                    ilc = ilc + 1
                                    If rs.Fields("aqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("aqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else

                                        myItems1(ilc) = Numformat(rs.Fields("aqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("aqty1").Value * -1), 2)

                                        ilc = ilc + 1

                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("apqty1").Value) Then
                                    If rs.Fields("apqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("apqty1").Value, 2)

                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("apqty1").Value), 2)
                                        ilc = ilc + 1
                                    Else
                                        myItems1(ilc) = Numformat(rs.Fields("apqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("apqty1").Value * -1), 2)

                                        ilc = ilc + 1

                                    End If

                                End If
                                ' Price for the alternate group, which closes the AltUnit block's
                                ' cells.
                                If ReportFilters(7) = "Y" Then
                                    myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("aqty1").Value), 2)
                                    ilc = ilc + 1
                                End If
                            End If
                            ' The SubUnit block writes the main group again and then the sub
                            ' group, matching the second block of columns.
                            If InventorySettings.SubUnit = True Then
                                If Not IsDBNull(rs.Fields("mqty1").Value) Then
                                    myItems1(ilc) = rs.Fields("munit").Value
                                    ilc = ilc + 1
                                    If rs.Fields("mqty1").Value > 0 Then

                                        myItems1(ilc) = Numformat(rs.Fields("mqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else

                                        myItems1(ilc) = Numformat(rs.Fields("mqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("mpqty1").Value) Then
                                    If rs.Fields("mpqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("mpqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else
                                        myItems1(ilc) = Numformat(rs.Fields("mpqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("mpqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                ' Price for the main group of the SubUnit block.
                                If ReportFilters(7) = "Y" Then
                                    myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("mqty1").Value), 2)
                                    ilc = ilc + 1
                                End If
                                If Not IsDBNull(rs.Fields("sqty1").Value) Then
                                    myItems1(ilc) = rs.Fields("sunit").Value
                                    ilc = ilc + 1
                                    If rs.Fields("sqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("sqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else

                                        myItems1(ilc) = Numformat(rs.Fields("sqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("sqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                If Not IsDBNull(rs.Fields("spqty1").Value) Then
                                    If rs.Fields("spqty1").Value > 0 Then
                                        myItems1(ilc) = Numformat(rs.Fields("spqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("spqty1").Value), 2)
                                        ilc = ilc + 1

                                    Else
                                        myItems1(ilc) = Numformat(rs.Fields("spqty1").Value * -1, 2)

                                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                            Throw_Total_Footer(ilc) = 0
                                        End If
                                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("spqty1").Value * -1), 2)
                                        ilc = ilc + 1

                                    End If

                                End If
                                ' Price for the sub group, the last cell of mode Both before the
                                ' amount.
                                If ReportFilters(7) = "Y" Then
                                    myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("sqty1").Value), 2)
                                    ilc = ilc + 1
                                End If

                            End If
                        Else


                            ' The single-unit modes read the generic aliases unit, qty1 and pqty1,
                            ' which the query filled from the chosen unit's column.
                            If Not IsDBNull(rs.Fields("qty1").Value) Then
                                myItems1(ilc) = rs.Fields("unit").Value
                                ilc = ilc + 1
                                ' The same sign rule applies here: for example, a qty1 of -5 is
                                ' shown as 5 and adds 5 to the total under this column.
                                If rs.Fields("qty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("qty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("qty1").Value), 2)
                                    ilc = ilc + 1

                                Else
                                    myItems1(ilc) = Numformat(rs.Fields("qty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("qty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            ' The pending quantity cell and its footer total come next, after the
                            ' unit and ordered quantity cells.
                            If Not IsDBNull(rs.Fields("pqty1").Value) Then
                                If rs.Fields("pqty1").Value > 0 Then
                                    myItems1(ilc) = Numformat(rs.Fields("pqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("pqty1").Value), 2)
                                    ilc = ilc + 1

                                Else
                                    myItems1(ilc) = Numformat(rs.Fields("pqty1").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                        Throw_Total_Footer(ilc) = 0
                                    End If
                                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("pqty1").Value * -1), 2)
                                    ilc = ilc + 1

                                End If

                            End If
                            ' Price is the amount divided by the ordered quantity. For example, an
                            ' amt of 500 over a qty1 of 20 shows 25.
                            If ReportFilters(7) = "Y" Then
                                myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("qty1").Value), 2)
                                ilc = ilc + 1
                            End If
                        End If
                        ' The amount cell comes last, after every unit group, and is totalled in
                        ' the footer under the Amount column.
                        If ReportFilters(7) = "Y" Then
                            myItems1(ilc) = Numformat(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                                Throw_Total_Footer(ilc) = 0
                            End If
                            Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("amt").Value), 2)
                            ilc = ilc + 1
                        End If
                        ' The ListViewItem takes the whole cell array: element 0 becomes the row
                        ' text and the remaining elements become its subitems.
                        lvitem = New ListViewItem(myItems1)


                        ' The Tag packs this row's context into one semicolon-separated string.
                        ' Its fields are a kind marker, party name, item name, ONE, an empty
                        ' field, machine name, the from and to dates, the price flag, refcode and
                        ' the five parameter codes. Anything that reads the Tag by field position
                        ' relies on this order.
                        lvitem.Tag = "ReturnableMaterialIssueParadet" & ";" & rs.Fields("pname").Value & ";" & rs.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & rs.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & rs.Fields("refcode").Value & ";" & rs.Fields("para1").Value & ";" & rs.Fields("para2").Value & ";" & rs.Fields("para3").Value & ";" & rs.Fields("para4").Value & ";" & rs.Fields("para5").Value & ";"
                        MastList.Items.Add(lvitem)
                        ' MoveNext advances to the next record; without it the loop would never
                        ' reach EOF.
                        rs.MoveNext()

                    End While
                    ' After all report rows for this configuration row are added, the next
                    ' configuration row repeats the column building, the query and the row
                    ' filling.
                    cqr2.MoveNext()

                End While
            End If
        Else
            ' Outside parameter mode the list always uses a single main-unit group: Ref. No., Item
            ' Name, Unit, the ordered and pending quantities, and Price and Amount when
            ' ReportFilters(7) is Y.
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

            ' The header captions are set exactly as in parameter mode.
            Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            If AppGlobals.Comp_CompanyDateType = dtEnglishCaption Then
                Lbl_Header5.Text = "From : " & Ent_Dt(ReportFilters(5)) & " To : " & Ent_Dt(ReportFilters(6))
            Else
                Lbl_Header5.Text = "From : " & Format(ReportFilters(5), "dd-MM-yyyy") & " To : " & Format(ReportFilters(6), "dd-MM-yyyy")
            End If


            ' This is the same row buffer as in parameter mode: 41 elements, of which the first 16
            ' are cleared before each row.
            Dim myItems1(40) As String
            Dim currentRefCode1 As Long
            currentRefCode1 = -1
            currentGrpCode = -1
            currentItemCode = -1
            ' This query mirrors the parameter-mode one but selects no para columns. Each
            ' reference is therefore summed across all of its parameter values.
            cqr = "select * from("

            cqr = cqr & "select " & _
            "dated," & _
            "vchno," & _
            "vchcode," & _
            "vchtype," & _
            "refcode," & _
            "refno," & _
            "duedate," & _
            "itemcode," & _
            "bincode," & _
            "mccode," & _
            "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode" & _
            ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" & _
            ",(select name from master1 as m where m.code=vchitemref.partycode) as pname" & _
            ",(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            If ReportFilters(2) = "ALL" Then
                ' qty1 sums Mainqty over rows of the reference that match vchtype 11, method 1,
                ' the item and the party. With no parameter match, every parameter combination of
                ' the reference falls into one sum.
                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                ' pqty1 drops the vchtype 11 and method 1 conditions and nets every row of the
                ' reference with a non-zero vchtype, as mpqty1 does in parameter mode.
                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
            Else
                ' When a specific machine is chosen, each subquery also requires the machine's
                ' mccode.
                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                cqr = cqr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                cqr = cqr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                cqr = cqr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and ip.partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & " and ip.mccode=" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
            End If
            ' The outer row filter is the same as in parameter mode: vchtype 11, method 1, rectype
            ' 6, the chosen item and party, then the date range.
            cqr = cqr & "  from vchitemref where vchtype in(11) and method=1 and rectype = 6 and refcode=vchitemref.refcode and itemcode=" & objService.MasterName2Code(ReportFilters(1), AutoEnum.MasterTypeEnum.Item) & " and partycode=" & objService.MasterName2Code(ReportFilters(0), AutoEnum.MasterTypeEnum.Party) & "  "
            cqr = cqr & "  and dated>=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & FormatDateTime(CDate(ReportFilters(6)), 0, False) & ""
            If ReportFilters(2) = "ALL" Then
            Else
                cqr = cqr & " and mccode =" & objService.MasterName2Code(ReportFilters(4), AutoEnum.MasterTypeEnum.MachineItem) & " "
            End If
            ' The grouping leaves out para1 to para5, so there is one row per voucher and
            ' reference combination. The sort keeps each reference's rows together for the refno
            ' blanking.
            cqr = cqr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

            rs = New ADODB.Recordset
            ' The recordset returned here drives the loop, and its RecordCount is the divisor for
            ' the progress bar.
            rs = QueryExecutor.RunSqlQueryReturn(cqr)
            ProgressCounter = 1
            ' The row loop uses the same abort check, progress update and cell clearing as
            ' parameter mode.
            While Not rs.EOF
                If AppGlobals.reportAbort = True Then
                    GoTo getout
                End If
                PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                myItems1(0) = ""
                myItems1(1) = ""
                myItems1(2) = ""
                myItems1(3) = ""
                myItems1(4) = ""
                myItems1(5) = ""
                myItems1(6) = ""
                myItems1(7) = ""
                myItems1(8) = ""
                myItems1(9) = ""
                myItems1(10) = ""
                myItems1(11) = ""
                myItems1(12) = ""
                myItems1(13) = ""
                myItems1(14) = ""
                myItems1(15) = ""
                ilc = 0
                ' As in parameter mode, refno is shown only when the refcode differs from the
                ' previous row's.
                If currentRefCode1 <> rs.Fields("refcode").Value Then
                    myItems1(ilc) = rs.Fields("refno").Value
                    ilc = ilc + 1
                Else
                    myItems1(ilc) = ""
                    ilc = ilc + 1
                End If
                currentRefCode1 = rs.Fields("refcode").Value
                myItems1(ilc) = rs.Fields("Iname").Value
                ilc = ilc + 1
                ' If qty1 is not null, the unit cell is written, followed by the ordered quantity,
                ' and its magnitude is added to the footer slot at the same index.
                If Not IsDBNull(rs.Fields("qty1").Value) Then
                    myItems1(ilc) = rs.Fields("unit").Value
                    ilc = ilc + 1
                    If rs.Fields("qty1").Value > 0 Then

                        myItems1(ilc) = Numformat(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                            Throw_Total_Footer(ilc) = Val(Throw_Total_Footer(ilc))
                        End If
                        ' Here the stored total is converted with Val before the quantity is
                        ' added, then stored back through Numformat with 2.
                        Throw_Total_Footer(ilc) = Numformat(Val(Throw_Total_Footer(ilc)) + rs.Fields("qty1").Value, 2)
                        ilc = ilc + 1

                    Else
                        myItems1(ilc) = Numformat(rs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                            Throw_Total_Footer(ilc) = 0
                        End If
                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("qty1").Value * -1), 2)
                        ilc = ilc + 1

                    End If

                End If
                ' Pending quantity: a positive value is shown as it is, otherwise it is negated,
                ' and either way it is added to the footer slot at this index.
                If Not IsDBNull(rs.Fields("pqty1").Value) Then
                    If rs.Fields("pqty1").Value > 0 Then
                        myItems1(ilc) = Numformat(rs.Fields("pqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                            Throw_Total_Footer(ilc) = 0
                        End If
                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("pqty1").Value), 2)
                        ilc = ilc + 1
                    Else
                        myItems1(ilc) = Numformat(rs.Fields("pqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                            Throw_Total_Footer(ilc) = 0
                        End If
                        Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + (rs.Fields("pqty1").Value * -1), 2)
                        ilc = ilc + 1

                    End If

                End If
                ' With ReportFilters(7) Y, two cells follow: the price, as amount over ordered
                ' quantity, and then the amount, which alone is totalled. For example, amt 300 and
                ' qty1 12 give a price of 25 and add 300 to the Amount total.
                If ReportFilters(7) = "Y" Then
                    myItems1(ilc) = Numformat(rs.Fields("amt").Value / (rs.Fields("qty1").Value), 2)
                    ilc = ilc + 1
                    myItems1(ilc) = Numformat(rs.Fields("amt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ilc))) = 0 Then
                        Throw_Total_Footer(ilc) = 0
                    End If
                    Throw_Total_Footer(ilc) = Numformat(Throw_Total_Footer(ilc) + Val(rs.Fields("amt").Value), 2)
                    ilc = ilc + 1
                End If

                lvitem = New ListViewItem(myItems1)
                ' The Tag follows the parameter-mode layout up to refcode, but with a different
                ' kind marker and no parameter codes.
                lvitem.Tag = "ReturnableMaterialIssuedet" & ";" & rs.Fields("pname").Value & ";" & rs.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & rs.Fields("mcname").Value & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & rs.Fields("refcode").Value & ";"

                MastList.Items.Add(lvitem)
                ' MoveNext advances the recordset so the loop reaches EOF after the last row.
                rs.MoveNext()

            End While
        End If
' getout is reached after a full fill, after an abort between rows and from the reload guard at
' the top. The steps below run on every one of these paths.
getout:


        ' Details view, grid lines and whole-row selection are set on every path, so the list is
        ' restyled even when no rows were added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True on exit, so a later run reads rows only if the caller clears it
        ' first.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Hiding the bar and then calling DoEvents lets pending window messages run, so the form
        ' can repaint the finished list before control returns.
        Application.DoEvents()

    End Sub
End Class
