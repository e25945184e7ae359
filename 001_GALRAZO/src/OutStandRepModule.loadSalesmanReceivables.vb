' Builds the salesman-wise receivables report into a ListView. It resets the list and header
' labels from a positional ReportFilters list, then composes one SQL statement over MasterOpening
' for the chosen salesman slot, or for all three slots joined with union all. It then walks the
' returned ADODB recordset, filling rows, the progress bar and running column totals in
' Throw_Total_Footer. Shared state sits in AppGlobals: reportAbort is polled on each row to stop
' early and is set True again when the run ends, together with tmpentercnt. EscapeSqlText doubles
' quotes in the salesman name before it is spliced into the query text.
Imports ADODB

Partial Public Class OutStandRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is ALL or ONE, 1 the salesman name or alias, 2 and 3
    ''' the from and to dates, 4 the as-on date, 5 Due or other, 7 Y to show mobile numbers, 8 the
    ''' salesman slot and 9 N to apply the tran1 v21 filter. Throw_Total_Footer is indexed by list
    ''' column, so it must reach index 1, or index 2 when mobiles are shown. ReportReload is ByRef,
    ''' so the flag set here persists in the caller.
    ''' </summary>
    Sub loadSalesmanReceivables(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows read so far, used only for the progress percentage.
        Dim RowCnt As Long

        'code added on 12-08-13 for aborting the reports
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Pumps pending window messages so the hidden progress bar repaints before returning.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        'code ended on 12-08-13 for aborting the reports

        Dim i As Integer = 0   'var added 
        ' Cell texts for one list row; per row only indices 0 to 2 are filled (name, optional
        ' mobile, amount), and indices up to 10 are blanked.
        Dim SpAccList(30) As String
        Dim listItem As ListViewItem

        LableHading.Text = "Salesman Wise Receivables "

        ' Columns are cleared as well as items because the column set differs between runs,
        ' depending on the mobile option.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Called before any header is assigned here, so the Lbl_Header2, Lbl_Header4 and
        ' Lbl_Header5 texts set below replace whatever this call writes to those labels.
        Call setSummaryHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Salesman", 350, HorizontalAlignment.Left)

        'code added on 13-03-12  to display mobile code
        If ReportFilters.Item(7) = "Y" Then

            ' Inserting this column shifts Pending Amt. from column 1 to column 2. The row loop
            ' mirrors this by advancing SpAccColCnt under the same filter, so cell and footer
            ' indices stay aligned.
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)

        End If
        'code added upto here 

        MastList.Columns.Add("Pending Amt.", 150, HorizontalAlignment.Right)


        ' Any value other than ALL or ONE leaves Lbl_Header2 as the earlier call set it.
        If ReportFilters.Item(0) = "ALL" Then

            Lbl_Header2.Text = "All Salesman "

        ElseIf ReportFilters.Item(0) = "ONE" Then

            Lbl_Header2.Text = "Salesman Name : " & ReportFilters.Item(1)

        End If

        ' The company date type chooses between FormatCompanyDate and a fixed dd-MM-yyyy pattern;
        ' the same choice is repeated for the From/To line below.
        If AppGlobals.Comp_CompanyDateType = currentX Then

            Lbl_Header5.Text = "Report Date As On : " & FormatCompanyDate((CDate(ReportFilters.Item(4))))

        Else
            Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")

        End If


        If AppGlobals.Comp_CompanyDateType = currentX Then

            Lbl_Header4.Text = "From : " & FormatCompanyDate((CDate(ReportFilters.Item(2)))) & " To : " & FormatCompanyDate((CDate(ReportFilters.Item(3))))

        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")

        End If

        ' The query has two levels. The inner select takes each New Ref. row with a positive
        ' amount and a non-zero salesman in the chosen slot, dated within the from/to range. It
        ' groups by salesman and refcode, so several New Ref. rows for one reference count once.
        ' For each group, pend sums every MasterOpening amount with that refcode dated in the
        ' range, whatever its method. The outer select then sums pend per salesman, name and
        ' mobile.
        Dim temp_query As String
        ' Slot 1 also sums amt1 (new, appended and advance amounts up to the as-on date) and amt2
        ' (adjustments up to that date) as a1 and a2; the other slots return only pending.
        If ReportFilters(8) = "SaleMan 1" Then
            temp_query = " select saleman1 as sm1,salemanName as sname,sum(amt1) as a1,sum(amt2) as a2,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman1,(select name from master1 where code=masteropening.saleman1) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            ' CDateFmt turns the as-on date into a literal placed directly in the SQL text; the
            ' same holds for every date below.
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            ' When filter 9 is N, both the pend subquery and the outer rows keep only entries
            ' whose vchcode appears in tran1 with v21 = 0, plus entries whose vchcode is 0.
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "
            End If

            ' Example: a reference with rows of 1000 and -400 dated in the range gives a pend of
            ' 600. A third row of -100 dated after the to date is ignored, because this sum is
            ' bounded by the from/to range rather than by the as-on date used for amt1 and amt2.
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "
            'code added on 13-03-12  to display mobile code
            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman1) as mob "
            'code added upto here 
            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0 and saleman1<>0   "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            ' The New Ref. rows themselves must fall in the from/to range, so a reference opened
            ' before the from date is excluded even if later entries on it fall in the range.
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            ' Due mode drops references whose due date falls after the as-on date; any other value
            ' applies no due-date limit.
            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' ONE mode matches the salesman by name or by alias among master1 rows of type 19,
                ' so either spelling selects the same code.
                temp_query = temp_query & " and saleman1 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If

            'code added and modified on 13-03-12  to display mobile code
            temp_query = temp_query & " group by saleman1, refcode) as v group by saleman1,salemanName,mob order by salemanName" ' code added on 30/12/2016
            'code added and modified up to here

        ElseIf ReportFilters(8) = "SaleMan 2" Then

            ' Slot 2 repeats the slot 1 query on saleman2, without a1 and a2 in the outer select.
            temp_query = " select saleman2 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman2,(select name from master1 where code=masteropening.saleman2) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "

            End If

            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "
            'code added on 13-03-12  to display mobile code
            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman2) as mob "
            'code added upto here 
            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0 and saleman2<>0    "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                temp_query = temp_query & " and saleman2 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If

            'code added and modified on 13-03-12  to display mobile code
            temp_query = temp_query & " group by saleman2, refcode) as v group by saleman2,salemanName,mob order by salemanName" ' code added on 30/12/2016
            'code added and modified up to here

        ElseIf ReportFilters(8) = "SaleMan 3" Then

            ' Slot 3 repeats the same query on saleman3.
            temp_query = " select saleman3 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman3,(select name from master1 where code=masteropening.saleman3) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "

            End If

            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "
            'code added on 13-03-12  to display mobile code
            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman3) as mob "
            'code added upto here 
            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0 and saleman3<>0    "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                temp_query = temp_query & " and saleman3 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If
            'code added and modified on 13-03-12  to display mobile code
            temp_query = temp_query & " group by saleman3, refcode) as v group by saleman3,salemanName,mob order by salemanName" ' code added on 30/12/2016
            'code added and modified up to here
        Else
            ' Any other slot value runs the three per-slot queries joined by union all. Rows are
            ' not merged across parts, so a salesman who is saleman1 on some references and
            ' saleman2 on others appears once per slot, each time with that slot's pending sum.
            temp_query = " select saleman1 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman1,(select name from master1 where code=masteropening.saleman1) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "

            End If

            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "
            'code added on 13-03-12  to display mobile code
            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman1) as mob "
            'code added upto here 
            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0  and saleman1<>0    "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                temp_query = temp_query & " and saleman1 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If
            'code added and modified on 13-03-12  to display mobile code
            temp_query = temp_query & " group by saleman1, refcode) as v group by saleman1,salemanName,mob  "

            ' union all needs each part to return the same four columns in the same order, which
            ' is why every part aliases them as sm1, sname, pending and mobNo.
            temp_query = temp_query & "  union all select saleman2 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman2,(select name from master1 where code=masteropening.saleman2) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
            End If

            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "
            'code added on 13-03-12  to display mobile code
            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman2) as mob "
            'code added upto here 
            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0  and saleman2<>0   "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                temp_query = temp_query & " and saleman2 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If
            'code added and modified on 13-03-12  to display mobile code
            temp_query = temp_query & " group by saleman2,refcode) as v group by saleman2,salemanName,mob  "

            'code added on 08-09-12 for display saleman3 acref3
            temp_query = temp_query & "  union all select saleman3 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            temp_query = temp_query & " (select saleman3,(select name from master1 where code=masteropening.saleman3) as salemanName, "
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt1,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            temp_query = temp_query & " and dated <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & ") as amt2,"
            temp_query = temp_query & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"

            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "

            End If

            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " ) as pend, "

            temp_query = temp_query & " (select t6 from master1 where code=masteropening.saleman3) as mob "

            temp_query = temp_query & " from MasterOpening  where  method = 'New Ref.' and amount>0 and saleman3<>0  "
            If ReportFilters(9) = "N" Then
                temp_query = temp_query & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            temp_query = temp_query & " and dated >= " & CDateFmt(CDate(ReportFilters(2)), 0, False) & " and dated <= " & CDateFmt(CDate(ReportFilters(3)), 0, False) & " "

            If ReportFilters.Item(5) = "Due" Then
                temp_query = temp_query & " and duedate <= " & CDateFmt(CDate(ReportFilters(4)), 0, False) & "  "
            Else
                temp_query = temp_query & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                temp_query = temp_query & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                temp_query = temp_query & " and saleman3 in (select code from master1 where  mastertype=19  and (name='" & EscapeSqlText(ReportFilters.Item(1)) & "' or alias='" & EscapeSqlText(ReportFilters.Item(1)) & "') )   "
            End If

            temp_query = temp_query & " group by saleman3, refcode) as v group by saleman3,salemanName,mob order by salemanName"
        End If
        Dim Tot_1 As Double
        Dim Tot_2 As Double
        ' fldColVal holds the current row's pending amount; SpAccColCnt is the next list column to
        ' fill and also serves as the index into Throw_Total_Footer.
        Dim fldColVal As Double
        Dim SpAccColCnt As Double

        Tot_1 = 0
        Tot_2 = 0
        fldColVal = 0
        SpAccColCnt = 0

        Dim SpRs_AccEntry As ADODB.Recordset
        SpRs_AccEntry = New ADODB.Recordset

        ' The loop relies on EOF to stop, on RecordCount for progress and on the reportAbort
        ' global to stop early.
        SpRs_AccEntry = QueryExecutor.RunSqlQueryReturn(temp_query, 1)
        RowCnt = 1
        Do While Not SpRs_AccEntry.EOF
            ' If reportAbort is already True when the loop starts, the first row ends the method.
            ' Since this method itself leaves reportAbort True at the end, the flag has to be
            ' cleared before another run can fill the list. Rows added before an abort stay in the
            ' list.
            If AppGlobals.reportAbort = True Then
                SpRs_AccEntry.Close()
                Exit Sub
            End If
            ' Example: with 4 records the bar reads 25, 50, 75 and 100 as RowCnt goes from 1 to 4.
            ' An empty result never enters the loop, so a zero RecordCount is never divided into.
            PrgressBar.Value = (RowCnt / SpRs_AccEntry.RecordCount) * 100
            RowCnt = RowCnt + 1
            ' SpAccList is reused across rows, so earlier values are blanked before this row is
            ' filled.
            For i = 0 To 10
                SpAccList(i) = ""
            Next i
            SpAccColCnt = 0
            fldColVal = 0

            ' Salesmen whose pending sum nets to zero are left out of both the list and the footer
            ' totals.
            If SpRs_AccEntry.Fields("pending").Value <> 0 Then
                fldColVal = SpRs_AccEntry.Fields("pending").Value
                If Not IsDBNull(SpRs_AccEntry.Fields("sname").Value) Then
                    SpAccList(SpAccColCnt) = SpRs_AccEntry.Fields("sname").Value
                    SpAccColCnt = SpAccColCnt + 1
                End If
                If ReportFilters.Item(7) = "Y" Then
                    If Not IsDBNull(SpRs_AccEntry.Fields("mobNo").Value) Then
                        SpAccList(SpAccColCnt) = SpRs_AccEntry.Fields("mobNo").Value
                    End If
                    ' The counter advances even when the mobile number is null, so the amount
                    ' still lands under Pending Amt.
                    SpAccColCnt = SpAccColCnt + 1
                End If

                ' The amount goes at index 1 without the mobile column, or at index 2 with it,
                ' matching the columns built above.
                SpAccList(SpAccColCnt) = FormatDecimal(fldColVal, 2)
                ' The footer total is kept as formatted text. A blank slot is seeded with 0, then
                ' parsed with CDbl, increased by this row's amount and formatted to two decimals
                ' again. For example, a slot holding 150 becomes 199.5, shown with two decimals,
                ' after a row of 49.5.
                If Len(Trim(Throw_Total_Footer(SpAccColCnt))) = 0 Then Throw_Total_Footer(SpAccColCnt) = 0
                Throw_Total_Footer(SpAccColCnt) = FormatDecimal(CDbl(Throw_Total_Footer(SpAccColCnt)) + fldColVal, 2)
                SpAccColCnt = SpAccColCnt + 1
                listItem = New ListViewItem(SpAccList)

                ' The tag is semicolon-separated. Split on semicolons, it holds
                ' BillsReceivableSummary and ALL at positions 0 and 1, two empty fields, the from,
                ' to and as-on dates and the due mode at positions 4 to 7, fixed N and Y flags,
                ' the salesman name at position 10, two N flags, and an empty field after the
                ' trailing semicolon.
                listItem.Tag = "BillsReceivableSummary" & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & "N;" & "Y;" & SpRs_AccEntry.Fields("sname").Value & ";" & "N;" & "N;"
                MastList.Items.Add(listItem)

            End If
            SpRs_AccEntry.MoveNext()
        Loop
        SpRs_AccEntry.Close()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call ResizeListView("SalesmanReceivables", MastList)
        ' Normal completion raises the same two flags as the stop branch at the top, so the state
        ' after a finished run matches the state after a stop request.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Doubles each single quote, so a'b becomes a''b inside a quoted SQL literal; concatenating
    ''' with an empty string first turns Nothing into text before the replace.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

End Class
