' Fills one shared report ListView with one of six master lists: purchase types, tax categories,
' account categories, item categories, salesmen or TDS/TCS entries. Each list is read from the
' master1 table, filtered by its own mastertype number. Every method runs the same sequence:
' decide whether a reload is needed, reset the list and its columns, refresh the header and footer
' labels through ReportFromToDate, run a query ordered by name, then add one row per record while
' advancing the progress bar. Each row's Tag holds the record's code and mastertype separated by
' semicolons, so a selected row leads back to its master record. After a load the footer totals
' are rebuilt from the list, and the AppGlobals flags tmpentercnt and reportAbort are set to True.
Imports System.Data.SQLite
Imports System.Management
Partial Public Class MasterListModule

    ''' <summary>
    ''' Lists purchase types (mastertype 14) with their name and a Local or Inter-State label. The
    ''' list, labels and footer array are all changed in place. ReportReload comes back True once a
    ''' load has run, and the other five methods treat it the same way.
    ''' </summary>
    Public Sub LoadPurchaseTypeMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and a load has already happened, no query runs: the
        ' flags are set and the progress bar is hidden. The tail after End If still runs, so the
        ' footer is rebuilt from the rows already in the list. In every other case the list is
        ' rebuilt from the database.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ' Set before any record is read, so the next call with the refresh box checked takes the
        ' skip branch even if this load finds no records.
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of Purchase Type"

        ' Both columns and items are cleared because every list method installs its own column set
        ' into the same ListView.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ' Runs before the columns are added and gets the footer array ByRef, so the totals
        ' computed later start from whatever it leaves in that array.
        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Inter-State/Local", 300, HorizontalAlignment.Left)

        ResizeListViewColumns(MastList)
        ' Fld_value has eleven slots (0 to 10) and is reused for every row. It is larger than any
        ' column set these methods add, and all eleven slots are handed to the ListViewItem.
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' DoEvents lets the cleared list and the new heading repaint before the query holds the UI
        ' thread. The wait cursor covers the same stretch.
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        tmpCode = Code_dbThermalnk_SQL(14, "")

        ' Called only after the columns exist. Each list method passes its own key string, here
        ' PTList.
        SaveListView_ColumnsOrder("PTList", MastList)

        RSet = New ADODB.Recordset
        ' The text from Code_dbThermalnk_SQL is spliced between the mastertype condition and order
        ' by. It therefore has to be empty or a valid continuation of the where clause for the
        ' statement to parse.
        tmpQuery = " select   code,Mastertype,name,v6  from master1 where mastertype=14 " & Code_dbThermalnk_SQL(14, "") & " order by name "

        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records

        seqno = 1
        ' seqno is declared outside these methods and restarts at 1 for every load. BeginUpdate
        ' holds off repainting until EndUpdate after the loop.
        MastList.BeginUpdate()

        Do Until RSet.EOF
            ' Progress is the 1-based row number divided by the record count. With 4 records the
            ' bar reads 25, 50, 75 and then 100. With no records the loop body never runs, so the
            ' division is never reached.
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            ' The same array carries over from the previous record, so its slots are blanked
            ' before each row is filled.
            Fld_value(0) = ""
            Fld_value(1) = ""

            Fld_value(0) = RSet.Fields("name").Value
            ' A region (v6) of zero means Local. Any other value is shown as Inter-State.
            If RSet.Fields("v6").Value = 0 Then
                Fld_value(1) = "Local"
            Else
                Fld_value(1) = "Inter-State"
            End If

            ' Called before the ListViewItem is built, so any change it makes to Fld_value ends up
            ' in this row.
            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)

            lvItem = New ListViewItem(Fld_value)
            ' For code 57 and mastertype 14 the Tag is "57;14;", including the trailing semicolon.
            ' All six lists use this format.
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        ' EndUpdate and everything after it run on both the skip path and the load path.
        MastList.EndUpdate()
        ' The footer array is replaced by the returned array, which is computed from whatever rows
        ' the list holds at this point.
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ' Both flags are left True whichever branch ran.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
End Sub

    ''' <summary>
    ''' Lists tax categories (mastertype 25) with three rates taken from v2, v3 and v4. Each rate is
    ''' shown to two decimals through GSTRound and also summed into footer slots 1 to 3.
    ''' </summary>
    Public Sub LoadTaxCategory(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of Tax Category"

        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
        ' The headings depend on the company tax type. Any value other than VAT gives IGST, CGST
        ' and SGST; VAT gives Export/Import and Local. The row filling below is the same in both
        ' layouts: v2, v3 and v4 always go to slots 1, 2 and 3.
        If AppGlobals.Comp_GSTType <> "VAT" Then
            MastList.Columns.Add("IGST", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("SGST", 200, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Export/Import", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Local", 200, HorizontalAlignment.Right)

        End If

        ResizeListViewColumns(MastList)
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        tmpCode = Code_dbThermalnk_SQL(25, "")

        ' TCList is this list's own key, distinct from the keys of the other five lists.
        SaveListView_ColumnsOrder("TCList", MastList)

        RSet = New ADODB.Recordset

        tmpQuery = " select   code,Mastertype,name,v2,v3,v4 from master1 where mastertype=25 " & Code_dbThermalnk_SQL(25, "") & " order by name "

        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records
        seqno = 1
        MastList.BeginUpdate()

        Do Until RSet.EOF
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            ' All four slots used by this list are blanked, so a short record cannot inherit rates
            ' from the previous row.
            Fld_value(0) = ""
            Fld_value(1) = ""
            Fld_value(2) = ""
            Fld_value(3) = ""

            Fld_value(0) = RSet.Fields("name").Value

            ' The cell shows the GSTRound text, while the footer adds the raw field through CDbl.
            ' A footer total can therefore differ in its last digits from a sum of the displayed
            ' cells.
            Fld_value(1) = GSTRound(RSet.Fields("v2").Value, 2)
            ' Footer slots are strings. Val turns an empty slot into 0, so v2 values 18 and then
            ' 12 take slot 1 from empty to "18" to "30".
            Throw_Total_Footer(1) = Val(Throw_Total_Footer(1)) + CDbl(RSet.Fields("v2").Value)


            Fld_value(2) = GSTRound(RSet.Fields("v3").Value, 2)
            Throw_Total_Footer(2) = Val(Throw_Total_Footer(2)) + CDbl(RSet.Fields("v3").Value)

            Fld_value(3) = GSTRound(RSet.Fields("v4").Value, 2)
            Throw_Total_Footer(3) = Val(Throw_Total_Footer(3)) + CDbl(RSet.Fields("v4").Value)


            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)

            lvItem = New ListViewItem(Fld_value)
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        MastList.EndUpdate()
        ' The running sums built in the loop go into this call, and the array it returns replaces
        ' them.
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists account category groups (mastertype 101) with their parent group's name and a category
    ''' label derived from v1.
    ''' </summary>
    Public Sub LoadAccCatMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of Account Category"

        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Group Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Under Group", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Select Category", 200, HorizontalAlignment.Left)

        ResizeListViewColumns(MastList)
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        tmpCode = Code_dbThermalnk_SQL(101, "")

        ' ACList is the key for this list's column order.
        SaveListView_ColumnsOrder("ACList", MastList)

        RSet = New ADODB.Recordset

        ' Rows are ordered by name. The subquery turns the parent code into that group's name.
        tmpQuery = "  select   code,Mastertype,name,v1,parentgrp,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as pgname  from master1 where mastertype=101 " & Code_dbThermalnk_SQL(101, "") & " order by name "
        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records

        seqno = 1
        MastList.BeginUpdate()

        Do Until RSet.EOF
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            ' Slot 1 is cleared on every row, so a group without a parent does not show the
            ' previous row's parent name.
            Fld_value(0) = ""
            Fld_value(1) = ""
            Fld_value(2) = ""

            Fld_value(0) = RSet.Fields("name").Value
            ' pgname is null when parentgrp matches no code in master1. The check keeps DBNull
            ' from being assigned to a String slot, which would throw an InvalidCastException, and
            ' leaves Under Group blank instead.
            If Not IsDBNull(RSet.Fields("pgname").Value) Then
                Fld_value(1) = RSet.Fields("pgname").Value
            End If
            ' A v1 of 0 gives Category1 and a v1 of 1 gives Category2. Every other value, for
            ' example 2 or -1, falls through to Both. All three labels keep their leading space.
            If RSet.Fields("v1").Value = 0 Then
                Fld_value(2) = " Category1"
            ElseIf RSet.Fields("v1").Value = 1 Then
                Fld_value(2) = " Category2"
            Else
                Fld_value(2) = " Both"
            End If

            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)
            lvItem = New ListViewItem(Fld_value)
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists item categories (mastertype 121) with the name of each one's parent group. The query
    ''' has the same shape as the account category one, but only the name and the parent name are
    ''' displayed.
    ''' </summary>
    Public Sub LoadItemCatMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                            ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                            ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                            ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of Item Category"


        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Under Group", 200, HorizontalAlignment.Left)

        ResizeListViewColumns(MastList)
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        tmpCode = Code_dbThermalnk_SQL(121, "")

        ' ICList is the key for this list's column order.
        SaveListView_ColumnsOrder("ICList", MastList)
        RSet = New ADODB.Recordset

        ' The & operator turns 121 into text, so the where clause reads exactly as it would with a
        ' literal.
        tmpQuery = " select   code,Mastertype,name,v1,parentgrp,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as pgname  from master1 where mastertype=" & 121 & " " & Code_dbThermalnk_SQL(121, "") & " order by name "

        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records

        seqno = 1
        MastList.BeginUpdate()

        Do Until RSet.EOF
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            Fld_value(0) = ""
            Fld_value(1) = ""
            Fld_value(2) = ""

            Fld_value(0) = RSet.Fields("name").Value
            ' As in the account list, a missing parent leaves Under Group empty rather than
            ' failing the row.
            If Not IsDBNull(RSet.Fields("pgname").Value) Then
                Fld_value(1) = RSet.Fields("pgname").Value
            End If

            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)

            lvItem = New ListViewItem(Fld_value)
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub
    ''' <summary>
    ''' Lists salesmen (mastertype 19) by name, alias and print name. None of these columns adds to
    ''' the footer array inside the loop.
    ''' </summary>
    Public Sub LoadSalesMan(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                            ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                            ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                            ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of Salemans"


        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Print Name", 200, HorizontalAlignment.Left)

        ResizeListViewColumns(MastList)
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        tmpCode = Code_dbThermalnk_SQL(19, "")

        ' SalesmanList is the key for this list's column order.
        SaveListView_ColumnsOrder("SalesmanList", MastList)

        RSet = New ADODB.Recordset
        tmpQuery = " select   code,Mastertype,name,alias,printname  from master1 where mastertype=19 " & Code_dbThermalnk_SQL(19, "") & " order by name "
        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records

        seqno = 1
        MastList.BeginUpdate()

        Do Until RSet.EOF
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            Fld_value(0) = ""
            Fld_value(1) = ""
            Fld_value(2) = ""

            ' The three text fields map directly to the three columns in the order they were
            ' added.
            Fld_value(0) = RSet.Fields("name").Value
            Fld_value(1) = RSet.Fields("alias").Value
            Fld_value(2) = RSet.Fields("printname").Value
            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)

            lvItem = New ListViewItem(Fld_value)
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub
    ''' <summary>
    ''' Lists TDS/TCS entries (mastertype 201) with the record code, the name and the section code
    ''' held in t1.
    ''' </summary>
    Public Sub LoadTDSTCS(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                      ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                      ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                      ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                      ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        Dim tmpQuery As String, RSet As ADODB.Recordset
        Dim lvItem As ListViewItem
        ReportReload = True
        Dim tmpCode As String, Fld_value() As String
        LableHading.Text = "List Of TDS/TCS"

        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ReportFromToDate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The Code column is added with width 0, so the first cell holds the code without showing
        ' it at that width. Name and Section Code follow it.
        MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
        MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Section Code", 240, HorizontalAlignment.Center)

        ResizeListViewColumns(MastList)
        ReDim Fld_value(10)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        tmpCode = Code_dbThermalnk_SQL(201, "")


        ' TDSCategoryList is the key for this list's column order.
        SaveListView_ColumnsOrder("TDSCategoryList", MastList)
        RSet = New ADODB.Recordset
        tmpQuery = " select   code,Mastertype,name,t1 from master1 where mastertype=" & 201 & " " & Code_dbThermalnk_SQL(201, "") & " order by name "

        RSet = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
        'Fetch Records

        seqno = 1
        MastList.BeginUpdate()

        Do Until RSet.EOF
            PrgressBar.Value = seqno / RSet.RecordCount * 100
            PrgressBar.Visible = True
            seqno = seqno + 1

            ' Slots 3 and 4 are blanked as well, although only slots 0 to 2 are filled for this
            ' list.
            Fld_value(0) = ""
            Fld_value(1) = ""
            Fld_value(2) = ""
            Fld_value(3) = ""
            Fld_value(4) = ""

            ' Here slot 0 takes the code, while the other lists put the name first. The code is
            ' also kept in the Tag, as for every row.
            Fld_value(0) = RSet.Fields("code").Value
            Fld_value(1) = RSet.Fields("name").Value
            Fld_value(2) = RSet.Fields("t1").Value

            CreateListView_SL_No(MastList, Fld_value, 0, 1, 1, 1, 0)

            lvItem = New ListViewItem(Fld_value)
            lvItem.Tag = RSet.Fields("code").Value & ";" & RSet.Fields("Mastertype").Value & ";"
            MastList.Items.Add(lvItem)
            RSet.MoveNext()
        Loop
        End If
        MastList.EndUpdate()
        ' As in the other lists, the footer is rebuilt from the list contents after the skip path
        ' or the load path.
        Throw_Total_Footer = Total_Column_Report_Footer(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub

End Class
