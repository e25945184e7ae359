' Builds an ageing report of a single account's payable bill references into a ListView, one row
' per reference that still has an unpaid amount. It reads the report filters and the shared slab
' settings, builds the headers and columns, runs one query over masteropening, and then walks the
' recordset row by row. Each row's amount is placed in the slab column that matches its age in
' days, and running totals go into Throw_Total_Footer. The report and abort flags in AppGlobals,
' together with the ByRef ReportReload, control whether a call rebuilds the list or returns at
' once.
Imports System.Math
Imports Microsoft.Win32
Partial Public Class OutStandRepModule

    Sub AgeingPayableOne(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList _
                         , ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                         , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows read so far, including skipped ones, so the progress bar moves even over
        ' rows that produce no list entry.
        Dim ReportProgressCount As Long

        ' When refresh is ticked and the report has already been loaded, the list is left as it is
        ' and no query runs. The call only sets the closing flags and hides the progress bar,
        ' exactly as the normal end of the method does.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.ReportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so setting it here tells the caller a load has happened. The
        ' guard above then blocks the next refresh-ticked call.
        ReportReload = True

        LableHading.Text = "Ageing (Payable)"

        ' Items and columns are both cleared because the column set depends on NoOfSlab, which can
        ' differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        'Array to Hold Sub Total
        ReportCommonModule(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim ISql As String
        Dim BranchFilter As String = ""
        ' Rows are filtered by branch only when a branch is chosen. The voucher must belong to a
        ' series in the chosen list, and ONE and GROUP differ only in the flag passed to
        ' QuoteEnc_In. Any other ReportBranchGroup value leaves BranchFilter empty, so no branch
        ' filter applies.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                BranchFilter = BranchFilter + " and vchcode in (select vchcode from tran1 where seriescode in (" & QuoteEnc_In(AppGlobals.ReportBranchName, False) & " )) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                BranchFilter = BranchFilter + " and vchcode in (select vchcode from tran1 where seriescode in (" & QuoteEnc_In(AppGlobals.ReportBranchName, True) & " )) "
            End If
        End If


        ' Row buffer with one slot per column: six fixed columns at indexes 0 to 5, then up to
        ' five slab columns plus one overflow column at indexes 6 to 11.
        Dim Item(15) As String
        Dim vI As ListViewItem
        ' Holds the age in days of the current row, measured from its reference date to the as-on
        ' date.
        Dim DateDiff As Object
        ' Slab bounds in pairs: Slab(2k) is the first day of slab k+1 and Slab(2k+1) is its last
        ' day. For example, Slab(2) and Slab(3) bound slab 2.
        Dim Slab(10) As Object
        Dim refdate As Date
        Slab(0) = AppGlobals.StartSlab1
        Slab(1) = AppGlobals.EndSlab1
        Slab(2) = AppGlobals.StartSlab2
        Slab(3) = AppGlobals.EndSlab2
        Slab(4) = AppGlobals.StartSlab3
        Slab(5) = AppGlobals.EndSlab3
        Slab(6) = AppGlobals.StartSlab4
        Slab(7) = AppGlobals.EndSlab4
        Slab(8) = AppGlobals.StartSlab5
        Slab(9) = AppGlobals.EndSlab5
        MastList.Columns.Add("Ref. No.", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amt.", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt", 120, HorizontalAlignment.Right)
        ' Each branch adds one column per configured slab and then a final column for everything
        ' past the last slab's end. With three slabs of 0-30, 31-60 and 61-90, the headers read
        ' "(0-30) Days", "(31-60) Days", "(61-90) Days" and "(>= 91) Days". Any NoOfSlab outside 1
        ' to 5 adds no ageing columns.
        If AppGlobals.NoOfSlab = 1 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & (AppGlobals.EndSlab1 + 1) & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 2 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & (AppGlobals.EndSlab2 + 1) & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 3 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & (AppGlobals.EndSlab3 + 1) & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 4 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & (AppGlobals.EndSlab4 + 1) & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 5 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab5 & "-" & AppGlobals.EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & (AppGlobals.EndSlab5 + 1) & ") Days", 100, HorizontalAlignment.Right)

        End If

        ' ReportFilters is read by position: 2 is the account name, 3 is the ageing mode, 4 and 5
        ' are the from and to dates, and 6 is the as-on date.
        Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(2)
        ' Dates shown to the user go through DateChanger when the company uses AccountingDateType;
        ' otherwise they are shown as dd-MM-yyyy. The same choice is repeated below for each row's
        ' dates.
        If AppGlobals.Comp_CompanyDateType = AccountingDateType Then
            Lbl_Header3.Text = "From : " & DateChanger(ReportFilters.Item(4)) & " To : " & DateChanger(ReportFilters.Item(5))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If
        If AppGlobals.Comp_CompanyDateType = AccountingDateType Then
            Lbl_Header5.Text = "Report as on : " & DateChanger(ReportFilters.Item(6))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If

        AddCenterColumns(MastList)

        ' Details view with gridlines and full-row selection is needed for the column layout built
        ' above to show as a table.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        'Initialize MasterOpening Recordset
        ISql = "select mastercode,vchcode,vchtype,refno,dated,duedate,creditamount,(select name from master1 as m where m.code=masteropening.vchcode) as name,(select seriescode from tran1 where vchcode=masteropening.vchcode) as seri"
        ' Pending is the negated sum of every masteropening amount that shares this row's refno,
        ' mastercode and refcode. It is therefore the amount still open against the reference
        ' after all adjustments to it.
        ISql = ISql & ",(select sum(m.amount*-1) from masteropening as m where m.refno=masteropening.refno and m.mastercode=masteropening.mastercode and m.refcode=masteropening.refcode) as pending"
        ISql = ISql & " from masteropening where creditamount>0 and method in('new ref.','Adj. Ref.','Append Ref.','Advance') and mastercode=" & cSVR.MasterName2Code(ReportFilters.Item(2), 2, 0) & " " & BranchFilter _
            & "  and dated >= " & GetSQLDate(CDate(ReportFilters.Item(4)), 0, False) & " and dated <= " & GetSQLDate(CDate(ReportFilters.Item(5)), 0, False) & ""
        ' Mode "D" also drops references whose due date is after the as-on date. Every other mode
        ' keeps all rows in the date range.
        If ReportFilters.Item(3) = "D" Then
            ISql = ISql & " and duedate <= " & GetSQLDate(CDate(ReportFilters.Item(6)), 0, False) & "  "
        Else
            ISql = ISql & " "
        End If

        ' Repainting is paused while rows are added; the matching EndUpdate comes after the loop.
        ' Because an abort leaves by Exit Do, EndUpdate still runs in that case.
        MastList.BeginUpdate()

        Dim coaRs As New ADODB.Recordset

        ' The query runs through cExec.RunSqlQueryReturn, and every field read below comes from
        ' this recordset.
        coaRs = cExec.RunSqlQueryReturn(ISql, 1)

        ReportProgressCount = 1
        DateDiff = 0
        ' The loop stops at once if AppGlobals.ReportAbort is already True when it begins. The
        ' flag must therefore be False on entry for any row to be read, which matters because this
        ' method sets it to True on both exit paths.
        Do While coaRs.EOF = False
            If AppGlobals.ReportAbort Then Exit Do
            ' The percentage is rows visited over RecordCount. For example, at the 50th of 200
            ' rows the bar shows 25.
            PrgressBar.Value = (ReportProgressCount / coaRs.RecordCount) * 100
            ReportProgressCount = ReportProgressCount + 1

            ' References whose pending amount rounds to zero at the currency's decimal places are
            ' fully settled. They are skipped and add nothing to the list or the totals.
            If RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                ' nop
            Else

                ' The buffer is reused across rows, so the slab cells must be blanked first.
                ' Without this, an amount from an earlier row would stay in a slab column this row
                ' does not fill.
                Item(0) = ""
                Item(1) = ""
                Item(2) = ""
                Item(3) = ""
                Item(4) = ""
                Item(5) = ""
                Item(6) = ""
                Item(7) = ""
                Item(8) = ""
                Item(9) = ""
                Item(10) = ""
                Item(11) = ""
                Item(12) = ""
                Item(13) = ""

                Item(0) = coaRs.Fields("refno").Value

                ' Voucher type 0 is labelled "Opn"; any other type is mapped to a short name
                ' through cSVR.Vchtype2ShortName.
                If coaRs.Fields("vchtype").Value = 0 Then
                    Item(1) = "Opn"
                Else
                    Item(1) = cSVR.Vchtype2ShortName(coaRs.Fields("vchtype").Value)
                End If
                If AppGlobals.Comp_CompanyDateType = AccountingDateType Then
                    Item(2) = DateChanger(coaRs.Fields("dated").Value)
                Else
                    Item(2) = Format(coaRs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                If AppGlobals.Comp_CompanyDateType = AccountingDateType Then
                    Item(3) = DateChanger(coaRs.Fields("duedate").Value)
                Else
                    Item(3) = Format(coaRs.Fields("duedate").Value, "dd-MM-yyyy")
                End If
                Item(4) = RoundDecimal(coaRs.Fields("creditamount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' Footer totals are kept as strings, and a blank entry counts as zero before the
                ' first addition. Totals are rounded to two places after each addition, while the
                ' cell values use CurrencyDecimalPlace.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = RoundDecimal(CDbl(Throw_Total_Footer(4)) + CDbl(coaRs.Fields("creditamount").Value), 2)

                Item(5) = RoundDecimal(coaRs.Fields("pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                Throw_Total_Footer(5) = RoundDecimal(CDbl(Throw_Total_Footer(5)) + CDbl(coaRs.Fields("pending").Value), 2)

                ' Mode "B" ages a reference from its bill date; every other mode ages it from its
                ' due date.
                If ReportFilters.Item(3) = "B" Then
                    ' The time part of the date is dropped before the day count.
                    refdate = CDate(coaRs.Fields("dated").Value).Date
                Else
                    refdate = CDate(coaRs.Fields("Duedate").Value).Date
                End If
                ' The result is whole days from the reference date to the as-on date. A due date
                ' 45 days before the as-on date gives 45, and one after the as-on date gives a
                ' negative number.
                DateDiff = DateAndTime.DateDiff(DateInterval.Day, refdate, ReportFilters.Item(6))

                ' Only the first matching test is used, so the row's pending amount goes into
                ' exactly one column and its footer total. Ages from Slab(0) to the last end bound
                ' fill slab columns in order, and anything past that end fills the overflow
                ' column. An age below Slab(0), or one that falls between one slab's end and the
                ' next slab's start, fills no ageing column.
                If AppGlobals.NoOfSlab = 1 Then
                    If DateDiff >= Slab(0) And DateDiff <= Slab(1) Then
                        Item(6) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = RoundDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(1) + 1 Then
                        Item(7) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundDecimal(CDbl(Throw_Total_Footer(7)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    End If
                ElseIf AppGlobals.NoOfSlab = 2 Then
                    If DateDiff >= Slab(0) And DateDiff <= Slab(1) Then
                        Item(6) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = RoundDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(coaRs.Fields("Pending").Value), 2)

                    ElseIf DateDiff >= Slab(2) And DateDiff <= Slab(3) Then
                        Item(7) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundDecimal(CDbl(Throw_Total_Footer(7)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(3) + 1 Then
                        Item(8) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = RoundDecimal(CDbl(Throw_Total_Footer(8)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    End If
                ElseIf AppGlobals.NoOfSlab = 3 Then
                    If DateDiff >= Slab(0) And DateDiff <= Slab(1) Then
                        Item(6) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = RoundDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(2) And DateDiff <= Slab(3) Then
                        Item(7) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundDecimal(CDbl(Throw_Total_Footer(7)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(4) And DateDiff <= Slab(5) Then
                        Item(8) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = RoundDecimal(CDbl(Throw_Total_Footer(8)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(5) + 1 Then
                        Item(9) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundDecimal(CDbl(Throw_Total_Footer(9)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    End If
                ElseIf AppGlobals.NoOfSlab = 4 Then
                    If DateDiff >= Slab(0) And DateDiff <= Slab(1) Then
                        Item(6) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = RoundDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(2) And DateDiff <= Slab(3) Then
                        Item(7) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundDecimal(CDbl(Throw_Total_Footer(7)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(4) And DateDiff <= Slab(5) Then
                        Item(8) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = RoundDecimal(CDbl(Throw_Total_Footer(8)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(6) And DateDiff <= Slab(7) Then
                        Item(9) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundDecimal(CDbl(Throw_Total_Footer(9)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(7) + 1 Then
                        Item(10) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = RoundDecimal(CDbl(Throw_Total_Footer(10)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    End If
                ElseIf AppGlobals.NoOfSlab = 5 Then
                    If DateDiff >= Slab(0) And DateDiff <= Slab(1) Then
                        Item(6) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = RoundDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(2) And DateDiff <= Slab(3) Then
                        Item(7) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundDecimal(CDbl(Throw_Total_Footer(7)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(4) And DateDiff <= Slab(5) Then
                        Item(8) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = RoundDecimal(CDbl(Throw_Total_Footer(8)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(6) And DateDiff <= Slab(7) Then
                        Item(9) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundDecimal(CDbl(Throw_Total_Footer(9)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(8) And DateDiff <= Slab(9) Then
                        Item(10) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = RoundDecimal(CDbl(Throw_Total_Footer(10)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    ElseIf DateDiff >= Slab(9) + 1 Then
                        Item(11) = RoundDecimal(coaRs.Fields("Pending").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = RoundDecimal(CDbl(Throw_Total_Footer(11)) + CDbl(coaRs.Fields("Pending").Value), 2)
                    End If
                End If



                ' AddCenterItems receives the filled row buffer together with the voucher code and
                ' master code before the row is added to MastList itself.
                AddCenterItems(MastList, Item, coaRs.Fields("Vchcode").Value, 1, 1, 1, coaRs.Fields("masterCode").Value)

                vI = New ListViewItem(Item)
                ' The tag is a semicolon-separated string in a fixed field order: a
                ' "BillReferenceDetails" marker, "N", the counterpart name, the reference number,
                ' "N", and a trailing separator.
                vI.Tag = "BillReferenceDetails" & ";" & "N" & ";" & coaRs.Fields("name").Value & ";" & coaRs.Fields("refno").Value & ";" & "N" & ";"

                MastList.Items.Add(vI)

            End If

            ' MoveNext is reached for skipped rows as well as listed ones, so zero-pending rows do
            ' not stall the loop.
            coaRs.MoveNext()
        Loop
        ' The recordset is closed once every row is read, or as soon as the loop is left on abort.
        coaRs.Close()
        MastList.EndUpdate()

        ' These closing steps are the same as the early exit at the top. Both set tmpentercnt and
        ' ReportAbort to True, hide the progress bar, and let pending UI messages run through
        ' Application.DoEvents before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.ReportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
