' Fills one shared ListView with read-only master lists for contacts, contact groups, currencies,
' currency conversion rates and schemes, one public loader per list, all following the same
' sequence. When the refresh checkbox is ticked and ReportReload is already True, a loader keeps
' the rows it has. Otherwise it clears the list, hands the header and footer labels to
' ExcelStructHead, adds its columns, applies its named hidden-column setting, runs one query
' through gconMain.RunSqlQueryReturn and turns each record into a row. Each row's Tag has the form
' "code;mastertype;" so a row can be traced back to its master record. Both paths then end the
' list update, rebuild the footer array with ListviewSummary, hide the progress bar and set
' ReportState.tmpentercnt and reportAbort to True.
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Partial Public Class MasterListModule

    ''' <summary>
    ''' Lists contact masters (mastertype 109) in six columns, with the parent group, trade and
    ''' department codes already resolved to names by the query.
    ''' </summary>
    Public Sub LoadContactMaster(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' Both conditions are needed to skip loading: ReportReload is True only after an earlier
        ' load. On this path the existing rows stay, and the code after End If still runs, so the
        ' footer summary is rebuilt over those rows.
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' ReportReload is ByRef, so setting it here tells the caller a load has happened; the
            ' next call with the refresh box ticked then takes the branch above.
            ReportReload = True
            LableHading.Text = "List Of Contact"
            ' Columns and items are both cleared because every loader shares this ListView, and
            ' columns left from another list would misalign the new rows.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' ExcelStructHead receives the header and footer labels and the footer array before
            ' any column or row exists.
            Call ExcelStructHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Organization ", 200, HorizontalAlignment.Left)

            MastList.Columns.Add("Trade Type ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Department ", 150, HorizontalAlignment.Left)
            ' UnHideListviewColumn comes before the list-specific HideListviewColumn call further
            ' down; new columns must be added before both calls to take part in them.
            UnHideListviewColumn(MastList)

            ' One array with 11 slots is reused for every row, although only six columns are
            ' shown, so each slot in use is blanked at the top of the loop.
            Dim MasterList(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim listApp As ListViewItem
            Dim CompanyFilter As String
            ' The text GetCompanyOnMaster returns is pasted straight after "mastertype=109 " in
            ' the WHERE clause, so it has to be empty or start with a connector such as AND; the
            ' query calls it again inline instead of reading CompanyFilter.
            CompanyFilter = GetCompanyOnMaster(109, "")
            Dim SSQL1 As String

            Call HideListviewColumn("ContactList", MastList)
            Dim rsEntryList As ADODB.Recordset
            rsEntryList = New ADODB.Recordset
            ' The three subqueries look up parentgrp, v13 and v14 as codes in master1 itself and
            ' return that row's name. A code with no match gives NULL, which the loop shows as an
            ' empty cell. t22 fills the Organization column as stored.
            SSQL1 = " select  code,Mastertype,name,alias,(select m1.name from master1 as m1 where m1.code = master1.parentgrp) as parentgrp,t22,(select m2.name from master1 as m2 where m2.code = master1.v13) as trade,(select m3.name from master1 as m3 where m3.code = master1.v14) as dept" & _
                              " from master1 where mastertype=109 " & GetCompanyOnMaster(109, "") & " order by name "
            rsEntryList = gconMain.RunSqlQueryReturn(SSQL1)
            Dim i As Integer
            i = 1
            ' BeginUpdate stops repainting while rows are added; the matching EndUpdate sits after
            ' End If.
            MastList.BeginUpdate()
            Do While Not rsEntryList.EOF
                ' Percent done from a 1-based counter. With 8 records the first row gives 1/8*100
                ' = 12.5, which rounds to 12 when stored in the Integer Value, and the last gives
                ' 8/8*100 = 100.
                PrgressBar.Value = i / rsEntryList.RecordCount * 100
                PrgressBar.Visible = True
                i = i + 1

                ' Clearing the slots stops a NULL field from showing the value the previous record
                ' left in the reused array.
                MasterList(0) = ""
                MasterList(1) = ""
                MasterList(2) = ""
                MasterList(3) = ""
                MasterList(4) = ""
                MasterList(5) = ""

                MasterList(6) = ""


                ' Each field is copied only when it is not DBNull, so a missing value leaves the
                ' cell empty.
                If IsDBNull(rsEntryList.Fields("name").Value) = False Then
                    MasterList(0) = rsEntryList.Fields("name").Value
                End If
                If IsDBNull(rsEntryList.Fields("alias").Value) = False Then
                    MasterList(1) = rsEntryList.Fields("alias").Value
                End If

                If IsDBNull(rsEntryList.Fields("parentgrp").Value) = False Then
                    MasterList(2) = rsEntryList.Fields("parentgrp").Value
                End If

                If IsDBNull(rsEntryList.Fields("t22").Value) = False Then
                    MasterList(3) = rsEntryList.Fields("t22").Value
                End If

                If IsDBNull(rsEntryList.Fields("trade").Value) = False Then
                    MasterList(4) = rsEntryList.Fields("trade").Value
                End If
                If IsDBNull(rsEntryList.Fields("dept").Value) = False Then
                    MasterList(5) = rsEntryList.Fields("dept").Value
                End If

                ' TotalListView gets the filled array before the item is built; every loader here
                ' passes the same numeric arguments.
                Call TotalListView(MastList, MasterList, 0, 1, 1, 1, 0)
                listApp = New ListViewItem(MasterList)
                ' For example, code 25 with Mastertype 109 gives the Tag "25;109;".
                listApp.Tag = rsEntryList.Fields("code").Value & ";" & rsEntryList.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listApp)
                rsEntryList.MoveNext()
            Loop
        End If
        ' EndUpdate runs on both branches, after the rows are added or after the skip path.
        MastList.EndUpdate()

        ' ListviewSummary works on the rows now in the list and its result replaces the caller's
        ' footer array.
        Throw_Total_Footer = ListviewSummary(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ' Both flags end True whichever branch ran.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub
    ''' <summary>
    ''' Lists contact groups (mastertype 110) as name, a Y/N primary flag and the name of the group
    ''' each one sits under.
    ''' </summary>
    Public Sub LoadContactGroupMaster(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ReportReload = True
            LableHading.Text = "List Of Contact Groups"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ExcelStructHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Primary", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under Group", 400, HorizontalAlignment.Left)
            UnHideListviewColumn(MastList)
            Dim MasterList(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim listApp As ListViewItem
            Dim CompanyFilter As String
            ' Same company filter rule as for contacts, here for mastertype 110; the query again
            ' calls GetCompanyOnMaster inline.
            CompanyFilter = GetCompanyOnMaster(110, "")

            Dim SSQL1 As String
            Call HideListviewColumn("ContactGrpList", MastList)
            Dim rsEntryList As ADODB.Recordset
            rsEntryList = New ADODB.Recordset
            ' Parentgrp is read twice: resolved to a name as UnderGroup, and as the raw code for
            ' the Primary test below.
            SSQL1 = " select   code,Mastertype,name,(select m.name from master1 as m where m.code=master1.parentgrp) as UnderGroup,Parentgrp " & _
                    " from master1 where mastertype= " & 110 & " " & GetCompanyOnMaster(110, "") & " order by name asc "

            rsEntryList = gconMain.RunSqlQueryReturn(SSQL1)
            Dim i As Integer
            i = 1
            MastList.BeginUpdate()
            Do While Not rsEntryList.EOF
                PrgressBar.Value = i / rsEntryList.RecordCount * 100
                PrgressBar.Visible = True
                i = i + 1

                MasterList(0) = ""
                MasterList(1) = ""
                MasterList(2) = ""

                ' Unlike the contact loader, name is assigned here without a DBNull check.
                MasterList(0) = rsEntryList.Fields("name").Value
                ' A Parentgrp of 0 marks a top-level group and shows "Y"; any other code shows
                ' "N". For a top-level group UnderGroup is NULL unless a master1 row with code 0
                ' exists, so that cell stays empty.
                If rsEntryList.Fields("Parentgrp").Value = 0 Then
                    MasterList(1) = "Y"
                Else
                    MasterList(1) = "N"
                End If
                If IsDBNull(rsEntryList.Fields("UnderGroup").Value) = False Then
                    MasterList(2) = rsEntryList.Fields("UnderGroup").Value
                Else
                    MasterList(2) = ""
                End If


                Call TotalListView(MastList, MasterList, 0, 1, 1, 1, 0)
                listApp = New ListViewItem(MasterList)


                listApp.Tag = rsEntryList.Fields("code").Value & ";" & rsEntryList.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listApp)
                rsEntryList.MoveNext()
            Loop
        End If
        MastList.EndUpdate()


        Throw_Total_Footer = ListviewSummary(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub
    ''' <summary>
    ''' Lists currency masters (mastertype 7), mapping name, printname and t1 to symbol, string and
    ''' sub-string, and v1 to a conversion mode.
    ''' </summary>
    Public Sub LoadCurrency(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ReportReload = True
            LableHading.Text = "List Of Currency"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ExcelStructHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Currency Symbol", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Currency String", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Currency Sub String", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Currency Conv. Mode ", 200, HorizontalAlignment.Left)
            UnHideListviewColumn(MastList)
            Dim MasterList(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim listApp As ListViewItem
            Dim CompanyFilter As String
            CompanyFilter = GetCompanyOnMaster(7, "")
            Dim SSQL1 As String
            Call HideListviewColumn("CurrencyList", MastList)
            Dim rsEntryList As ADODB.Recordset
            rsEntryList = New ADODB.Recordset
            ' No lookups are needed, since every displayed value is a column of master1; the
            ' company filter follows the same rule as in the other loaders.
            SSQL1 = "select  code,Mastertype,name,printname,v1,t1 from master1 where mastertype=7 " & GetCompanyOnMaster(7, "") & " order by name"

            rsEntryList = gconMain.RunSqlQueryReturn(SSQL1)
            Dim i As Integer
            i = 1
            MastList.BeginUpdate()
            Do While Not rsEntryList.EOF
                PrgressBar.Value = i / rsEntryList.RecordCount * 100
                PrgressBar.Visible = True
                i = i + 1

                MasterList(0) = ""
                MasterList(1) = ""
                MasterList(2) = ""
                MasterList(3) = ""
                MasterList(4) = ""

                ' These three fields are copied without DBNull checks.
                MasterList(0) = rsEntryList.Fields("name").Value
                MasterList(1) = rsEntryList.Fields("printname").Value
                MasterList(2) = rsEntryList.Fields("t1").Value

                ' Only a v1 of 0 gives "BPA"; every other value gives "APB".
                If rsEntryList.Fields("v1").Value = 0 Then
                    MasterList(3) = "BPA"
                Else
                    MasterList(3) = "APB"
                End If

                Call TotalListView(MastList, MasterList, 0, 1, 1, 1, 0)
                listApp = New ListViewItem(MasterList)
                ' LoadCurrencyCoversion writes this same Tag form for its rows, with mastertype 7,
                ' so both lists point at the currency master.
                listApp.Tag = rsEntryList.Fields("code").Value & ";" & rsEntryList.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listApp)
                rsEntryList.MoveNext()
            Loop
        End If
        MastList.EndUpdate()


        Throw_Total_Footer = ListviewSummary(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub
    ''' <summary>
    ''' Lists currency rate history from currencyconver rather than master1, with no company filter,
    ''' and prints each day only on the first of that day's rows.
    ''' </summary>
    Public Sub LoadCurrencyCoversion(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ReportReload = True
            LableHading.Text = "List Of Contact Coversion"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Call ExcelStructHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Currency Name", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Standard Rate", 230, HorizontalAlignment.Right)
            MastList.Columns.Add("Selling Rate ", 230, HorizontalAlignment.Right)
            MastList.Columns.Add("Buying Rate ", 230, HorizontalAlignment.Right)
            UnHideListviewColumn(MastList)
            Dim MasterList(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim listApp As ListViewItem
            Dim SSQL1 As String
            Dim prevdate As String
            Call HideListviewColumn("CurrencyCoversionList", MastList)
            Dim rsEntryList As ADODB.Recordset
            rsEntryList = New ADODB.Recordset
            ' Ordering by date and then srno keeps rows of the same day together, which the date
            ' grouping in the loop depends on.
            SSQL1 = " select srno,date,mastercode,(select name from master1 where code=currencyconver.mastercode) as currname,stdrate,sellrate,buyrate from currencyconver order by date,srno "


            rsEntryList = gconMain.RunSqlQueryReturn(SSQL1)
            Dim i As Integer
            i = 1
            ' This starting value can never equal a dd-MM-yyyy string, so the first record always
            ' shows its date.
            prevdate = "mmmmm"
            i = 1
            MastList.BeginUpdate()
            Do While Not rsEntryList.EOF
                PrgressBar.Value = i / rsEntryList.RecordCount * 100
                PrgressBar.Visible = True
                i = i + 1

                MasterList(0) = ""
                MasterList(1) = ""
                MasterList(2) = ""
                MasterList(3) = ""
                MasterList(4) = ""

                ' Dates are compared after formatting to day, month and year, so two rows from the
                ' same day group together even when their time parts differ.
                If prevdate <> Format(rsEntryList.Fields("date").Value, "dd-MM-yyyy") Then
                    ' First row of a day: the date is shown together with the currency and its
                    ' three rates.
                    MasterList(0) = Format(rsEntryList.Fields("date").Value, "dd-MM-yyyy")
                    MasterList(1) = rsEntryList.Fields("currname").Value
                    ' Rates use the decimal places from the multi-currency settings in gcompdec;
                    ' with 2 places, 82.5 shows as "82.50".
                    MasterList(2) = FormatNumber(rsEntryList.Fields("stdrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                    MasterList(3) = FormatNumber(rsEntryList.Fields("sellrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                    MasterList(4) = FormatNumber(rsEntryList.Fields("buyrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                Else
                    ' Later rows of the same day leave the Date cell blank and differ from the
                    ' branch above only in column 0.
                    MasterList(0) = ""
                    MasterList(1) = rsEntryList.Fields("currname").Value
                    MasterList(2) = FormatNumber(rsEntryList.Fields("stdrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                    MasterList(3) = FormatNumber(rsEntryList.Fields("sellrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                    MasterList(4) = FormatNumber(rsEntryList.Fields("buyrate").Value, CInt(gcompdec.udtAccountMultiCurConfigDet.CurrecyDecimal))
                End If


                ' prevdate is updated only after the row is built, so the comparison above always
                ' sees the previous record's day.
                prevdate = Format(rsEntryList.Fields("date").Value, "dd-MM-yyyy")
                Call TotalListView(MastList, MasterList, 0, 1, 1, 1, 0)
                listApp = New ListViewItem(MasterList)
                ' The Tag holds the currency's code with a fixed mastertype of 7, not the
                ' conversion row's srno.
                listApp.Tag = rsEntryList.Fields("mastercode").Value & ";" & 7 & ";"
                MastList.Items.Add(listApp)
                rsEntryList.MoveNext()
            Loop
        End If
        MastList.EndUpdate()


        Throw_Total_Footer = ListviewSummary(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub
    ''' <summary>
    ''' Lists schemes (mastertype 32) with their type and validity period, where the period comes
    ''' from mastermiscinfo.
    ''' </summary>
    Public Sub LoadSchemeDetailMaster(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ReportReload = True
            LableHading.Text = "List Of Scheme Detail"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            Call ExcelStructHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Scheme Type", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Period", 400, HorizontalAlignment.Left)
            UnHideListviewColumn(MastList)
            Dim MasterList(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim listApp As ListViewItem
            Dim CompanyFilter As String
            CompanyFilter = GetCompanyOnMaster(32, "")
            Dim SSQL As String

            Call HideListviewColumn("SchemeList", MastList)
            Dim rsEntryList As ADODB.Recordset
            rsEntryList = New ADODB.Recordset
            ' Start and end dates come from the mastermiscinfo row with the same code. The query
            ' has no ORDER BY, so rows appear in whatever order the database returns them.
            SSQL = " select  code,Mastertype,name,alias,v1,(select date2 from mastermiscinfo as m where m.code=master1.code) as edate11" & _
                    ",(select date1 from mastermiscinfo as m where m.code=master1.code) as sdate from master1 where mastertype=32 " & GetCompanyOnMaster(32, "") & ""

            rsEntryList = gconMain.RunSqlQueryReturn(SSQL)
            Dim i As Integer
            i = 1
            MastList.BeginUpdate()
            Do While Not rsEntryList.EOF
                PrgressBar.Value = i / rsEntryList.RecordCount * 100
                PrgressBar.Visible = True
                i = i + 1

                MasterList(0) = ""
                MasterList(1) = ""
                MasterList(2) = ""
                MasterList(3) = ""

                MasterList(0) = rsEntryList.Fields("name").Value
                ' name and alias are copied without DBNull checks.
                MasterList(1) = rsEntryList.Fields("alias").Value

                ' Only v1 values 0, 1 and 2 have labels; any other value leaves the Scheme Type
                ' cell empty from the blanking above.
                If rsEntryList.Fields("v1").Value = 0 Then
                    MasterList(2) = "Single Voucher Based"
                ElseIf rsEntryList.Fields("v1").Value = 1 Then
                    MasterList(2) = "Target Based"
                ElseIf rsEntryList.Fields("v1").Value = 2 Then
                    MasterList(2) = "Both"
                End If
                ' The period reads as start and end, each in day-month-four-digit-year form,
                ' joined by " To ".
                MasterList(3) = Format(rsEntryList.Fields("sdate").Value, "dd-MM-yyyy") & " To " & Format(rsEntryList.Fields("edate11").Value, "dd-MM-yyyy")

                Call TotalListView(MastList, MasterList, 0, 1, 1, 1, 0)
                listApp = New ListViewItem(MasterList)


                ' Same "code;mastertype;" Tag form as the other master lists, here with mastertype
                ' 32.
                listApp.Tag = rsEntryList.Fields("code").Value & ";" & rsEntryList.Fields("Mastertype").Value & ";"
                MastList.Items.Add(listApp)
                rsEntryList.MoveNext()
            Loop
        End If
        MastList.EndUpdate()


        ' The footer is rebuilt over the scheme rows, or over the kept rows when loading was
        ' skipped.
        Throw_Total_Footer = ListviewSummary(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub
End Class
