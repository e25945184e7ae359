' Builds the "Daily Message List" report in a ListView from the dailymassage table. ReportFilters
' supplies the voucher type name (0), the series name (1) and the from and to dates (2 and 3). The
' method resets the grid columns, writes the filters into the header labels and builds a SQL
' string from them. It then runs the query through QueryExecutor and adds one ListView row per
' record while advancing the progress bar. Both the normal path and the early skip path finish at
' ReportEnd, which sets AppGlobals.tmpentercnt and AppGlobals.reportAbort to True and hides the
' progress bar.
Imports ADODB
Imports System.Data.SQLite
Imports System.Drawing.Printing

Partial Public Class MixReport


    Public Sub loadDailyMessageList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If
        ReportReload = True
        LableHading.Text = "Daily Message List"
        ' Columns are removed as well as items, because they are added again below on every build.
        With MastList
            .Items.Clear()
            .Columns.Clear()
            .Refresh()
        End With
        assignfooter2label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        With MastList
            .Columns.Add("Date", 150, HorizontalAlignment.Left)
            .Columns.Add("Valid Up Date", 150, HorizontalAlignment.Left)
            .Columns.Add("Valid Days", 100, HorizontalAlignment.Right)
            .Columns.Add("Vch Type", 150, HorizontalAlignment.Left)

            .Columns.Add("Series", 150, HorizontalAlignment.Left)
            .Columns.Add("Message 1", 300, HorizontalAlignment.Left)
            .Columns.Add("Message 2", 300, HorizontalAlignment.Left)
            .View = View.Details
            .GridLines = True
            .FullRowSelect = True
        End With

        assignfooter2label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Under CompanyTypeDatabase the raw filter values pass through as2. Otherwise they are
        ' converted with CDate and shown as day-month-year, and the same choice is made again for
        ' each row.
        If AppGlobals.Comp_CompanyDateType = CompanyTypeDatabase Then
            Lbl_Header5.Text = "Date From : " & as2(ReportFilters(2)) & " To : " & as2(ReportFilters(3))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        Lbl_Header4.Text = "Voucher Type : " & ReportFilters(0) & " ;Series : " & ReportFilters(1)
        ' Eight slots (0 to 7) feed seven columns, and slot 7 is never filled.
        Dim rowdata(7) As String


        setGridColumnWidthAll("DailyMessageList", MastList)

        Dim rowdataitem As ListViewItem
        ' Both date bounds are inclusive. The series column comes from a subquery that matches the
        ' record's vchseries against master1.code, so it is NULL when no master row matches.
        Dim querystring As String = "select date,validupdate,vchtype,(select name from master1 where code = dailymassage.vchseries) as series,msg1,msg2,validdays from dailymassage   " & _
            " where date >= " & formatDateForSqlite(CDate(ReportFilters(2)), 0, False) & " and  date <= " & formatDateForSqlite(CDate(ReportFilters(3)), 0, False) & " "
        ' With "--All Series--" the query filters by voucher type number only, for example "Sales"
        ' adds vchtype=9. A type name not listed here adds no filter, so every type in the date
        ' range is returned.
        If ReportFilters(1) = "--All Series--" Then
            If ReportFilters(0) = "Payment" Then
                querystring = querystring & " and vchtype=19 "
            ElseIf ReportFilters(0) = "Receipt" Then
                querystring = querystring & " and vchtype=14 "
            ElseIf ReportFilters(0) = "Contra" Then
                querystring = querystring & " and vchtype=15 "
            ElseIf ReportFilters(0) = "Journal" Then
                querystring = querystring & " and vchtype=16 "
            ElseIf ReportFilters(0) = "Credit Note" Then
                querystring = querystring & " and vchtype=18 "
            ElseIf ReportFilters(0) = "Debit Note" Then
                querystring = querystring & " and vchtype=17 "
            ElseIf ReportFilters(0) = "Sales" Then
                querystring = querystring & " and vchtype=9 "
            ElseIf ReportFilters(0) = "Purchase" Then
                querystring = querystring & " and vchtype=2 "
            ElseIf ReportFilters(0) = "Purchase Return" Then
                querystring = querystring & " and vchtype=10 "
            ElseIf ReportFilters(0) = "Sale Return" Then
                querystring = querystring & " and vchtype=3 "
            End If
        Else
            ' For a named series the query filters only on the series code. MasterSeriesName2Code
            ' resolves that code from the series name together with the same type number used
            ' above. A type name not listed here adds no series filter at all.
            If ReportFilters(0) = "Payment" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 19) & ""
            ElseIf ReportFilters(0) = "Receipt" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 14) & ""
            ElseIf ReportFilters(0) = "Contra" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 15) & ""
            ElseIf ReportFilters(0) = "Journal" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 16) & ""
            ElseIf ReportFilters(0) = "Credit Note" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 18) & ""
            ElseIf ReportFilters(0) = "Debit Note" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 17) & ""
            ElseIf ReportFilters(0) = "Sales" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 9) & ""
            ElseIf ReportFilters(0) = "Purchase" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 2) & ""
            ElseIf ReportFilters(0) = "Purchase Return" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 10) & ""
            ElseIf ReportFilters(0) = "Sale Return" Then
                querystring = querystring & " and vchseries = " & AppGlobals.MasterSeriesName2Code(ReportFilters(1), 3) & ""
            End If

        End If
        querystring = querystring & " order by date,vchtype "
        Dim rsMastList As New Recordset
        rsMastList = QueryExecutor.RunSqlQueryReturn(querystring, 1)
        ' Progress is computed before the counter is incremented, so it starts at the first
        ' record's share. With 4 records the bar reads 25, 50, 75 and then 100.
        i = 1

        With MastList
            While (rsMastList.EOF = False)
                ' If reportAbort is set while rows are loading, the loop stops and the rows added
                ' so far stay in the list.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (i / rsMastList.RecordCount) * 100
                i = i + 1

                ' The same array is reused for every row, so each slot is blanked first to stop
                ' values carrying over from the previous record.
                rowdata(0) = "" : rowdata(1) = "" : rowdata(2) = "" : rowdata(3) = "" : rowdata(4) = "" : rowdata(5) = "" : rowdata(6) = "" : rowdata(7) = ""
                If AppGlobals.Comp_CompanyDateType = CompanyTypeDatabase Then
                    rowdata(0) = as2(rsMastList.Fields("date").Value)
                Else
                    rowdata(0) = Format(rsMastList.Fields("date").Value, "dd-MM-yyyy")
                End If
                If AppGlobals.Comp_CompanyDateType = CompanyTypeDatabase Then
                    rowdata(1) = as2(rsMastList.Fields("validupdate").Value)
                Else
                    rowdata(1) = Format(rsMastList.Fields("validupdate").Value, "dd-MM-yyyy")
                End If


                rowdata(2) = rsMastList.Fields("validdays").Value
                ' A vchtype of 0 shows "All" in both the type and series columns. Otherwise the
                ' type's short name is shown, and a NULL series (no master1 match) is shown as
                ' "All Series".
                If rsMastList.Fields("vchtype").Value = 0 Then
                    rowdata(3) = "All"
                    rowdata(4) = "All"
                Else
                    rowdata(3) = AppGlobals.Vchtype2ShortName(rsMastList.Fields("vchtype").Value)
                    If IsDBNull(rsMastList.Fields("series").Value) = False Then
                        rowdata(4) = rsMastList.Fields("series").Value
                    Else
                        rowdata(4) = "All Series"
                    End If
                End If
                rowdata(5) = rsMastList.Fields("msg1").Value
                rowdata(6) = rsMastList.Fields("msg2").Value
                ' The first array element becomes the item text and the rest become subitems, in
                ' the same order as the columns added above.
                rowdataitem = New ListViewItem(rowdata)
                MastList.Items.Add(rowdataitem)
                rsMastList.MoveNext()
            End While
        End With
        ' The recordset is closed only on this path. The early jump at the top never creates one.
        rsMastList.Close()
' Both paths reach this point. Leaving reportAbort True here means the next load must reset it
' elsewhere before its loop will run.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
