' Builds read-only master lists in a report ListView: worker masters, worker groups, machine
' masters, and discount and markup structures, each selected from master1 by a fixed master type.
' Every loader shares one shape: if the refresh box is ticked and a load has already been flagged
' through the ByRef ReportReload, it only resets progress and state; otherwise it clears the list,
' redraws custom headers, adds columns, queries, and appends one row per record. Both paths then
' fall into a common tail that ends the list update, recomputes footer totals and sets both
' ReportState flags. The two structure loaders run a second query per structure against
' disstructure and turn its numeric codes into display labels.
Imports ADODB
Partial Public Class MasterListModule

    ''' <summary>
    ''' Fills the list with master type 210 records, showing name, alias and the parent group's
    ''' name; each row's Tag carries "code;mastertype;" for later lookup by the caller.
    ''' </summary>
    Public Sub LoadWorkerMaster(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A second call while RefreshReport is ticked finds ReportReload already True from the
        ' previous load and skips rebuilding; with the box unticked, every call reloads. And
        ' evaluates both operands, which here only read properties.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before loading so the next call made with the refresh box ticked takes the skip
            ' branch above.
            ReportReload = True
            LableHading.Text = "List Of Worker Master"
            ' Columns and items are both cleared because the same ListView is reused by every
            ' loader, and each one adds its own column set.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' Header and footer labels are redrawn before the columns are added, and they receive
            ' the footer array that CalculateTotalFooter refills at the end.
            Call ShowReportCustomHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            Call AutoSizeColum(MastList)


            ' One array of 11 slots is reused for every row; only the slots this report fills are
            ' reset per row, so the rest keep their default.
            Dim subitem(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Lets the cleared, re-headed list repaint before the query blocks the UI thread.
            Application.DoEvents()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim Condstring As String
            Dim listitem As ListViewItem
            Condstring = GetOtherDetailCondition(210, "")
            Call GetReportFilters("WorkMastList", MastList)

            Dim MRecordSet As New ADODB.Recordset


            ' The correlated subquery turns parentgrp into the parent record's name; it yields
            ' NULL when no master1 row matches, which the loop maps to an empty cell.
            ' GetOtherDetailCondition's text is spliced between the type test and ORDER BY, so it
            ' must be empty or start with a connective for the SQL to parse.
            MRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(" select code,Mastertype,name,alias,(select m1.name from master1 as m1 where m1.code = master1.parentgrp) as parentgrp from master1 " & _
                                                "where mastertype=" & 210 & " " & GetOtherDetailCondition(210, "") & " order by name ", 1)
            ' tmp_i counts records for the progress bar; it starts at 1 so the last record reads
            ' 100 percent.
            tmp_i = 1
            ' BeginUpdate suspends repainting while rows are added; the matching EndUpdate sits in
            ' the shared tail after End If.
            MastList.BeginUpdate()
            ' An empty result set starts at EOF, so no rows are added and the progress bar stays
            ' hidden.
            Do Until MRecordSet.EOF = True
                ' Progress is the 1-based record index over RecordCount, rounded by CInt: with 3
                ' records the bar shows 33, 67 and then 100.
                PrgressBar.Value = CInt(tmp_i / MRecordSet.RecordCount * 100)
                PrgressBar.Visible = True
                tmp_i = tmp_i + 1
                ' Clearing the reused slots keeps one row's text from carrying into the next row's
                ' columns when a value is not assigned.
                subitem(0) = ""
                subitem(1) = ""
                subitem(2) = ""
                subitem(0) = MRecordSet.Fields("name").Value
                subitem(1) = MRecordSet.Fields("alias").Value
                ' Only the subquery column is tested for DBNull; assigning DBNull directly to a
                ' String element would throw.
                If Not IsDBNull(MRecordSet.Fields("parentgrp").Value) = True Then
                    subitem(2) = MRecordSet.Fields("parentgrp").Value
                Else
                    subitem(2) = ""
                End If
                Call AddItemsInListView(MastList, subitem, 0, 1, 1, 1, 0)

                listitem = New ListViewItem(subitem)
                ' Tag format is code then master type, each followed by a semicolon, e.g. code 15
                ' of type 210 gives "15;210;".
                listitem.Tag = MRecordSet.Fields("code").Value & ";" & MRecordSet.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listitem)
                ' Without MoveNext the cursor never reaches EOF and the loop never ends.
                MRecordSet.MoveNext()
            Loop
        End If
        ' Shared tail: it runs after both the skip branch and a full load, so footers, progress
        ' bar and ReportState flags end in the same state either way.
        MastList.EndUpdate()
        ' Footer totals are recomputed from whatever rows the list now holds, including when the
        ' load was skipped.
        Throw_Total_Footer = CalculateTotalFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ' Both flags end True after every call, whichever branch ran.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Same flow as LoadWorkerMaster with master type 209; only the heading, filter key and type
    ''' differ, and the row array is reset over seven slots rather than three.
    ''' </summary>
    Public Sub LoadWorkerGroup(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' Heading text is the only on-screen marker of which of the five lists is shown, since
            ' the columns match the worker master list.
            LableHading.Text = "List Of Worker Group"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ShowReportCustomHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)

            Call AutoSizeColum(MastList)

            Dim subitem(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim Condstring As String
            Dim listitem As ListViewItem
            Condstring = GetOtherDetailCondition(209, "")
            ' The filter key differs from the worker master's, so each list keeps its own filter
            ' setup.
            Call GetReportFilters("WorkMastGrpList", MastList)

            Dim MRecordSet As New ADODB.Recordset
            ' Same query as the worker master list apart from the master type; parentgrp again
            ' resolves to the parent's name or NULL.
            MRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(" select code,Mastertype,name,alias,(select m1.name from master1 as m1 where m1.code = master1.parentgrp) as parentgrp from master1 " & _
                                                 "where mastertype=" & 209 & " " & GetOtherDetailCondition(209, "") & " order by name ", 1)
            tmp_i = 1
            MastList.BeginUpdate()
            Do Until MRecordSet.EOF = True
                ' Same rounding as elsewhere: 4 groups show 25, 50, 75 and 100.
                PrgressBar.Value = CInt(tmp_i / MRecordSet.RecordCount * 100)
                PrgressBar.Visible = True
                tmp_i = tmp_i + 1
                ' Slots 3 to 6 are cleared although only 0 to 2 are filled, so the extra slots
                ' hold empty strings on every row.
                subitem(0) = ""
                subitem(1) = ""
                subitem(2) = ""
                subitem(3) = ""
                subitem(4) = ""
                subitem(5) = ""
                subitem(6) = ""
                subitem(0) = MRecordSet.Fields("name").Value
                subitem(1) = MRecordSet.Fields("alias").Value
                If Not IsDBNull(MRecordSet.Fields("parentgrp").Value) = True Then
                    subitem(2) = MRecordSet.Fields("parentgrp").Value
                Else
                    subitem(2) = ""
                End If

                Call AddItemsInListView(MastList, subitem, 0, 1, 1, 1, 0)

                listitem = New ListViewItem(subitem)
                ' Tag uses the same "code;mastertype;" layout as the worker master rows, so a
                ' handler can read either list the same way.
                listitem.Tag = MRecordSet.Fields("code").Value & ";" & MRecordSet.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listitem)
                MRecordSet.MoveNext()
            Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = CalculateTotalFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists master type 211 records; the third column shows the name of the master1 record whose
    ''' code is stored in the machine's v1 field.
    ''' </summary>
    Public Sub LoadMachineMaster(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Machine Master"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ShowReportCustomHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            ' The column header is "location", matching the alias given to the v1 lookup in the
            ' query below.
            MastList.Columns.Add("location", 150, HorizontalAlignment.Left)


            Call AutoSizeColum(MastList)

            Dim subitem(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim Condstring As String
            Dim listitem As ListViewItem
            Condstring = GetOtherDetailCondition(211, "")
            Call GetReportFilters("MachineMastList", MastList)

            Dim MRecordSet As New ADODB.Recordset
            ' The subquery joins on master1.v1 rather than parentgrp; NULL results when v1 matches
            ' no code, and the loop shows them as blank.
            MRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(" select code,Mastertype,name,alias,(select m1.name from master1 as m1 where m1.code = master1.v1) as location from master1 " & _
                                                 "where mastertype=" & 211 & " " & GetOtherDetailCondition(211, "") & " order by name ", 1)
            tmp_i = 1
            MastList.BeginUpdate()
            Do Until MRecordSet.EOF = True
                PrgressBar.Value = CInt(tmp_i / MRecordSet.RecordCount * 100)
                PrgressBar.Visible = True
                tmp_i = tmp_i + 1
                subitem(0) = ""
                subitem(1) = ""
                subitem(2) = ""
                subitem(3) = ""
                subitem(4) = ""
                subitem(5) = ""
                subitem(6) = ""
                subitem(0) = MRecordSet.Fields("name").Value
                subitem(1) = MRecordSet.Fields("alias").Value
                ' The DBNull test reads the "location" alias; renaming the alias in the SQL
                ' requires changing this field name too.
                If Not IsDBNull(MRecordSet.Fields("location").Value) = True Then
                    subitem(2) = MRecordSet.Fields("location").Value
                Else
                    subitem(2) = ""
                End If


                Call AddItemsInListView(MastList, subitem, 0, 1, 1, 1, 0)

                listitem = New ListViewItem(subitem)
                ' Rows keep the same tag layout as the other single-query lists.
                listitem.Tag = MRecordSet.Fields("code").Value & ";" & MRecordSet.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listitem)
                MRecordSet.MoveNext()
            Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = CalculateTotalFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub
    ''' <summary>
    ''' Lists each type 30 structure's lines from disstructure, one row per line, with structures in
    ''' name order and lines in srno order within each structure.
    ''' </summary>
    Public Sub LoadDiscStructure(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Discount Structure"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ShowReportCustomHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Width 0 hides the Code column while subitem(0) still carries mastercode for every
            ' row.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Structure Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Discount Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Nature of Disc", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Value Calculated", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Account Posting", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Affect Cost of Good", 150, HorizontalAlignment.Left)
            Call AutoSizeColum(MastList)
            Dim subitem(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim Condstring As String
            Dim listitem As ListViewItem
            Condstring = GetOtherDetailCondition(30, "")
            Call GetReportFilters("DisStructureList", MastList)
            Dim MRecordSet As New ADODB.Recordset

            ' This outer query returns only the structures; the columns shown come from the
            ' per-structure query inside the loop.
            MRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn("select code,Mastertype,name from master1 where mastertype=" & 30 & " " & GetOtherDetailCondition(30, "") & " order by name", 1)
            tmp_i = 1
            MastList.BeginUpdate()
            ' Progress advances per structure, not per line, so a structure with many lines holds
            ' the bar at one value until its lines are added.
            Do Until MRecordSet.EOF = True
                PrgressBar.Value = CInt(tmp_i / MRecordSet.RecordCount * 100)
                PrgressBar.Visible = True
                tmp_i = tmp_i + 1

                Dim MRecordSet01 As New ADODB.Recordset
                ' One query per structure, keyed by its code; a structure with no disstructure
                ' lines adds no rows. disname resolves mastercode back to the structure's own
                ' name, and accname resolves accheadpost to an account name.
                MRecordSet01 = AppGlobals.QueryExecutor.RunSqlQueryReturn("select mastercode ,discaption,naturedisc,valuecalon,accpost,(select name from master1 where code= disstructure.accheadpost) as accname,(select name from master1 where code= disstructure.mastercode) as disname,affectcostgoods from disstructure where mastercode=" & MRecordSet.Fields("code").Value & " order by srno", 1)

                Do Until MRecordSet01.EOF = True

                    ' Slots 3 and 4 are reset per row because a naturedisc outside 0 to 4, or a
                    ' valuecalon outside 0 to 3, leaves them unassigned; those cells then show
                    ' empty instead of the previous line's text.
                    subitem(0) = ""
                    subitem(1) = ""
                    subitem(2) = ""
                    subitem(3) = ""
                    subitem(4) = ""

                    subitem(0) = MRecordSet01.Fields("mastercode").Value
                    subitem(1) = MRecordSet01.Fields("disname").Value
                    subitem(2) = MRecordSet01.Fields("discaption").Value

                    ' naturedisc picks the label: 0 Percentage, 1 Absolute Amt, 2 Per Main Qty, 3
                    ' Per Alt Qty, 4 Per Sub Qty. Only the percentage case fills the basis column.
                    If MRecordSet01.Fields("naturedisc").Value = 0 Then
                        subitem(3) = "Percentage"
                        ' For percentage lines, valuecalon picks the base shown: 0 Item Price, 1
                        ' Item MRP, 2 Item List Price, 3 Item Amount; e.g. naturedisc 0 with
                        ' valuecalon 2 shows "Percentage" and "Item List Price".
                        If MRecordSet01.Fields("valuecalon").Value = 0 Then
                            subitem(4) = "Item Price"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 1 Then
                            subitem(4) = "Item MRP"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 2 Then
                            subitem(4) = "Item List Price"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 3 Then
                            subitem(4) = "Item Amount"
                        End If
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 1 Then
                        subitem(3) = "Absolute Amt"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 2 Then
                        subitem(3) = "Per Main Qty"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 3 Then
                        subitem(3) = "Per Alt Qty"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 4 Then
                        subitem(3) = "Per Sub Qty"
                        subitem(4) = ""
                    End If
                    ' Any nonzero accpost shows Y; only exactly 0 shows N.
                    If MRecordSet01.Fields("accpost").Value = 0 Then
                        subitem(5) = "N"
                    Else
                        subitem(5) = "Y"
                    End If
                    ' accname is NULL when accheadpost matches no master1 code, so the account
                    ' cell is left empty.
                    If Not IsDBNull(MRecordSet01.Fields("accname").Value) = True Then
                        subitem(6) = MRecordSet01.Fields("accname").Value
                    Else
                        subitem(6) = ""
                    End If
                    ' Same flag rule as accpost: zero is N, any other value is Y. Slots 5 to 7 are
                    ' assigned on every row, so they need no reset above.
                    If MRecordSet01.Fields("affectcostgoods").Value = 0 Then
                        subitem(7) = "N"
                    Else
                        subitem(7) = "Y"
                    End If
                    Call AddItemsInListView(MastList, subitem, 0, 1, 1, 1, 0)
                    listitem = New ListViewItem(subitem)
                    ' The tag pairs the line's mastercode with the outer structure's mastertype,
                    ' giving "code;30;" for every row of this list.
                    listitem.Tag = MRecordSet01.Fields("mastercode").Value & ";" & MRecordSet.Fields("mastertype").Value & ";"
                    MastList.Items.Add(listitem)
                    MRecordSet01.MoveNext()
                Loop
                ' Advancing the outer cursor only after the inner loop reaches EOF keeps each
                ' structure's lines grouped together under it.
                MRecordSet.MoveNext()
            Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = CalculateTotalFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub
    ''' <summary>
    ''' Same layout and per-structure line query as LoadDiscStructure, but over type 31 structures;
    ''' row tags carry only the code.
    ''' </summary>
    Public Sub LoadMarkStructure(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Markup Structure"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ShowReportCustomHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The hidden Code column and the column set match the discount list, so the same
            ' headers appear for markup lines.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Structure Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Discount Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Nature of Disc", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Value Calculated", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Account Posting", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Affect Cost of Good", 150, HorizontalAlignment.Left)
            Call AutoSizeColum(MastList)
            Dim subitem(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim Condstring As String
            Dim listitem As ListViewItem
            Condstring = GetOtherDetailCondition(31, "")
            Call GetReportFilters("MarkupStructureList", MastList)
            Dim MRecordSet As New ADODB.Recordset

            ' Only the master type and filter key differ from the discount structure load; the
            ' lines still come from disstructure.
            MRecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn("select code,Mastertype,name from master1 where mastertype=" & 31 & " " & GetOtherDetailCondition(31, "") & " order by name", 1)
            tmp_i = 1
            MastList.BeginUpdate()
            Do Until MRecordSet.EOF = True
                PrgressBar.Value = CInt(tmp_i / MRecordSet.RecordCount * 100)
                PrgressBar.Visible = True
                tmp_i = tmp_i + 1
                Dim MRecordSet01 As New ADODB.Recordset
                ' Lines are read from the same disstructure table as the discount list, keyed by
                ' this structure's code and ordered by srno.
                MRecordSet01 = AppGlobals.QueryExecutor.RunSqlQueryReturn("select mastercode ,discaption,naturedisc,valuecalon,accpost,(select name from master1 where code= disstructure.accheadpost) as accname,(select name from master1 where code= disstructure.mastercode) as disname,affectcostgoods from disstructure where mastercode=" & MRecordSet.Fields("code").Value & " order by srno", 1)
                Do Until MRecordSet01.EOF = True
                    subitem(0) = ""
                    subitem(1) = ""
                    subitem(2) = ""
                    subitem(3) = ""
                    subitem(4) = ""
                    subitem(0) = MRecordSet01.Fields("mastercode").Value
                    subitem(1) = MRecordSet01.Fields("disname").Value
                    subitem(2) = MRecordSet01.Fields("discaption").Value
                    ' The same code-to-label mapping as the discount list; values outside the
                    ' listed codes leave the cleared empty cells.
                    If MRecordSet01.Fields("naturedisc").Value = 0 Then
                        subitem(3) = "Percentage"
                        If MRecordSet01.Fields("valuecalon").Value = 0 Then
                            subitem(4) = "Item Price"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 1 Then
                            subitem(4) = "Item MRP"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 2 Then
                            subitem(4) = "Item List Price"
                        ElseIf MRecordSet01.Fields("valuecalon").Value = 3 Then
                            subitem(4) = "Item Amount"
                        End If
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 1 Then
                        subitem(3) = "Absolute Amt"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 2 Then
                        subitem(3) = "Per Main Qty"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 3 Then
                        subitem(3) = "Per Alt Qty"
                        subitem(4) = ""
                    ElseIf MRecordSet01.Fields("naturedisc").Value = 4 Then
                        subitem(3) = "Per Sub Qty"
                        subitem(4) = ""
                    End If
                    ' Nonzero accpost and affectcostgoods both read as Y, zero as N.
                    If MRecordSet01.Fields("accpost").Value = 0 Then
                        subitem(5) = "N"
                    Else
                        subitem(5) = "Y"
                    End If
                    If Not IsDBNull(MRecordSet01.Fields("accname").Value) = True Then
                        subitem(6) = MRecordSet01.Fields("accname").Value
                    Else
                        subitem(6) = ""
                    End If
                    If MRecordSet01.Fields("affectcostgoods").Value = 0 Then
                        subitem(7) = "N"
                    Else
                        subitem(7) = "Y"
                    End If
                    Call AddItemsInListView(MastList, subitem, 0, 1, 1, 1, 0)
                    listitem = New ListViewItem(subitem)
                    ' Unlike the discount list, the tag holds only "code;" with no master type, so
                    ' code reading these tags cannot expect a second field here.
                    listitem.Tag = MRecordSet01.Fields("mastercode").Value & ";"
                    MastList.Items.Add(listitem)
                    MRecordSet01.MoveNext()
                Loop
                ' Moves to the next structure after all of this one's lines are listed; the shared
                ' tail then finishes the update.
                MRecordSet.MoveNext()
            Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = CalculateTotalFooter(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

End Class
