' Builds an ageing list of payable bill references for one account in a ListView, placing each
' bill's pending amount under a day-range column set by the configured slabs. The caller passes
' the list, labels, progress bar, filter values and a footer-total array by reference. The method
' rewrites the columns and header text, runs one query against masteropening, then walks the
' recordset row by row. Each row fills six fixed cells and at most one slab cell, and adds its
' amounts to the Throw_Total_Footer slots, which use the same numbering as the columns. The shared
' AppGlobals flags link this method to the rest of the report window: reportAbort is checked on
' each row to stop the loop, and ReportReload decides whether a refresh call rebuilds the list or
' returns at once.
Partial Public Class OutStandRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account name, 1 the ageing-basis flag, 2 and 3
    ''' the inclusive from and to dates for bills, and 4 the as-on date that ages are measured to.
    ''' </summary>
    Public Sub LoadOnEnterAgeingPayable(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim totalrows As Long
        ' When the refresh box is ticked and ReportReload is already True, the method only sets
        ' the flags and hides the progress bar, leaving the list as it is. Otherwise it sets
        ' ReportReload to True through the ByRef parameter, so a later call with the box ticked
        ' takes this short path instead of reloading.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Ageing (Payable)"
        ' Both items and columns are cleared because the slab columns added below depend on
        ' NoOfSlab, which can differ from the last load.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call DisplayReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Holds one row's cell texts by column index: 0 to 5 for the fixed columns, 6 onward for
        ' the slab columns. The same array is reused for every row.
        Dim FldArrayitem(15) As String
        Dim newitem As ListViewItem
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amt.", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt", 120, HorizontalAlignment.Right)

        Dim Slab, DaysDiff As Object
        ' Start and end values are stored as flat pairs: index 2k is the start and 2k+1 the end of
        ' slab k+1. Only the first 2×NoOfSlab entries are read in the loop.
        Dim Slabval(10) As Object
        Slabval(0) = AppGlobals.StartSlab1
        Slabval(1) = AppGlobals.EndSlab1
        Slabval(2) = AppGlobals.StartSlab2
        Slabval(3) = AppGlobals.EndSlab2
        Slabval(4) = AppGlobals.StartSlab3
        Slabval(5) = AppGlobals.EndSlab3
        Slabval(6) = AppGlobals.StartSlab4
        Slabval(7) = AppGlobals.EndSlab4
        Slabval(8) = AppGlobals.StartSlab5
        Slabval(9) = AppGlobals.EndSlab5
        ' Each configured slab gets a "(start-end) Days" column, followed by one "(>= lastEnd+1)
        ' Days" column for everything older. Because + binds tighter than &, the addition happens
        ' before concatenation. With NoOfSlab 1, StartSlab1 0 and EndSlab1 30, the headers are
        ' "(0-30) Days" and "(>= 31) Days". A NoOfSlab outside 1 to 5 adds no ageing columns.
        If AppGlobals.NoOfSlab = 1 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 2 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 3 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 4 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 5 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab5 & "-" & AppGlobals.EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If

        ' Details view is needed for the added columns and their headers to be shown.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call AddtoWindowReportHistory("OnEnterAgeingPayable", MastList)
        Lbl_Header2.Text = "AccountName : " & ReportFilters(0)
        ' A company with the CompFixeddate date type shows dates through convrtforshortdate; all
        ' others use a dd-MM-yyyy pattern. The same choice is repeated for the as-on label and for
        ' each row's dates.
        If AppGlobals.Comp_CompanyDateType = CompFixeddate Then
            Lbl_Header3.Text = "From : " & convrtforshortdate(CDate(ReportFilters(2))) & " To : " & convrtforshortdate(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        If AppGlobals.Comp_CompanyDateType = CompFixeddate Then
            Lbl_Header5.Text = "Report as on : " & convrtforshortdate(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' Each selected row carries its own name and series looked up by vchcode. It also carries
        ' a pending figure, which is the negated sum of amount over every masteropening row with
        ' the same refno, mastercode and refcode, so entries against one reference add up to its
        ' outstanding balance.
        Dim ReportSQLCommand As String = "select mastercode,vchcode,vchtype,refno,dated,duedate,creditamount,(select name from master1 as m where m.code=masteropening.vchcode) as name,(select seriescode from tran1 where vchcode=masteropening.vchcode) as seri"
        ReportSQLCommand = ReportSQLCommand & ",(select sum(m.amount*-1) from masteropening as m where m.refno=masteropening.refno and m.mastercode=masteropening.mastercode and m.refcode=masteropening.refcode) as pending"
        ' Only credit entries with one of the listed methods are selected, for the single account
        ' code returned by MasterData.MasterName2Code for the account name in ReportFilters(0).
        ReportSQLCommand = ReportSQLCommand & " from masteropening where creditamount>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
        ' Both date bounds are inclusive, so bills dated exactly on the from or to date are
        ' listed.
        ReportSQLCommand = ReportSQLCommand & " and dated >= " & FormatDateForSql(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateForSql(CDate(ReportFilters(3)), 0, False) & ""
        Dim MastRecordSet1 As New ADODB.Recordset
        MastRecordSet1 = QueryExecutor.RunSqlQueryReturn(ReportSQLCommand, 1)
        ' The counter starts at 1 and is increased after each progress update, so row k of N sets
        ' the bar to k/N×100. With 4 rows the bar shows 25, 50, 75 and 100.
        totalrows = 1
        Dim TmpInteger1 As Object = 0
        Do While MastRecordSet1.EOF = False
            ' On abort, the recordset is closed and the method returns at once. Rows already added
            ' stay in the list, and the end-of-load flag and progress bar steps below are skipped.
            If AppGlobals.reportAbort = True Then MastRecordSet1.Close() : Exit Sub
            PrgressBar.Value = CInt((totalrows / MastRecordSet1.RecordCount * 100))
            totalrows = totalrows + 1
            ' Each cell is reset to a single space before the row is filled. Slab cells that this
            ' row does not hit therefore show blank instead of the previous row's amount.
            FldArrayitem(0) = " "
            FldArrayitem(1) = " "
            FldArrayitem(2) = " "
            FldArrayitem(3) = " "
            FldArrayitem(4) = " "
            FldArrayitem(5) = " "
            FldArrayitem(6) = " "
            FldArrayitem(7) = " "
            FldArrayitem(8) = " "
            FldArrayitem(9) = " "
            FldArrayitem(10) = " "
            FldArrayitem(11) = " "
            FldArrayitem(12) = " "
            FldArrayitem(13) = " "
            FldArrayitem(0) = MastRecordSet1.Fields("refno").Value
            ' A vchtype of 0 is shown as "Opn". Any other type is turned into its short name by
            ' MasterData.Vchtype2ShortName.
            If MastRecordSet1.Fields("vchtype").Value = 0 Then
                FldArrayitem(1) = "Opn"
            Else
                FldArrayitem(1) = MasterData.Vchtype2ShortName(MastRecordSet1.Fields("vchtype").Value)
            End If

            If AppGlobals.Comp_CompanyDateType = CompFixeddate Then
                FldArrayitem(2) = convrtforshortdate(MastRecordSet1.Fields("dated").Value)
            Else
                FldArrayitem(2) = Format(MastRecordSet1.Fields("dated").Value, "dd-MM-yyyy")
            End If
            If AppGlobals.Comp_CompanyDateType = CompFixeddate Then
                FldArrayitem(3) = convrtforshortdate(MastRecordSet1.Fields("duedate").Value)
            Else
                FldArrayitem(3) = Format(MastRecordSet1.Fields("duedate").Value, "dd-MM-yyyy")
            End If
            FldArrayitem(4) = myFormat(MastRecordSet1.Fields("creditamount").Value, objCompSettings.CurrencyDecimalPlace)
            ' A blank footer slot is first set to 0 so that CDbl can parse it. Each running total
            ' is then stored as text rounded to 2 decimals, while the row cell itself uses the
            ' company's CurrencyDecimalPlace.
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            Throw_Total_Footer(4) = myFormat(CDbl(Throw_Total_Footer(4)) + CDbl(MastRecordSet1.Fields("creditamount").Value), 2)
            FldArrayitem(5) = myFormat(MastRecordSet1.Fields("pending").Value, objCompSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
            Throw_Total_Footer(5) = myFormat(CDbl(Throw_Total_Footer(5)) + CDbl(MastRecordSet1.Fields("pending").Value), 2)
            Dim DueDate As Date
            ' When ReportFilters(1) is "B", ageing runs from the bill date; otherwise it runs from
            ' the due date.
            If ReportFilters(1) = "B" Then
                ' Taking the date part removes the time of day.
                DueDate = CDate(MastRecordSet1.Fields("dated").Value).Date
            Else
                DueDate = CDate(MastRecordSet1.Fields("Duedate").Value).Date
            End If
            ' The result is the number of day boundaries from the chosen base date to the as-on
            ' date. A bill whose base date is 45 days before the as-on date gets 45. A base date
            ' after the as-on date gives a negative number, which matches no slab when the first
            ' slab starts at 0. Such a row is still listed, but with no slab cell filled.
            DaysDiff = DateDiff(DateInterval.Day, DueDate, CDate(ReportFilters(4)))
            ' Ranges are tested in slab order and the first match wins. Matching puts the pending
            ' amount in the slab's column (6 plus the slab index) and adds it to the same footer
            ' slot. Anything past the last slab's end goes to the overflow column right after the
            ' slab columns.
            If AppGlobals.NoOfSlab = 1 Then
                If DaysDiff >= Slabval(0) And DaysDiff <= Slabval(1) Then
                    FldArrayitem(6) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(1) + 1 Then
                    FldArrayitem(7) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 2 Then
                ' With slabs 0-30 and 31-60, a DaysDiff of 45 lands in column 7 and 75 lands in
                ' overflow column 8.
                If DaysDiff >= Slabval(0) And DaysDiff <= Slabval(1) Then
                    FldArrayitem(6) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(2) And DaysDiff <= Slabval(3) Then
                    FldArrayitem(7) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(3) + 1 Then
                    FldArrayitem(8) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 3 Then
                If DaysDiff >= Slabval(0) And DaysDiff <= Slabval(1) Then
                    FldArrayitem(6) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(2) And DaysDiff <= Slabval(3) Then
                    FldArrayitem(7) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(4) And DaysDiff <= Slabval(5) Then
                    FldArrayitem(8) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(5) + 1 Then
                    FldArrayitem(9) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 4 Then
                If DaysDiff >= Slabval(0) And DaysDiff <= Slabval(1) Then
                    FldArrayitem(6) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(2) And DaysDiff <= Slabval(3) Then
                    FldArrayitem(7) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(4) And DaysDiff <= Slabval(5) Then
                    FldArrayitem(8) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(6) And DaysDiff <= Slabval(7) Then
                    FldArrayitem(9) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(7) + 1 Then
                    FldArrayitem(10) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                End If
            ElseIf AppGlobals.NoOfSlab = 5 Then
                If DaysDiff >= Slabval(0) And DaysDiff <= Slabval(1) Then
                    FldArrayitem(6) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = myFormat(CDbl(Throw_Total_Footer(6)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(2) And DaysDiff <= Slabval(3) Then
                    FldArrayitem(7) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = myFormat(CDbl(Throw_Total_Footer(7)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(4) And DaysDiff <= Slabval(5) Then
                    FldArrayitem(8) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                    Throw_Total_Footer(8) = myFormat(CDbl(Throw_Total_Footer(8)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(6) And DaysDiff <= Slabval(7) Then
                    FldArrayitem(9) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                    Throw_Total_Footer(9) = myFormat(CDbl(Throw_Total_Footer(9)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(8) And DaysDiff <= Slabval(9) Then
                    FldArrayitem(10) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                    Throw_Total_Footer(10) = myFormat(CDbl(Throw_Total_Footer(10)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                ElseIf DaysDiff >= Slabval(9) + 1 Then
                    FldArrayitem(11) = myFormat(MastRecordSet1.Fields("Pending").Value, objCompSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                    Throw_Total_Footer(11) = myFormat(CDbl(Throw_Total_Footer(11)) + CDbl(MastRecordSet1.Fields("Pending").Value), 2)
                End If
            End If

            ' The cells become the row's subitems in column order.
            newitem = New ListViewItem(FldArrayitem)
            ' The Tag packs a semicolon-separated string: a fixed "BillReferenceDetails" marker,
            ' flag fields set to N, the account name from the query, and the bill's reference
            ' number.
            newitem.Tag = "BillReferenceDetails;N;" & MastRecordSet1.Fields("name").Value & ";" & MastRecordSet1.Fields("refno").Value & ";N;"
            MastList.Items.Add(newitem)
            MastRecordSet1.MoveNext()
        Loop
        ' The recordset is closed only after the last row has been read, since the loop reads it
        ' to the end.
        MastRecordSet1.Close()
        ' The same flags are set and the bar is hidden as in the early-return path. DoEvents lets
        ' the form repaint before control goes back to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
