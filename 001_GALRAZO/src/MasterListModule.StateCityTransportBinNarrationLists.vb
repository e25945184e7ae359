' Fills a shared ListView report grid with one kind of master1 record per loader: states, cities,
' countries, transports, bins, standard narrations or test certificates, each chosen by
' mastertype. Every loader follows the same steps: a guard on the refresh checkbox and reload
' flag, a reset of heading, columns and rows, print headers from FillCompanyDetailsInPrintHeaders,
' then a name-ordered query with GetAdditionalFilters appended. Each record is copied into a
' reused string array, passed to AddRowIntoGrid, and added as a ListViewItem tagged with code and
' mastertype. On both paths of the guard, footer totals then come from CalculateGridTotals and
' ReportState.tmpentercnt and reportAbort are set to True. The class-level ProgressCounter drives
' the progress bar in every loop.
Partial Public Class MasterListModule

    ''' <summary>
    ''' Loads the state list: a hidden code column, the name, and a two-digit state code read from
    ''' field v2.
    ''' </summary>
    Public Sub LoadState(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' With the refresh box ticked and a list already loaded (ReportReload True), the grid is
        ' left as it is and only the report flags and progress bar are reset. The first call, or
        ' any call with the box clear, takes the Else branch and rebuilds the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' ReportReload is ByRef, so the caller's flag becomes True here, and a later call with
            ' RefreshReport ticked then takes the skip branch above.
            ReportReload = True

            LableHading.Text = "List Of States"

            ' Columns are cleared as well as items because each loader defines its own column set;
            ' Refresh repaints the emptied grid before the slower work below.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            ' Throw_Total_Footer goes in here and is later replaced by the result of
            ' CalculateGridTotals.
            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Width 0 keeps the code in each row's first cell without showing it, so the visible
            ' data starts at column 1.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("State Code", 100, HorizontalAlignment.Right)

            ApplyGridSettings(MastList)
            ' Eleven slots (0 to 10) are reused for every row; only slots 0 to 4 are cleared per
            ' row, which covers every column this method fills.
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' DoEvents lets the cleared grid and new heading paint before the wait cursor is set
            ' and the query holds the UI thread.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim lvitem As ListViewItem
            Dim Condstr As String = GetAdditionalFilters(eMasterType.State, "")

            CreateFilterStr("StateList", MastList)

            Dim rsEmp As New ADODB.Recordset
            ' mastertype is compared with the integer value of eMasterType.State; the text from
            ' GetAdditionalFilters is inserted before ORDER BY, so rows arrive sorted by name.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,Mastertype,name,v2  from master1 where mastertype=" & CInt(eMasterType.State) & " " & GetAdditionalFilters(eMasterType.State, "") & "order by name ", 1)
            ' Counting from 1 lets the bar reach 100 on the last row: with 40 records, row 1 gives
            ' CInt(1/40*100) = CInt(2.5) = 2 under banker's rounding, row 20 gives 50 and row 40
            ' gives 100.
            ProgressCounter = 1
            ' BeginUpdate stops the ListView repainting for every added row; EndUpdate is called
            ' after the If block.
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                ' Clearing slots 0 to 4 on each pass keeps values from the previous row out of
                ' cells this row does not set.
                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value
                ' The "00" format pads to at least two digits: 7 becomes "07", 27 stays "27" and
                ' 123 stays "123".
                lvarray(2) = Format(rsEmp.Fields("v2").Value, "00")

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                ' Building the item from the array makes element 0 the item text and the rest its
                ' subitems, so the hidden Code column holds the code.
                lvitem = New ListViewItem(lvarray)
                ' The tag holds code and mastertype, each followed by a semicolon; code 42 with
                ' mastertype 7 gives "42;7;", identifying the record apart from the visible cells.
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                ' The loop ends once MoveNext passes the last record; an empty result skips the
                ' loop entirely and leaves only the column headers.
                rsEmp.MoveNext()
            Loop
        End If

        ' Runs after either branch of the guard.
        MastList.EndUpdate()

        ' Totals are worked out from whatever the grid now holds and written back through the
        ' ByRef array, so the caller gets footer values even on the skip path.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ' Both ReportState flags end True whichever branch ran.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Loads cities with only the hidden code and name columns; the row loop follows LoadState
    ''' without the state code field.
    ''' </summary>
    Public Sub LoadCity(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' The same guard as the other loaders: a ticked refresh box with a list already loaded
        ' skips the rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Marks the list as loaded for the guard on the next call.
            ReportReload = True

            LableHading.Text = "List Of Cities"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Two columns only: the hidden code and the visible name.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            Dim lvitem As ListViewItem
            ' The query below calls GetAdditionalFilters again for eMasterType.City and puts its
            ' text into the SQL.
            Dim Condstr As String = GetAdditionalFilters(eMasterType.City, "")

            CreateFilterStr("CityList", MastList)


            Dim rsEmp As New ADODB.Recordset
            ' Only code, name and mastertype are read; the filter text sits between the mastertype
            ' test and ORDER BY.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,name,Mastertype  from master1 where mastertype=" & CInt(eMasterType.City) & " " & GetAdditionalFilters(eMasterType.City, "") & " order by name ", 1)
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                ' RecordCount is the divisor, so the bar rises by about 100/RecordCount per row.
                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                ' For cities slots 2 to 4 stay empty, since only code and name are filled.
                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                ' Same code;mastertype; tag as every other loader, read from the current record
                ' before MoveNext.
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()
            Loop
        End If

        MastList.EndUpdate()
        ' Totals are recalculated from the rebuilt city rows, or from the rows left in place when
        ' the rebuild was skipped.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists countries, with heading, filter key and master type changed; columns, query fields and
    ''' tag follow LoadCity.
    ''' </summary>
    Public Sub LoadCounty(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is ticked and a list is already loaded, the rows already in the
        ' grid are kept.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Sets the caller's reload flag through ByRef.
            ReportReload = True

            LableHading.Text = "List Of Countries"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The hidden code column followed by the visible name column.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            Dim lvitem As ListViewItem
            ' The country filters are looked up by eMasterType.Country, as in the query below.
            Dim Condstr As String = GetAdditionalFilters(eMasterType.Country, "")

            CreateFilterStr("CountryList", MastList)


            Dim rsEmp As New ADODB.Recordset
            ' Only eMasterType.Country rows are read. The fields and row key match the city list.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,name,mastertype  from master1 where mastertype=" & CInt(eMasterType.Country) & " " & GetAdditionalFilters(eMasterType.Country, "") & "order by name ", 1)
            ' The counter restarts at 1 for each load, so a previous list's count does not carry
            ' over.
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                ' Rows come sorted by name, so the bar tracks progress through the alphabetical
                ' list.
                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                ' Only slots 0 and 1 are filled below; clearing the others keeps slots 2 to 4
                ' blank.
                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                ' The tag is built from the record's own code and mastertype, so it matches the
                ' row added to the grid.
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()
            Loop
        End If

        MastList.EndUpdate()
        ' The new totals array replaces the caller's Throw_Total_Footer.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists transports, with a third visible column taken from field t10 under the "GST. NO"
    ''' heading, right aligned.
    ''' </summary>
    Public Sub LoadTransport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' As in the other loaders, a ticked refresh box with a loaded list leaves the grid
        ' unchanged.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ReportReload = True

            LableHading.Text = "List Of Transport"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            ' Third column, filled from slot 2 in the loop.
            MastList.Columns.Add("GST. NO", 200, HorizontalAlignment.Right)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            Dim lvitem As ListViewItem
            Dim Condstr As String = GetAdditionalFilters(eMasterType.Transport, "")

            CreateFilterStr("TransportList", MastList)

            Dim rsEmp As New ADODB.Recordset
            ' Reads t10 beside code, mastertype and name, filtered to eMasterType.Transport and
            ' sorted by name.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,mastertype,name ,t10  from master1 where mastertype=" & CInt(eMasterType.Transport) & " " & GetAdditionalFilters(eMasterType.Transport, "") & " order by name ", 1)
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                ' The percentage reaches 100 only on the last record, because ProgressCounter
                ' starts at 1.
                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value
                ' t10 is stored unformatted, unlike the padded state code.
                lvarray(2) = rsEmp.Fields("t10").Value

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()
            Loop
        End If

        MastList.EndUpdate()
        ' Totals are taken from the grid after the transport rows are added.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists bins with name, alias, the name of the master linked through v1, and a maximum
    ''' quantity that depends on flag b1.
    ''' </summary>
    Public Sub LoadBin(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' The guard keeps the current grid when refresh is ticked and a list is loaded.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ReportReload = True

            LableHading.Text = "List Of Bin"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' One hidden code column and four visible columns, filled from slots 1 to 4.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under MC", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Max Qty.", 200, HorizontalAlignment.Right)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim lvitem As ListViewItem
            Dim Condstr As String = GetAdditionalFilters(eMasterType.Bin, "")
            CreateFilterStr("BinList", MastList)

            Dim rsEmp As New ADODB.Recordset
            ' The correlated subquery finds the master1 row whose code equals this bin's v1 and
            ' returns its name as mcname; with no match it yields NULL.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,mastertype,name,alias,b1,(select m1.name from master1 as m1 where m1.code=master1.v1) as mcname,v2  from master1 where mastertype=" & CInt(eMasterType.Bin) & " " & GetAdditionalFilters(eMasterType.Bin, "") & " order by name ", 1)
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                ' One step of the bar per bin record, out of RecordCount.
                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value
                lvarray(2) = rsEmp.Fields("alias").Value
                ' Convert.ToString turns a DBNull mcname into an empty string, so a bin with no
                ' matching master shows a blank "Under MC" cell.
                lvarray(3) = Convert.ToString(rsEmp.Fields("mcname").Value)
                ' Only when b1 equals -1, the value VB uses for True, is v2 shown as the maximum
                ' quantity; a bin with b1 = 0 and v2 = 500 shows 0.
                If rsEmp.Fields("b1").Value = -1 Then
                    lvarray(4) = rsEmp.Fields("v2").Value
                Else
                    ' The integer 0 is stored as the string "0" in the string array.
                    lvarray(4) = 0
                End If

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()

            Loop
        End If

        MastList.EndUpdate()
        ' The totals are calculated after all bin rows are in the grid.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists standard narrations: the name field fills the "Voucher Type" column, and t1, t2 and t3
    ''' fill the two "Long Narration" columns and "Short Narration" in that order.
    ''' </summary>
    Public Sub LoadStandardNarration(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' The guard behaves as in the other loaders.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ReportReload = True

            LableHading.Text = "List Of Standard Narration"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Four visible columns after the hidden code, matching slots 1 to 4.
            MastList.Columns.Add("Code", 0, HorizontalAlignment.Left)
            MastList.Columns.Add("Voucher Type", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Long Narration", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Long Narration ", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Short Narration ", 200, HorizontalAlignment.Left)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            Dim lvitem As ListViewItem
            Dim Condstr As String = GetAdditionalFilters(eMasterType.StandardNarration, "")

            CreateFilterStr("StdNarrList", MastList)


            Dim rsEmp As New ADODB.Recordset
            ' Rows are sorted by name, which is the value shown as Voucher Type.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  code,mastertype,name,t1,t2,t3  from master1 where mastertype=" & CInt(eMasterType.StandardNarration) & " " & GetAdditionalFilters(eMasterType.StandardNarration, "") & " order by name ", 1)
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                ' All five cleared slots are filled here, so this loader leaves no blank cells
                ' from the reset.
                lvarray(0) = rsEmp.Fields("code").Value
                lvarray(1) = rsEmp.Fields("name").Value
                lvarray(2) = rsEmp.Fields("t1").Value
                lvarray(3) = rsEmp.Fields("t2").Value
                lvarray(4) = rsEmp.Fields("t3").Value

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()
            Loop
        End If

        MastList.EndUpdate()
        ' The footer totals are recomputed from the narration rows.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
    End Sub

    ''' <summary>
    ''' Lists test certificates; there is no hidden Code column here, so the first column shows the
    ''' name and the code is kept only in the tag.
    ''' </summary>
    Public Sub LoadMasterTestCertificate(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' The guard keeps the existing certificate list when refresh is ticked and a list is
        ' loaded.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Sets the reload flag before the heading and grid are rebuilt.
            ReportReload = True
            LableHading.Text = "List Of Test Certificates"

            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            FillCompanyDetailsInPrintHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' Four visible columns 380 wide, mapped to slots 0 to 3.
            MastList.Columns.Add("Name", 380, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 380, HorizontalAlignment.Left)
            MastList.Columns.Add("Print Name", 380, HorizontalAlignment.Left)
            MastList.Columns.Add("Applied On", 380, HorizontalAlignment.Left)

            ApplyGridSettings(MastList)
            Dim lvarray(10) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            Dim lvitem As ListViewItem
            Dim Condstr As String = GetAdditionalFilters(eMasterType.MasterTestCertificate, "")

            CreateFilterStr("TestCertificateList", MastList)

            Dim rsEmp As New ADODB.Recordset
            ' Reads alias, printname and v1 with the code and mastertype, filtered to
            ' eMasterType.MasterTestCertificate.
            rsEmp = CGblConnection.RunSqlQueryReturn(" select  Code,mastertype,Name,alias,printname,v1  from master1 where mastertype = " & CInt(eMasterType.MasterTestCertificate) & " " & GetAdditionalFilters(eMasterType.MasterTestCertificate, "") & " order by name ", 1)
            ProgressCounter = 1
            MastList.BeginUpdate()
            Do While rsEmp.EOF = False

                PrgressBar.Value = CInt(ProgressCounter / rsEmp.RecordCount * 100)
                PrgressBar.Visible = True
                ProgressCounter = ProgressCounter + 1

                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""

                ' The name goes into slot 0, so it is the item text rather than a subitem.
                lvarray(0) = rsEmp.Fields("Name").Value
                lvarray(1) = rsEmp.Fields("alias").Value
                lvarray(2) = rsEmp.Fields("printname").Value
                ' v1 of 0 shows "Item Level"; any other value, such as 1 or 2, shows "Voucher
                ' Level".
                If rsEmp.Fields("v1").Value = 0 Then
                    lvarray(3) = "Item Level"
                Else
                    lvarray(3) = "Voucher Level"
                End If

                AddRowIntoGrid(MastList, lvarray, 0, 1, 1, 1, 0)


                lvitem = New ListViewItem(lvarray)
                ' The tag still begins with the code, so the row can be matched to its master1
                ' record even though no column shows it.
                lvitem.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("Mastertype").Value & ";"
                MastList.Items.Add(lvitem)
                rsEmp.MoveNext()

            Loop
        End If

        MastList.EndUpdate()
        ' Totals for the test certificate grid, stored back into the caller's footer array.
        Throw_Total_Footer = CalculateGridTotals(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True

    End Sub

End Class
