' Fills one shared ListView with a single master type from the master1 table: item groups,
' location categories, the type-219 list, cost center groups, units, bill sundries and sale types.
' Every loader follows the same path. Unless RefreshReport is checked and a load has already
' happened, it sets the heading, clears the list, resets labels through ReportLableMaster, adds
' columns, calls a named stored procedure, then reads rows sorted by name and turns each into a
' ListViewItem tagged with its code and master type. The ByRef ReportReload flag is the state
' shared with the caller. On both branches, AppGlobals.tmpentercnt and reportAbort end True, and
' the footer array is taken from AddTotalsFooter after EndUpdate.
Partial Public Class MasterListModule

    ''' <summary>
    ''' Loads item groups, which are mastertype 5 rows. The first branch runs only when
    ''' RefreshReport is checked and ReportReload is already True. In that case nothing is queried
    ''' and the list keeps the rows it already shows. When the box is unchecked, or on the first
    ''' call, the list is rebuilt.
    ''' </summary>
    Sub LoadItemGroupMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            ' Hiding the bar and pumping messages here clears any progress bar left from an
            ' earlier load, even though no rows are read.
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the caller's flag through ByRef makes this load the one that a later call
            ' with RefreshReport checked will keep instead of re-reading.
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Items Groups"


            ' Columns and items are both cleared because every loader in this class reuses the
            ' same ListView with a different layout. Without this, columns from the four-column
            ' cost center layout would remain beside these three.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' The labels and the footer array go ByRef to ReportLableMaster before any row is
            ' added, so this step comes before any rows or totals.
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Primary", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under Group", 400, HorizontalAlignment.Left)
            ' This runs only after all three columns exist, so it works on this list's complete
            ' layout.
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String
            ItemCondstr = MasterCodeCondition(5, "")
            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' DoEvents lets the window repaint the new heading and the emptied list before the
            ' query blocks the UI thread.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            ' The stored procedure receives the list itself and returns nothing used here. The
            ' rows shown come from the recordset query below.
            Call ExecuteStoreProcedure("ItemGrpList", MastList)


            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            ' Reads mastertype 5 rows plus whatever condition text MasterCodeCondition appends,
            ' sorted by name. The correlated subquery fetches the parent group's name by code.
            ' When no row has code equal to parentgrp, UnderGroup comes back NULL.
            MData = QueryExecutor.RunSqlQueryReturn(" select  code,Mastertype,name,b1,(select m.name from master1 as m where m.code=master1.parentgrp) as UnderGroup,Parentgrp  from master1 where mastertype=5 " & MasterCodeCondition(5, "") & " order by name asc ", 1)
            Dim Lst As ListViewItem
            ' Each loader resets curDisplayItem to 1 before its loop, so the row count never
            ' carries over from a previous list.
            curDisplayItem = 1
            ' BeginUpdate stops redraws while rows are added. The matching EndUpdate runs after
            ' the End If.
            MastList.BeginUpdate()

            ' With no rows the loop body never runs, so RecordCount is never divided by and the
            ' list shows only its columns.
            Do While MData.EOF = False


                ' Progress is the 1-based row number divided by RecordCount, times 100, taken
                ' before the increment. With 3 rows this gives 33.3, 66.7 and 100, which become
                ' 33, 67 and 100 when converted to the integer Value.
                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                ' Arr_Itm is reused for every row, so its first three slots are blanked first.
                ' Otherwise a non-primary row whose UnderGroup is NULL would show the previous
                ' row's group name.
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(2) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                ' b1 = 0 shows N and the parent group's name. Any other b1 shows Y and a blank
                ' Under Group. For example, b1 of 0 with a parent named Raw gives the row (name,
                ' N, Raw).
                If MData.Fields("b1").Value = 0 Then
                    Arr_Itm(1) = "N"
                    If IsDBNull(MData.Fields("UnderGroup").Value) = False Then
                        Arr_Itm(2) = MData.Fields("UnderGroup").Value
                    End If
                ElseIf MData.Fields("b1").Value <> 0 Then
                    Arr_Itm(1) = "Y"
                    Arr_Itm(2) = ""
                End If
                ' AddTotals receives the row array after it is filled and before it becomes a
                ' ListViewItem, so it sees this row's final values.
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                ' The Tag is built as code;mastertype; with a trailing semicolon, so code 1205 and
                ' type 5 give "1205;5;". The displayed columns carry no code, so this is the only
                ' link from a list row back to its master1 row.
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        ' EndUpdate and the footer step run on both branches. On the skip branch the list still
        ' holds the rows from the earlier load, and AddTotalsFooter receives those.
        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        ' These two globals end True after every call, whichever branch ran.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub

    ''' <summary>
    ''' Follows the same flow as LoadItemGroupMaster but for mastertype 10 rows. The primary flag is
    ''' read from v1 instead of b1, and the stored procedure name is MCGrpList.
    ''' </summary>
    Sub LoadMCGroupMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List of Location Catogery"


            ' Clearing both columns and items is required because the previous loader may have
            ' left a different column count.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Primary", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under Group", 400, HorizontalAlignment.Left)
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String
            ItemCondstr = MasterCodeCondition(10, "")
            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Call ExecuteStoreProcedure("MCGrpList", MastList)

            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset
            ' Uses the same parent-name subquery as the item group query. A parentgrp with no
            ' matching code gives NULL and leaves Under Group blank.
            MData = QueryExecutor.RunSqlQueryReturn(" select  code,Mastertype,name,v1,(select m.name from master1 as m where m.code=master1.parentgrp) as UnderGroup,parentgrp  from master1 where mastertype=10 " & MasterCodeCondition(10, "") & " order by name ", 1)


            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                ' The percentage is the same as in the item group loop, row number over
                ' RecordCount times 100. Row 2 of 4 shows 50.
                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(2) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                ' v1 = 0 gives N plus the parent group's name. Any nonzero v1 gives Y and an empty
                ' third column.
                If MData.Fields("v1").Value = 0 Then
                    Arr_Itm(1) = "N"
                    If IsDBNull(MData.Fields("UnderGroup").Value) = False Then
                        Arr_Itm(2) = MData.Fields("UnderGroup").Value
                    End If
                ElseIf MData.Fields("v1").Value <> 0 Then
                    Arr_Itm(1) = "Y"
                    Arr_Itm(2) = ""
                End If
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                ' The Tag uses the same code;mastertype; form, so a type-10 row with code 42 gets
                ' "42;10;".
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        ' The footer is computed after EndUpdate, over the rows just added or, on the skip branch,
        ' over the rows kept from before.
        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub

    ''' <summary>
    ''' Lists mastertype 219 rows as a name, a looked-up item name and a formatted quantity. It
    ''' calls the same stored procedure name, MCGrpList, as LoadMCGroupMaster.
    ''' </summary>
    Sub LoadParameterlist(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Standard Narration"


            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 380, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 380, HorizontalAlignment.Left)
            ' Qty is the only right-aligned column in this class, which suits the numeric text it
            ' holds.
            MastList.Columns.Add("Qty", 360, HorizontalAlignment.Right)

            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String
            ItemCondstr = MasterCodeCondition(219, "")
            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Call ExecuteStoreProcedure("MCGrpList", MastList)
            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            ' This query has no subquery. V1 is resolved to a name for each row instead, and V2
            ' carries the quantity.
            MData = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype,Name,V1,V2 from master1 where mastertype = 219 " & MasterCodeCondition(219, "") & " order by name ", 1)
            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(2) = ""
                Arr_Itm(0) = MData.Fields("Name").Value
                ' V1 is used as a master code. It is converted with CLng and turned into a name by
                ' MasterData.MasterCode2Name, one lookup per row inside the loop.
                Arr_Itm(1) = MasterData.MasterCode2Name(CLng(MData.Fields("V1").Value))
                ' V2 is formatted by ConvertQty2Str with objDltMst.QtyDecimal, so the text shown
                ' follows that decimal setting rather than the raw stored value.
                Arr_Itm(2) = ConvertQty2Str(MData.Fields("V2").Value, objDltMst.QtyDecimal)
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub


    ''' <summary>
    ''' Loads mastertype 3 rows into four columns. Unlike the item group list, Primary here comes
    ''' from Parentgrp rather than from a flag column.
    ''' </summary>
    Sub LoadCostCenterGrpMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Cost Center Groups"


            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Primary", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under Group", 400, HorizontalAlignment.Left)
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String
            ItemCondstr = MasterCodeCondition(3, "")
            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            Call ExecuteStoreProcedure("CostCenterGroupList", MastList)

            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            ' The alias is selected alongside the parent-name subquery, which fills Under Group
            ' the same way as in the group loaders.
            MData = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype,alias,name,(select m.name from master1 as m where m.code=master1.parentgrp) as UnderGroup,Parentgrp  from master1 where mastertype=3 " & MasterCodeCondition(3, "") & " order by name asc ", 1)

            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                ' Four slots are blanked because this layout puts Under Group at index 3 instead
                ' of 2.
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(2) = ""
                Arr_Itm(3) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                Arr_Itm(1) = MData.Fields("alias").Value

                ' A Parentgrp of 0 means the group has no parent and shows Y, while any other
                ' value shows N. The direction is the reverse of the b1 test in
                ' LoadItemGroupMaster, where 0 shows N.
                If MData.Fields("Parentgrp").Value = 0 Then
                    Arr_Itm(2) = "Y"
                Else
                    Arr_Itm(2) = "N"
                End If

                ' Under Group is filled whenever the subquery found a name, independently of the
                ' Primary decision. A nonzero Parentgrp that matches no code therefore shows N
                ' with a blank group.
                If IsDBNull(MData.Fields("UnderGroup").Value) = False Then
                    Arr_Itm(3) = MData.Fields("UnderGroup").Value
                Else
                    Arr_Itm(3) = ""
                End If

                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub

    ''' <summary>
    ''' Loads mastertype 8 rows as name, alias and print name, copied straight from the columns
    ''' without any decision per row.
    ''' </summary>
    Sub LoadUnitMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Unit"


            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Print Name", 400, HorizontalAlignment.Left)
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String

            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            ItemCondstr = MasterCodeCondition(8, "")
            Call ExecuteStoreProcedure("UnitList", MastList)
            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            ' The three text fields from this query go directly into slots 0 to 2 in the same
            ' order as the columns.
            MData = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype,name,alias,printname  from master1 where mastertype=8 " & MasterCodeCondition(8, "") & " order by name ", 1)
            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(2) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                Arr_Itm(1) = MData.Fields("alias").Value
                Arr_Itm(2) = MData.Fields("printname").Value
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                ' The Tag uses the same code;mastertype; form, so code 7 gives "7;8;".
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub
    ''' <summary>
    ''' Loads mastertype 9 rows with only a name and an alias.
    ''' </summary>
    Sub LoadBillSundryMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Bill Sundry"


            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 300, HorizontalAlignment.Left)
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String

            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            ItemCondstr = MasterCodeCondition(9, "")
            Call ExecuteStoreProcedure("BSList", MastList)
            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            MData = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype,name,alias  from master1 where mastertype=9 " & MasterCodeCondition(9, "") & " order by name ", 1)
            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                ' Only slots 0 and 1 are reset here because this layout shows only two columns.
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                Arr_Itm(1) = MData.Fields("alias").Value
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                ' The Tag keeps the code;mastertype; form that the other loaders use, so code 15
                ' gives "15;9;".
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub
    ''' <summary>
    ''' Loads mastertype 13 rows with a name and a Local or Inter-State column derived from v6.
    ''' </summary>
    Sub LoadSaleTypeMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            '*************** Header Portion 
            LableHading.Text = "List Of Sale Type"


            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ReportLableMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            '****** Set Master List 
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Inter-State/Local", 300, HorizontalAlignment.Left)
            Call SetMasterListColumn(MastList)

            Dim ItemCondstr As String

            Dim Arr_Itm(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            ItemCondstr = MasterCodeCondition(13, "")
            Call ExecuteStoreProcedure("STList", MastList)
            Dim MData As ADODB.Recordset
            MData = New ADODB.Recordset

            ' v6 is selected only to decide the second column and is never shown itself.
            MData = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype,name,v6  from master1 where mastertype=13 " & MasterCodeCondition(13, "") & " order by name ", 1)
            Dim Lst As ListViewItem
            curDisplayItem = 1
            MastList.BeginUpdate()

            Do While MData.EOF = False


                PrgressBar.Value = (curDisplayItem / MData.RecordCount) * 100
                PrgressBar.Visible = True
                curDisplayItem = curDisplayItem + 1
                Arr_Itm(0) = ""
                Arr_Itm(1) = ""
                Arr_Itm(0) = MData.Fields("name").Value
                ' Only a region (v6) of 0 shows Local. Every other value shows Inter-State.
                If MData.Fields("v6").Value = 0 Then
                    Arr_Itm(1) = "Local"
                Else
                    Arr_Itm(1) = "Inter-State"

                End If
                ' As in the other loaders, AddTotals receives the row after both slots are set.
                Call AddTotals(MastList, Arr_Itm, 0, 1, 1, 1, 0)
                Lst = New ListViewItem(Arr_Itm)
                Lst.Tag = MData.Fields("code").Value & ";" & MData.Fields("Mastertype").Value & ";"
                MastList.Items.Add(Lst)
                MData.MoveNext()

            Loop
            MData.Close()
        End If

        ' The footer comes from AddTotalsFooter after EndUpdate, exactly as in every other loader
        ' in this class.
        MastList.EndUpdate()
        Throw_Total_Footer = AddTotalsFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

    End Sub
End Class
