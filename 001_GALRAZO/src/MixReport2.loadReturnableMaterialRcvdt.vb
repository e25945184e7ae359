' Builds a ListView report of ordered and pending quantities for each voucher reference of one
' party and one item. The rows come from vchitemref within a date range, and running per-column
' totals are kept in Throw_Total_Footer. loadReturnableMaterialRcvdt either stops a load or builds
' a new one. It stops when the refresh box is checked and ReportReload is already set. Otherwise
' it adds columns, builds one SQL string from the positional entries of ReportFilters, runs it
' through QueryExecutor and turns each result row into a list item. Entry 8 chooses between a
' layout with item-parameter columns from parameterconfig and a plain main-unit layout.
#Region "Imports"
Imports System.Math
Imports System.Array
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports System.Management
Imports VB = Microsoft.VisualBasic
#End Region
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 the text ALL to drop the
    ''' mccode filter, 4 the name behind that filter, 5 and 6 the from and to dates, 7 Y for price
    ''' and amount columns, 8 Y for the parameter layout, 9 the unit mode (All, Both, Main,
    ''' Alternate, Sub). Throw_Total_Footer is indexed by column, so it must have a slot for the
    ''' highest column index any row reaches. ReportReload is ByRef, so the caller keeps the True
    ''' that a build sets.
    ''' </summary>
    Public Sub loadReturnableMaterialRcvdt(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local 1-based position within the recordset being walked, used only for the progress
        ' percentage. It is a different variable from the AppGlobals.tmpentercnt field set in the
        ' stop branch.
        Dim tmpentercnt As Long
        ' Receives the item group settings for the parameter layout. Only ParameterConfigType is
        ' read from it, to choose which parameterconfig rows to query.
        Dim udtMstItemGrp As MasterConfig.udtMasterItemGrp
        Dim rcnt As Integer
        ' The stop branch needs both conditions: the refresh box checked and ReportReload already
        ' True from an earlier build. In that case nothing is queried or cleared. The abort flag
        ' is raised, the bar hidden, and control drops to the shared list formatting at the end.
        ' Example: a first call with ReportReload False builds and sets it True, and a later call
        ' with the box checked only stops.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets the shared AppGlobals field of this name to True; the local counter of the same
            ' name is untouched.
            AppGlobals.tmpentercnt = True
            ' reportAbort is the flag both row loops test at the top of every pass, so raising it
            ' makes any loop that polls it stop at its next row.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run, so the hidden bar is repainted before the
            ' method finishes.
            Application.DoEvents()
        Else
            ' Set before any work, so that once a build has begun, a later call with the refresh
            ' box checked takes the stop branch.
            ReportReload = True
            ' The same heading text serves both layouts below.
            LableHading.Text = "Pending RGP (Party Wise)- Details"
            Dim rsRecd As ADODB.Recordset
            Dim objItem As ListViewItem
            Dim PrevId As Long
            Dim FilterString() As String
            Dim TotRow As Integer
            Dim PrvRefCode As Long
            Dim FilterQuery As String

            ' Items and columns are both cleared because each layout adds its own column set with
            ' Columns.Add. Columns left from the previous report would push the new headers away
            ' from the cells that TotRow fills by index.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' clr receives every header and footer label plus the footer totals array. The totals
            ' below add onto whatever text Throw_Total_Footer holds and treat only blank slots as
            ' zero, so values left in it would carry into this report's totals.
            clr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Entry 8 of Y selects the parameter layout: P columns from parameterconfig, SQL
            ' grouped by the five para columns, and the unit mode from entry 9. Any other value
            ' goes to the plain layout in the Else branch, which ignores entry 9 and always shows
            ' the main unit.
            If ReportFilters.Item(8) = "Y" Then
                Dim strQuery As String
                Dim rsGetParameter As ADODB.Recordset
                ' The item name from entry 1 becomes its code, that code becomes its parent group
                ' code, and the group's settings are loaded from MasterSettings. The same
                ' item-code lookup is repeated inside every SQL fragment below.
                udtMstItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)))
                ' With ParameterConfigType 0 the query asks for itemgrpcode -1 and so returns only
                ' rows stored under -1. Otherwise it reads the parameterconfig row of the item's
                ' parentgrp from master1. If nothing comes back, the RecordCount test fails and
                ' the list is left with no columns and no rows.
                If udtMstItemGrp.ParameterConfigType = 0 Then
                    'parameters of the item name is not selected in master config So we are not choose 
                    strQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    'parameters of the item name is  selected in master config So we are  choose  master1 of SelectedItemParent of MasterConfig config
                    strQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & ")"
                End If
                rsGetParameter = New ADODB.Recordset
                ' The new Recordset from the previous line is replaced by the one QueryExecutor
                ' returns. Its current row supplies numberofparameter and the p1 to p5 labels,
                ' used first for the headers and later, unchanged, for the row cells.
                rsGetParameter = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
                ' Guards the case with no parameterconfig row. The plain layout is not used
                ' instead, so this path ends with an empty list.
                If rsGetParameter.RecordCount > 0 Then
                    'manage item parameter
                    Do While rsGetParameter.EOF = False
                        ' All the work for one parameterconfig row happens inside this loop: a
                        ' full column set, the query and all its rows. rsGetParameter advances
                        ' only after the inner walk, so its fields stay on the same row while
                        ' cells are filled. Two config rows would add two column sets and two
                        ' batches of rows.
                        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)
                        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                        ' Repeats the entry 8 test, which is already known to be true here. This
                        ' keeps the P headers under the same condition as the P cells.
                        If ReportFilters.Item(8) = "Y" Then
                            'manage item parameter
                            If rsGetParameter.Fields("numberofparameter").Value = 1 Then
                                ' numberofparameter decides how many P columns are added, from one
                                ' to five, each headed with its label in brackets. For example,
                                ' labels A, B and C with a count of 3 give P1(A), P2(B) and P3(C).
                                ' Any other count adds no P columns, and the cell fill tests the
                                ' same value, so the cells still line up.
                                MastList.Columns.Add("P1(" & rsGetParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf rsGetParameter.Fields("numberofparameter").Value = 2 Then
                                MastList.Columns.Add("P1(" & rsGetParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & rsGetParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf rsGetParameter.Fields("numberofparameter").Value = 3 Then
                                MastList.Columns.Add("P1(" & rsGetParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & rsGetParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & rsGetParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf rsGetParameter.Fields("numberofparameter").Value = 4 Then
                                MastList.Columns.Add("P1(" & rsGetParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & rsGetParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & rsGetParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & rsGetParameter.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            ElseIf rsGetParameter.Fields("numberofparameter").Value = 5 Then
                                MastList.Columns.Add("P1(" & rsGetParameter.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P2(" & rsGetParameter.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P3(" & rsGetParameter.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P4(" & rsGetParameter.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                                MastList.Columns.Add("P5(" & rsGetParameter.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                            End If
                        End If
                        ' Unit mode All shows three groups, main, alternate and sub. Each group
                        ' has unit, ordered and pending columns, plus a price column when entry 7
                        ' is Y. With prices on and two parameters the list has Ref, Item, P1, P2,
                        ' twelve unit columns and Amount: seventeen in all.
                        If ReportFilters.Item(9) = "All" Then
                            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                            ' Each group's price column depends on entry 7 exactly as the matching
                            ' price cell does. Adding one without the other would shift every
                            ' later cell under the wrong header.
                            If ReportFilters.Item(7) = "Y" Then
                                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                            End If
                            ' The alternate columns come after the main group's optional price, so
                            ' their indices move up by one when entry 7 is Y.
                            MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters.Item(7) = "Y" Then
                                MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                            End If
                            ' The sub group is the last before Amount; with prices off, the three
                            ' groups take nine columns.
                            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters.Item(7) = "Y" Then
                                MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                            End If
                        ElseIf ReportFilters.Item(9) = "Both" Then
                            ' Both uses the AltUnit and SubUnit flags on mbk. AltUnit adds a main
                            ' group then an alternate group, and SubUnit adds a main group then a
                            ' sub group. With both set the main group appears twice, and the cell
                            ' fill writes the main values twice in the same order. With neither
                            ' set, no unit columns are added.
                            If mbk.AltUnit = True Then
                                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters.Item(7) = "Y" Then
                                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                                End If
                                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Alt. Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters.Item(7) = "Y" Then
                                    MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                                End If
                            End If
                            If mbk.SubUnit = True Then
                                ' The SubUnit group repeats the main columns even when AltUnit
                                ' already added them, matching the repeated main cells written for
                                ' each row.
                                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Main Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters.Item(7) = "Y" Then
                                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                                End If
                                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                                MastList.Columns.Add("Sub Ord. Qty.", 100, HorizontalAlignment.Right)
                                MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
                                If ReportFilters.Item(7) = "Y" Then
                                    MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
                                End If
                            End If
                        Else
                            ' Every other mode, including Main, Alternate and Sub, gets one group
                            ' of Unit, Ord. Qty., Pen. Qty. and an optional Price. Its values come
                            ' from the qty1, pqty1, unit and amt aliases whichever unit is chosen.
                            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
                            If ReportFilters.Item(7) = "Y" Then
                                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                            End If
                        End If
                        ' Amount is always the last column, after every unit group, matching the
                        ' amount cell written last for each row.
                        If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                        ' The header labels show the filter names as passed in, not the codes the
                        ' SQL uses.
                        Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
                        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
                        ' The English date type formats the range through EngDate using the raw
                        ' filter strings. Any other type parses them with CDate and prints
                        ' day-month-year. The SQL parses the same two strings again with CDate, so
                        ' they must be valid dates in either case.
                        If AppGlobals.Comp_CompanyDateType = EnglishDateType Then
                            Lbl_Header5.Text = "From : " & EngDate((ReportFilters.Item(5))) & " To : " & EngDate((ReportFilters.Item(6)))
                        Else : Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
                        End If
                        ' Holds one row's cell texts in 41 slots, indices 0 to 40, which sets the
                        ' ceiling for TotRow. The widest layout here is Both with both flags,
                        ' prices and five parameters, and it writes 2 + 5 + 4 + 4 + 4 + 4 + 1 = 24
                        ' cells.
                        ReDim FilterString(40)
                        PrevId = -1
                        ' PrvRefCode starts at -1 so the first row always shows its reference
                        ' number, provided no refcode equals -1.
                        PrvRefCode = -1
                        ' Starts a derived table v. The inner select groups vchitemref rows and
                        ' adds scalar subqueries for the mccode name, the tran1 seriescode, the
                        ' party name and the item name, followed by the correlated sums appended
                        ' below. The string ends in a comma so the unit-mode fragments can follow
                        ' directly.
                        FilterQuery = ("select * from(select dated,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,")
                        ' All adds four columns per unit: an ordered sum limited to method=1, a
                        ' pending sum over every method, the unit name, and an amount sum. Each
                        ' sum is correlated on refcode and the five para values of the grouped row
                        ' and does not test dated. So a sum covers the whole reference even when
                        ' only some of its rows fall in the date range.
                        If ReportFilters.Item(9) = "All" Then
                            ' Entry 2 of ALL leaves the sums open to every mccode. Any other value
                            ' adds an ip.mccode condition from entry 4, the same condition the
                            ' outer where gets.
                            If ReportFilters.Item(2) = "ALL" Then
                                ' mqty1 sums Mainqty over the method=1 rows of this refcode and
                                ' parameter set; rows of 60 and 40 give 100. ip.vchtype<>0 adds
                                ' nothing once ip.vchtype in(4) holds.
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                ' mpqty1 drops the vchtype in(4) and method=1 conditions and keeps
                                ' only vchtype<>0, so rows of other voucher types and methods on
                                ' the same reference join the sum. The 100 above plus another row
                                ' of -30 gives 70.
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                ' The unit name is the master1 name of the code held in the item
                                ' row's v1 column; the alternate and sub fragments read v4 and v8
                                ' instead. This fragment ends in a space, so the next fragment
                                ' begins with its own comma.
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                ' amt sums amount over exactly the rows that mqty1 counts.
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                            Else
                                ' The same four columns, with ip.mccode added to each sum, so only
                                ' rows under the chosen mccode are counted.
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                            End If
                            If ReportFilters.Item(2) = "ALL" Then
                                ' The alternate-unit counterparts, summing Altqty and taking the
                                ' unit name from v4.
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                ' aamt has the same conditions as amt and therefore the same
                                ' value. The cell fill divides amt for every group and does not
                                ' read aamt.
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                            Else
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt,"
                            End If
                            If ReportFilters.Item(2) = "ALL" Then
                                ' The sub-unit counterparts, summing Subqty and taking the unit
                                ' name from v8.
                                FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                ' samt ends without a comma because it is the last select column
                                ' before the from clause appended next.
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                            Else
                                ' The mccode-filtered sub-unit counterparts, with the same entry 4
                                ' condition on every sum.
                                FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                            End If
                        ElseIf ReportFilters.Item(9) = "Both" Then
                            ' Both mode reuses the All-mode aliases (mqty1 to amt, aqty1 to aamt,
                            ' sqty1 to samt). So the cell fill at 462 reads the same field names
                            ' as the one at 356.
                            If mbk.AltUnit = True Then
                                ' With AltUnit set, the main group and the alternate group are
                                ' added. The alternate part ends at aamt without a comma, so any
                                ' fragment after it has to supply its own separator.
                                If ReportFilters.Item(2) = "ALL" Then
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                                Else
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                                End If
                                ' The same entry 2 split as for the main group, applied to the
                                ' Altqty sums.
                                If ReportFilters.Item(2) = "ALL" Then
                                    FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"
                                Else
                                    FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as apqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aamt"
                                End If
                            End If
                            ' With SubUnit set, the sub group follows a main group. When AltUnit
                            ' is False, the select list still ends right after the Iname column at
                            ' this point.
                            If mbk.SubUnit = True Then
                                If mbk.AltUnit = True Then
                                    ' The AltUnit block already holds the main-unit fragments, so
                                    ' only the separator before the sub-unit ones is added.
                                    FilterQuery = FilterQuery & ","
                                ElseIf ReportFilters.Item(2) = "ALL" Then
                                    ' This block adds the main-unit fragments with the same
                                    ' aliases as the AltUnit block, then adds the sub-unit ones.
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                                Else
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mpqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
                                End If
                                ' The sub group closes with samt and no comma, ready for the from
                                ' clause.
                                If ReportFilters.Item(2) = "ALL" Then
                                    FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                                Else
                                    FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                                    FilterQuery = FilterQuery & " (select sum(Subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as spqty1,"
                                    FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                                    FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as samt"
                                End If
                            End If
                        ElseIf ReportFilters.Item(9) = "Main" Then
                            ' Main, Alternate and Sub each add one group under the shared aliases
                            ' qty1, pqty1, unit and amt, so the single-unit cell fill reads the
                            ' same names whichever mode is chosen. Main sums Mainqty and takes its
                            ' unit name from v1.
                            If ReportFilters.Item(2) = "ALL" Then
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        ElseIf ReportFilters.Item(9) = "Alternate" Then
                            ' Alternate sums Altqty and takes its unit name from v4, under the
                            ' same aliases.
                            If ReportFilters.Item(2) = "ALL" Then
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(Altqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        ElseIf ReportFilters.Item(9) = "Sub" Then
                            ' Sub sums subqty and takes its unit name from v8, under the same
                            ' aliases.
                            If ReportFilters.Item(2) = "ALL" Then
                                FilterQuery = FilterQuery & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            Else
                                FilterQuery = FilterQuery & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                                FilterQuery = FilterQuery & " (select sum(subqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                                FilterQuery = FilterQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                                FilterQuery = FilterQuery & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                            End If
                        End If
                        ' The outer where keeps method=1 rows with vchtype 4 and rectype 23 for
                        ' the one item and party. refcode=vchitemref.refcode compares the row's
                        ' column with itself, so it only drops rows whose refcode is NULL.
                        FilterQuery = FilterQuery & "  from vchitemref where vchtype in(4) and method=1 and rectype = 23 and refcode=vchitemref.refcode and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
                        ' Only this part of the query uses the dates. FromDateFilter renders each
                        ' CDate-parsed bound for the SQL text, and both ends are inclusive.
                        FilterQuery = FilterQuery & "  and dated>=" & FromDateFilter(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & FromDateFilter(CDate(ReportFilters.Item(6)), 0, False) & ""
                        ' The empty Then keeps ALL unfiltered; any other entry 2 narrows the outer
                        ' rows to the chosen mccode.
                        If ReportFilters.Item(2) = "ALL" Then
                        Else
                            FilterQuery = FilterQuery & " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
                        End If
                        ' Grouping by voucher, reference, dates and the five para columns gives
                        ' one row per voucher and parameter combination. Rows of one refcode with
                        ' equal para values carry identical sums, and each such row adds them to
                        ' the footer. Ordering by Iname then refcode keeps a reference's rows
                        ' adjacent, which the blank reference-number rule depends on.
                        FilterQuery = FilterQuery & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,para1,para2,para3,para4,para5,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

                        rsRecd = New ADODB.Recordset
                        ' Runs the assembled query. Rows come back in the outer select's order:
                        ' Iname, refcode, dated, then vchcode.
                        rsRecd = QueryExecutor.RunSqlQueryReturn(FilterQuery, 1)
                        ' The position restarts at 1 for each parameterconfig pass, so the bar
                        ' fills once per pass.
                        tmpentercnt = 1
                        Do While rsRecd.EOF = False
                            ' GoTo leaves both the row loop and the parameterconfig loop at once.
                            ' It lands on exitprog and then runs the shared formatting.
                            If AppGlobals.reportAbort Then
                                GoTo exitprog
                            End If
                            ' Percent done from the 1-based position: the third of twelve rows
                            ' gives 3 / 12 * 100 = 25, and the last row gives exactly 100. The
                            ' Double result is converted to the bar's Integer Value, so one third
                            ' of the way becomes 33.
                            PrgressBar.Value = tmpentercnt / rsRecd.RecordCount * 100
                            tmpentercnt = tmpentercnt + 1
                            ' Every slot is blanked for each row because the whole array becomes
                            ' the ListViewItem. Otherwise text left from the previous row would
                            ' appear in any cell this row skips.
                            FilterString(0) = ""
                            FilterString(1) = ""
                            FilterString(2) = ""
                            FilterString(3) = ""
                            FilterString(4) = ""
                            FilterString(5) = ""
                            FilterString(6) = ""
                            FilterString(7) = ""
                            FilterString(8) = ""
                            FilterString(9) = ""
                            FilterString(10) = ""
                            FilterString(11) = ""
                            FilterString(12) = ""
                            FilterString(13) = ""
                            FilterString(14) = ""
                            FilterString(15) = ""
                            ' Slots 16 up to UBound are cleared by the loop, so the whole array is
                            ' reset for each row.
                            For k As Integer = 16 To UBound(FilterString)
                                FilterString(k) = ""
                            Next

                            ' TotRow is both the next cell index and the footer index, so footer
                            ' slot n always totals column n of the current layout.
                            TotRow = 0
                            ' The reference number appears only on the first row of a run with
                            ' equal refcode; later rows of the run get a blank. Refcodes 7, 7, 9
                            ' show the first refno, a blank, then the refno of 9.
                            If PrvRefCode <> rsRecd.Fields("refcode").Value Then
                                FilterString(TotRow) = rsRecd.Fields("refno").Value
                                TotRow = TotRow + 1
                            Else
                                FilterString(TotRow) = ""
                                TotRow = TotRow + 1
                            End If

                            ' Updated after the comparison, so the next row's test always looks at
                            ' the row just written.
                            PrvRefCode = rsRecd.Fields("refcode").Value
                            ' The item name fills column 1 on every row, including rows with a
                            ' blank reference number.
                            FilterString(TotRow) = rsRecd.Fields("Iname").Value
                            TotRow = TotRow + 1
                            'manage item parameter
                            If ReportFilters.Item(8) = "Y" Then
                                ' Reads the same parameterconfig row that produced the P headers,
                                ' so the number of P cells equals the number of P columns. Each
                                ' para code is turned into its display name by
                                ' MasterParameterCode2Name.
                                If rsGetParameter.Fields("numberofparameter").Value = 1 Then
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para1").Value)
                                    TotRow = TotRow + 1
                                ElseIf rsGetParameter.Fields("numberofparameter").Value = 2 Then
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para1").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para2").Value)
                                    TotRow = TotRow + 1
                                ElseIf rsGetParameter.Fields("numberofparameter").Value = 3 Then
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para1").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para2").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para3").Value)
                                    TotRow = TotRow + 1
                                ElseIf rsGetParameter.Fields("numberofparameter").Value = 4 Then
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para1").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para2").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para3").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para4").Value)
                                    TotRow = TotRow + 1
                                ElseIf rsGetParameter.Fields("numberofparameter").Value = 5 Then
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para1").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para2").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para3").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para4").Value)
                                    TotRow = TotRow + 1
                                    FilterString(TotRow) = MasterData.MasterParameterCode2Name(rsRecd.Fields("para5").Value)
                                    TotRow = TotRow + 1
                                End If
                            End If
                            ' Each unit group is written as unit, ordered quantity, pending
                            ' quantity and optional price, and TotRow moves on after each cell so
                            ' the cells follow the headers. When mqty1 is NULL, neither the unit
                            ' nor the ordered cell is written, and the values after it sit two
                            ' columns further left.
                            If ReportFilters.Item(9) = "All" Then
                                ' IsDBNull(...) = 0 is the not-NULL test, since False compares
                                ' equal to 0.
                                If IsDBNull(rsRecd.Fields("mqty1").Value) = 0 Then
                                    FilterString(TotRow) = rsRecd.Fields("munit").Value
                                    TotRow = TotRow + 1
                                    ' Quantities are shown and totalled as magnitudes. 12.5 and
                                    ' -12.5 both pass 12.5 to FormatDecimal, and 0 goes through
                                    ' the Else branch as 0.
                                    If rsRecd.Fields("mqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value, 2)
                                        ' A blank footer slot is set to 0 so the addition starts
                                        ' from a number. The slot's text plus a Double adds as
                                        ' numbers under the loose typing used here, and the
                                        ' FormatDecimal result is stored back. A slot holding 10
                                        ' plus a quantity of 2.5 becomes the formatted 12.5.
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                ' The pending quantity has no unit cell of its own. It sits under
                                ' the same unit as the ordered quantity before it.
                                If IsDBNull(rsRecd.Fields("mpqty1").Value) = 0 Then
                                    If rsRecd.Fields("mpqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                ' Price is amt divided by the signed ordered quantity: amt 1500
                                ' and mqty1 60 give 25. The cell is written whenever entry 7 is Y,
                                ' even when mqty1 was NULL and its cells were skipped.
                                If ReportFilters.Item(7) = "Y" Then
                                    FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("mqty1").Value, 2)
                                    TotRow = TotRow + 1
                                End If
                                'alternative unit

                                If IsDBNull(rsRecd.Fields("aqty1").Value) = 0 Then
                                    ' The alternate group follows the same unit, ordered, pending
                                    ' pattern, using the aqty1, apqty1 and aunit columns.
                                    FilterString(TotRow) = rsRecd.Fields("aunit").Value
                                    TotRow = TotRow + 1
                                    If rsRecd.Fields("aqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("aqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("aqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("aqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                ' apqty1 is the alternate pending sum across every method, shown
                                ' as a magnitude like the main one.
                                If IsDBNull(rsRecd.Fields("apqty1").Value) = 0 Then
                                    If rsRecd.Fields("apqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("apqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("apqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("apqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("apqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                If ReportFilters.Item(7) = "Y" Then
                                    ' The alternate price divides amt, the amount summed under the
                                    ' main quantity's conditions, by aqty1: amt 1500 over aqty1 30
                                    ' gives 50.
                                    FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("aqty1").Value, 2)
                                    TotRow = TotRow + 1
                                End If

                                ' The sub group is filled from sqty1, spqty1 and sunit, in the
                                ' same order as its headers.
                                If IsDBNull(rsRecd.Fields("sqty1").Value) = 0 Then
                                    FilterString(TotRow) = rsRecd.Fields("sunit").Value
                                    TotRow = TotRow + 1
                                    If rsRecd.Fields("sqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("sqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("sqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("sqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                If IsDBNull(rsRecd.Fields("spqty1").Value) = 0 Then
                                    If rsRecd.Fields("spqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("spqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("spqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("spqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("spqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If
                                If ReportFilters.Item(7) = "Y" Then
                                    ' The sub price divides the same amt by sqty1: amt 1500 over
                                    ' sqty1 300 gives 5.
                                    FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("sqty1").Value, 2)
                                    TotRow = TotRow + 1
                                End If
                            ElseIf ReportFilters.Item(9) = "Both" Then
                                ' Both mode writes cells in the order its headers were added: the
                                ' AltUnit pair of groups first, then the SubUnit pair.
                                If mbk.AltUnit = True Then
                                    If IsDBNull(rsRecd.Fields("mqty1").Value) = 0 Then
                                        FilterString(TotRow) = rsRecd.Fields("munit").Value
                                        TotRow = TotRow + 1
                                        If rsRecd.Fields("mqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    If IsDBNull(rsRecd.Fields("mpqty1").Value) = 0 Then
                                        If rsRecd.Fields("mpqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    ' The price for this main group divides amt by mqty1, as in
                                    ' All mode.
                                    If ReportFilters.Item(7) = "Y" Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("mqty1").Value, 2)
                                        TotRow = TotRow + 1
                                    End If
                                    'alternative unit

                                    If IsDBNull(rsRecd.Fields("aqty1").Value) = 0 Then
                                        FilterString(TotRow) = rsRecd.Fields("aunit").Value
                                        TotRow = TotRow + 1
                                        If rsRecd.Fields("aqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("aqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("aqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("aqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("aqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    If IsDBNull(rsRecd.Fields("apqty1").Value) = 0 Then
                                        If rsRecd.Fields("apqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("apqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("apqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("apqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("apqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    If ReportFilters.Item(7) = "Y" Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("aqty1").Value, 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If
                                ' With both flags set, the main unit, ordered, pending and price
                                ' cells are written a second time here. Their values are added
                                ' into the footer slots of the second main group.
                                If mbk.SubUnit = True Then
                                    If IsDBNull(rsRecd.Fields("mqty1").Value) = 0 Then
                                        FilterString(TotRow) = rsRecd.Fields("munit").Value
                                        TotRow = TotRow + 1
                                        If rsRecd.Fields("mqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    If IsDBNull(rsRecd.Fields("mpqty1").Value) = 0 Then
                                        If rsRecd.Fields("mpqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("mpqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("mpqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    ' The same price rule applies to the repeated main group.
                                    If ReportFilters.Item(7) = "Y" Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("mqty1").Value, 2)
                                        TotRow = TotRow + 1
                                    End If

                                    If IsDBNull(rsRecd.Fields("sqty1").Value) = 0 Then
                                        FilterString(TotRow) = rsRecd.Fields("sunit").Value
                                        TotRow = TotRow + 1
                                        If rsRecd.Fields("sqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("sqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("sqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("sqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("sqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    If IsDBNull(rsRecd.Fields("spqty1").Value) = 0 Then
                                        If rsRecd.Fields("spqty1").Value > 0 Then
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("spqty1").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("spqty1").Value), 2)
                                            TotRow = TotRow + 1
                                        Else
                                            FilterString(TotRow) = FormatDecimal(rsRecd.Fields("spqty1").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("spqty1").Value * -1), 2)
                                            TotRow = TotRow + 1
                                        End If
                                    End If

                                    ' The sub price in Both mode also divides amt, here by sqty1.
                                    If ReportFilters.Item(7) = "Y" Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("sqty1").Value, 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If
                            Else
                                ' Main, Alternate and Sub all reach this branch and read the
                                ' shared qty1, pqty1, unit and amt aliases.
                                If IsDBNull(rsRecd.Fields("qty1").Value) = 0 Then
                                    FilterString(TotRow) = rsRecd.Fields("unit").Value
                                    TotRow = TotRow + 1
                                    If rsRecd.Fields("qty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("qty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("qty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("qty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If

                                ' The pending quantity for the single unit, shown as a magnitude
                                ' and totalled in its own footer slot.
                                If IsDBNull(rsRecd.Fields("pqty1").Value) = 0 Then
                                    If rsRecd.Fields("pqty1").Value > 0 Then
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("pqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("pqty1").Value), 2)
                                        TotRow = TotRow + 1
                                    Else
                                        FilterString(TotRow) = FormatDecimal(rsRecd.Fields("pqty1").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("pqty1").Value * -1), 2)
                                        TotRow = TotRow + 1
                                    End If
                                End If
                                ' The single-unit price is amt divided by the signed qty1: amt 900
                                ' and qty1 -45 pass -20 to FormatDecimal.
                                If ReportFilters.Item(7) = "Y" Then
                                    FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value / rsRecd.Fields("qty1").Value, 2)
                                    TotRow = TotRow + 1
                                End If
                            End If

                            ' The amount cell is the last column and is totalled into its footer
                            ' slot. amt is the method=1 amount sum whichever unit mode is shown.
                            ' No price cell is ever totalled.
                            If ReportFilters.Item(7) = "Y" Then
                                FilterString(TotRow) = FormatDecimal(rsRecd.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                                Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd.Fields("amt").Value), 2)
                                TotRow = TotRow + 1
                            End If

                            ' ListViewItem takes the array as its text and sub-items; slots beyond
                            ' the last column are not displayed in Details view.
                            objItem = New ListViewItem(FilterString)
                            ' The Tag is a semicolon-separated record. Its fields are a kind
                            ' marker, party name, item name, the constant ONE, an empty field, the
                            ' mccode name, both filter dates, entry 7, refcode, and para1 to
                            ' para5, ending with a trailing separator. Anything that splits it on
                            ' ';' depends on these positions.
                            objItem.Tag = "ReturnableMaterialRcvParadet;" & rsRecd.Fields("pname").Value & ";" & rsRecd.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & rsRecd.Fields("mcname").Value & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & rsRecd.Fields("refcode").Value & ";" & rsRecd.Fields("para1").Value & ";" & rsRecd.Fields("para2").Value & ";" & rsRecd.Fields("para3").Value & ";" & rsRecd.Fields("para4").Value & ";" & rsRecd.Fields("para5").Value & ";"
                            MastList.Items.Add(objItem)
                            rsRecd.MoveNext()
                        Loop
                        ' Moves to the next parameterconfig row only after every data row has been
                        ' added; with a single config row the outer loop ends here.
                        rsGetParameter.MoveNext()
                    Loop
                End If
            Else
                ' The plain layout always has Ref. No., Item Name and one main-unit group, with
                ' Price and Amount only when entry 7 is Y. Entry 9 is not read.
                MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
                If AppGlobals.Comp_CompanyDateType = EnglishDateType Then
                    Lbl_Header5.Text = "From : " & EngDate((ReportFilters.Item(5))) & " To : " & EngDate((ReportFilters.Item(6)))
                Else : Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
                End If
                ' The array is resized to the same 41 slots; this layout writes at most seven of
                ' them.
                ReDim FilterString(40)
                Dim FilterString2 As String
                Dim objItem1 As ListViewItem
                Dim rcnt1 As Integer
                Dim PrevId1 As Long = -1
                ' Starts at -1 so the first listed row shows its reference number.
                Dim PrevRefCode1 As Long = -1
                ' Same derived-table shape as the parameter query but without the para columns, so
                ' rows and sums are per reference and voucher only.
                FilterString2 = ("select * from(select dated,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,")
                If ReportFilters.Item(2) = "ALL" Then
                    ' qty1 sums Mainqty over the method=1 rows of the reference with no parameter
                    ' conditions. Every parameter variant of the item on that reference is
                    ' therefore added together.
                    FilterString2 = FilterString2 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                    ' pqty1 sums Mainqty across every method and every voucher type other than 0
                    ' for the reference. It mirrors mpqty1 without the para conditions.
                    FilterString2 = FilterString2 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                    FilterString2 = FilterString2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ' amt sums amount over the same rows that qty1 counts.
                    FilterString2 = FilterString2 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
                Else
                    ' When entry 2 is not ALL, each sum also gets the ip.mccode condition built
                    ' from entry 4.
                    FilterString2 = FilterString2 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as qty1,"
                    FilterString2 = FilterString2 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode) as pqty1,"
                    FilterString2 = FilterString2 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    FilterString2 = FilterString2 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1) as amt"
                End If
                ' The same outer where as the parameter query; the refcode self-comparison only
                ' drops NULL refcodes.
                FilterString2 = FilterString2 & "  from vchitemref where vchtype in(4) and method=1 and rectype = 23 and refcode=vchitemref.refcode and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
                FilterString2 = FilterString2 & "  and dated>=" & FromDateFilter(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & FromDateFilter(CDate(ReportFilters.Item(6)), 0, False) & ""
                If ReportFilters.Item(2) = "ALL" Then
                Else
                    FilterString2 = FilterString2 & " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
                End If
                ' Grouping without the para columns gives one row per voucher of a reference.
                ' Ordering by Iname then refcode keeps a reference's rows together.
                FilterString2 = FilterString2 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode) as v order by Iname,refcode,dated,vchcode"

                Dim rsRecd1 As ADODB.Recordset
                rsRecd1 = New ADODB.Recordset
                rsRecd1 = QueryExecutor.RunSqlQueryReturn(FilterString2, 1)
                ' The 1-based position for the progress bar, advanced only for rows that are
                ' listed.
                tmpentercnt = 1

                Do While rsRecd1.EOF = False
                    ' Exit Do ends the walk, and control reaches exitprog and the shared
                    ' formatting, as on the parameter path.
                    If AppGlobals.reportAbort Then
                        Exit Do
                    End If
                    ' Rows whose pending sum is exactly 0 are skipped before the progress step, so
                    ' the bar can stop short of 100. pqty1 here depends only on refcode, so all
                    ' rows of one reference are kept or skipped together. Skipping therefore never
                    ' disturbs the blank reference-number rule. The outer row meets every
                    ' condition of the pqty1 subquery, so the sum always includes that row.
                    If CDbl(rsRecd1.Fields("PQty1").Value) = 0 Then GoTo SkipRef
                    ' The same percentage rule as the parameter path; skipped rows do not count.
                    PrgressBar.Value = tmpentercnt / rsRecd1.RecordCount * 100
                    tmpentercnt = tmpentercnt + 1

                    ' Only slots 0 to 15 are blanked, which covers the at most seven cells this
                    ' layout writes.
                    FilterString(0) = ""
                    FilterString(1) = ""
                    FilterString(2) = ""
                    FilterString(3) = ""
                    FilterString(4) = ""
                    FilterString(5) = ""
                    FilterString(6) = ""
                    FilterString(7) = ""
                    FilterString(8) = ""
                    FilterString(9) = ""
                    FilterString(10) = ""
                    FilterString(11) = ""
                    FilterString(12) = ""
                    FilterString(13) = ""
                    FilterString(14) = ""
                    FilterString(15) = ""

                    TotRow = 0
                    ' The same first-row-of-a-reference rule: refcodes 4, 4, 5 show a refno, a
                    ' blank, then a refno.
                    If PrevRefCode1 <> rsRecd1.Fields("refcode").Value Then
                        FilterString(TotRow) = rsRecd1.Fields("refno").Value
                        TotRow = TotRow + 1
                    Else
                        FilterString(TotRow) = ""
                        TotRow = TotRow + 1
                    End If
                    PrevRefCode1 = rsRecd1.Fields("refcode").Value
                    FilterString(TotRow) = rsRecd1.Fields("Iname").Value
                    TotRow = TotRow + 1
                    ' Writes the unit, then the ordered quantity as a magnitude, totalled in the
                    ' footer slot of its column.
                    If IsDBNull(rsRecd1.Fields("qty1").Value) = 0 Then
                        FilterString(TotRow) = rsRecd1.Fields("unit").Value
                        TotRow = TotRow + 1
                        If rsRecd1.Fields("qty1").Value > 0 Then
                            FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd1.Fields("qty1").Value), 2)
                            TotRow = TotRow + 1
                        Else
                            FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd1.Fields("qty1").Value * -1), 2)
                            TotRow = TotRow + 1
                        End If
                    End If

                    ' Writes the pending quantity as a magnitude with its footer total. A row
                    ' whose pending sum is zero never reaches this point because of the skip
                    ' above.
                    If IsDBNull(rsRecd1.Fields("pqty1").Value) = 0 Then
                        If rsRecd1.Fields("pqty1").Value > 0 Then
                            FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("pqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd1.Fields("pqty1").Value), 2)
                            TotRow = TotRow + 1
                        Else
                            FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("pqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                            Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd1.Fields("pqty1").Value * -1), 2)
                            TotRow = TotRow + 1
                        End If
                    End If
                    ' With entry 7 of Y, the price is amt over the signed qty1, followed by the
                    ' amount cell: amt 800 and qty1 40 give 20 and 800. Only the amount is
                    ' totalled; the price gets no footer total.
                    If ReportFilters.Item(7) = "Y" Then
                        FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("amt").Value / rsRecd1.Fields("qty1").Value, 2)
                        TotRow = TotRow + 1
                        FilterString(TotRow) = FormatDecimal(rsRecd1.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(TotRow))) = 0 Then Throw_Total_Footer(TotRow) = 0
                        Throw_Total_Footer(TotRow) = FormatDecimal(Throw_Total_Footer(TotRow) + CDbl(rsRecd1.Fields("amt").Value), 2)
                        TotRow = TotRow + 1
                    End If
                    objItem1 = New ListViewItem(FilterString)
                    ' The same Tag layout as the parameter path, with a different kind marker and
                    ' without the para fields, ending after refcode.
                    objItem1.Tag = "ReturnableMaterialRcvdet;" & rsRecd1.Fields("pname").Value & ";" & rsRecd1.Fields("iname").Value & ";" & "ONE" & ";" & "" & ";" & rsRecd1.Fields("mcname").Value & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & rsRecd1.Fields("refcode").Value & ";"
                    MastList.Items.Add(objItem1)
' Skipped rows land here, so MoveNext still runs; without it the loop would not advance past them.
SkipRef:
                    rsRecd1.MoveNext()
                Loop

            End If
' Target of the abort GoTo. From here on, the stop branch and both layouts share the same ending.
exitprog:
        End If
        ' Runs on every path, the stop branch included. It sets Details view so the columns show,
        ' turns on grid lines and selects whole rows.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True on every exit, so both loops would stop at their first row
        ' unless the flag is cleared before the next load.
        AppGlobals.reportAbort = True
        ' The bar is hidden on every exit, including after an abort.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
