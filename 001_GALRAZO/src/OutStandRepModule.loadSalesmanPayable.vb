' Builds the "Salesman Wise Payable" summary in the given ListView, with one row per salesman and
' the pending payable amount for bills booked between the From and To filter dates. The method
' first checks a reload guard, then clears the list, fills the header labels and builds the
' columns. It then assembles one SQL statement from the ReportFilters values, choosing the
' salesman slot (1, 2, 3 or all three via UNION ALL), and reads it row by row. Each row adds to
' the amount total in Throw_Total_Footer. Progress, cancellation and completion go through the
' shared AppGlobals.reportAbort and AppGlobals.tmpentercnt flags and the progress bar, which are
' set the same way on the early exit and at the end.
Partial Public Class OutStandRepModule
    Public Sub loadSalesmanPayable(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim recno As Long
        Dim sqlstr As String
        Dim rs As ADODB.Recordset
        Dim item As Windows.Forms.ListViewItem
        Dim sizlist As Double
        Dim sizlist2 As Double
        Dim totalLen As Double
        Dim MastStr() As String
        Dim result2 As Double

        ' When the refresh box is ticked and a previous call has already set ReportReload, the
        ' list is left as it is. The method only raises the two global flags, hides the progress
        ' bar and pumps messages so the form repaints, then returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' This is set before any work, so the next call made while RefreshReport is ticked takes
        ' the early exit above.
        ReportReload = True
        LableHading.Text = "Salesman Wise Payable "
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Set Header 

        Call headerdefine(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The column order here must match the order in which the read loop fills MastStr. With
        ' the mobile column the amount is column 2; without it the amount is column 1. The same
        ' index selects the Throw_Total_Footer slot that headerdefine prepared.
        MastList.Columns.Add("Salesman", 350, Windows.Forms.HorizontalAlignment.Left)
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, Windows.Forms.HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Pending Amt.", 150, Windows.Forms.HorizontalAlignment.Right)

        ' Filter 0 is "ALL" or "ONE"; for "ONE", filter 1 holds the salesman name or alias that is
        ' also matched in SQL below.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "All Salesman "
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Salesman Name : " & ReportFilters.Item(1)
        End If
        ' Company date type decides the text: EnglishDate goes through DateToString, and any other
        ' type is printed as dd-MM-yyyy. Filter 4 is the as-on date.
        If AppGlobals.Comp_CompanyDateType = EnglishDate Then
            Lbl_Header5.Text = "Report Date As On : " & DateToString(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        ' Filters 2 and 3 are the From and To dates; the SQL uses them to pick bills and the
        ' pending entries counted against them.
        If AppGlobals.Comp_CompanyDateType = EnglishDate Then
            Lbl_Header4.Text = "From : " & DateToString(CDate(ReportFilters.Item(2))) & " To : " & DateToString(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If

        ' Holds one row's cell texts; the loop clears only slots 0 to 10, which covers the at most
        ' three slots a row fills.
        ReDim MastStr(30)

        ' Filter 8 picks which salesman column of MasterOpening owns a bill. The inner query gives
        ' one row per salesman and refcode, and the outer query sums those per salesman, name and
        ' mobile.
        If ReportFilters.Item(8) = "SaleMan 1" Then
            sqlstr = " select saleman1 as sm1,salemanName as sname,sum(amt1) as a1,sum(amt2) as a2,sum(pend) as pending,mob as mobNo from"
            sqlstr = sqlstr & " (select saleman1,(select name from master1 where code=masteropening.saleman1) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            ' amt1 adds New Ref., Append Ref. and Advance amounts of the same refcode up to the
            ' as-on date, and amt2 adds its Adj. Ref. amounts. This first branch also returns
            ' their sums as a1 and a2.
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            ' With filter 9 set to "N", entries count only when vchcode is 0 or matches a tran1
            ' voucher whose v21 is 0. The same test is repeated on the outer rows below.
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "
            End If
            ' pend takes every entry of the refcode dated between From and To, whatever its
            ' method. A refcode with New Ref. -1000 and Adj. Ref. +400 in range gives pend -600.
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman1) as mob "
            ' Only New Ref. rows with a negative amount and a nonzero salesman start a bill.
            ' Salesman 0 rows and positive openings never reach the report.
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0 and saleman1<>0   "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            ' In "Due" mode only bills whose due date is on or before the as-on date are kept; any
            ' other value adds no due-date test.
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If
            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' For a single salesman the code is looked up in master1 rows of mastertype 19 by
                ' name or alias. Single quotes in the filter text are doubled so they stay inside
                ' the SQL literal.
                sqlstr = sqlstr & " and saleman1 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            ' Grouping by salesman and refcode first means each bill's pend is counted once per
            ' salesman before the outer sum, even if the refcode has several New Ref. rows.
            sqlstr = sqlstr & " group by saleman1, refcode) as v group by saleman1,salemanName,mob order by salemanName"
        ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
            ' Same shape as the salesman 1 query but keyed on saleman2; the outer select returns
            ' only the pending sum and the mobile number.
            sqlstr = " select saleman2 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            sqlstr = sqlstr & " (select saleman2,(select name from master1 where code=masteropening.saleman2) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman2) as mob "
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0 and saleman2<>0    "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If
            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                sqlstr = sqlstr & " and saleman2 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            sqlstr = sqlstr & " group by saleman2, refcode) as v group by saleman2,salemanName,mob order by salemanName"
        ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
            ' Same shape again, keyed on saleman3.
            sqlstr = " select saleman3 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            sqlstr = sqlstr & " (select saleman3,(select name from master1 where code=masteropening.saleman3) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman3) as mob "
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0 and saleman3<>0    "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If

            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                sqlstr = sqlstr & " and saleman3 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            sqlstr = sqlstr & " group by saleman3, refcode) as v group by saleman3,salemanName,mob order by salemanName"
        Else
            ' With no single slot chosen, the three per-slot queries are joined with UNION ALL. A
            ' salesman named in more than one slot therefore gets a separate row per slot rather
            ' than one merged amount.
            sqlstr = " select saleman1 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            sqlstr = sqlstr & " (select saleman1,(select name from master1 where code=masteropening.saleman1) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0)  "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman1) as mob "
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0  and saleman1<>0    "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If
            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                sqlstr = sqlstr & " and saleman1 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            sqlstr = sqlstr & " group by saleman1, refcode) as v group by saleman1,salemanName,mob  "
            '-----------------
            sqlstr = sqlstr & "  union all select saleman2 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            ' Second part of the union: the saleman2 bills, filtered the same way as the first
            ' part.
            sqlstr = sqlstr & " (select saleman2,(select name from master1 where code=masteropening.saleman2) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman2) as mob "
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0  and saleman2<>0   "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If
            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                sqlstr = sqlstr & " and saleman2 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            sqlstr = sqlstr & " group by saleman2,refcode) as v group by saleman2,salemanName,mob  "
            '-----------------
            sqlstr = sqlstr & "  union all select saleman3 as sm1,salemanName as sname,sum(pend) as pending,mob as mobNo from"
            ' Third part of the union: the saleman3 bills. Its closing ORDER BY is the only sort
            ' in this combined statement.
            sqlstr = sqlstr & " (select saleman3,(select name from master1 where code=masteropening.saleman3) as salemanName, "
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('new ref.','Append Ref.','Advance')"
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt1,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode and m1.method in('Adj. Ref.') "
            sqlstr = sqlstr & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & ") as amt2,"
            sqlstr = sqlstr & " (select sum(amount) from masteropening as m1 where m1.refcode=masteropening.refcode"
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (m1.vchcode in(select m.vchcode from tran1 as m where m.v21=0) or m1.vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            sqlstr = sqlstr & " ) as pend, "
            sqlstr = sqlstr & " (select t6 from master1 where code=masteropening.saleman3) as mob "
            sqlstr = sqlstr & " from MasterOpening  where  method = 'New Ref.' and amount<0 and saleman3<>0  "
            If ReportFilters.Item(9) = "N" Then
                sqlstr = sqlstr & " and (vchcode in (select m.vchcode from tran1 as m where m.v21=0) or vchcode=0) "
            End If
            sqlstr = sqlstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & getDateForDB(CDate(ReportFilters.Item(3)), 0, False) & ""
            If ReportFilters.Item(5) = "Due" Then
                sqlstr = sqlstr & " and duedate <= " & getDateForDB(CDate(ReportFilters.Item(4)), 0, False) & "  "
            Else
                sqlstr = sqlstr & ""
            End If
            If ReportFilters.Item(0) = "ALL" Then
                sqlstr = sqlstr & ""
            ElseIf ReportFilters.Item(0) = "ONE" Then
                sqlstr = sqlstr & " and saleman3 in (select code from master1 where  mastertype=19  and (name='" & Replace(ReportFilters.Item(1), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(1), "'", "''") & "') )   "
            End If
            sqlstr = sqlstr & " group by saleman3, refcode) as v group by saleman3,salemanName,mob order by salemanName"
        End If
        ' These accumulators are reset again for every row inside the loop; only
        ' Throw_Total_Footer carries values across rows.
        sizlist = 0
        sizlist2 = 0
        result2 = 0
        totalLen = 0
        rs = New ADODB.Recordset
        ' The recordset is read forward once with MoveNext; RecordCount is used only to scale the
        ' progress bar.
        rs = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
        ' recno counts rows from 1, so the bar reaches 100 on the last record.
        recno = 1
        While rs.EOF = False

            ' The shared abort flag is checked once per row, so a cancel stops the fill and closes
            ' the recordset. This method also sets the flag to True when it finishes or exits
            ' early, so a new load relies on the caller clearing it first.
            If AppGlobals.reportAbort = True Then
                rs.Close()
                Exit Sub
            End If

            ' Percentage of rows read: the 3rd of 12 records gives (3 / 12) * 100 = 25.
            PrgressBar.Value = CType((recno / rs.RecordCount) * 100, Integer)
            recno = recno + 1

            ' Clearing the reused array keeps the previous salesman's texts out of this row, and
            ' totalLen restarts at column 0.
            MastStr(0) = ""
            MastStr(1) = ""
            MastStr(2) = ""
            MastStr(3) = ""
            MastStr(4) = ""
            MastStr(5) = ""
            MastStr(6) = ""
            MastStr(7) = ""
            MastStr(8) = ""
            MastStr(9) = ""
            MastStr(10) = ""
            totalLen = 0
            sizlist = 0
            sizlist2 = 0
            ' The bills of a payable are credits (amount below zero); their pending total shows
            ' as a positive amount, as the other payable reports show it.
            result2 = rs.Fields("pending").Value * -1
            ' Salesmen whose pending sum is exactly zero produce no list row and add nothing to
            ' the footer total.
            If rs.Fields("pending").Value <> 0 Then
                If IsDBNull(rs.Fields("sname").Value) = False Then
                    ' The name goes into the first cell; totalLen is the next free column index as
                    ' the cells are filled.
                    MastStr(totalLen) = rs.Fields("sname").Value
                    totalLen = totalLen + 1
                End If
                ' The mobile slot is advanced even when the number is null. This keeps the amount
                ' under the "Pending Amt." column whenever the mobile column exists.
                If ReportFilters.Item(7) = "Y" Then
                    If IsDBNull(rs.Fields("mobNo").Value) = False Then
                        MastStr(totalLen) = rs.Fields("mobNo").Value
                    End If
                    totalLen = totalLen + 1
                End If

                ' The sign-flipped amount is written to the same index as its column, and that
                ' index also selects the footer cell.
                MastStr(totalLen) = FormatAmount(result2, 2)
                ' A blank footer cell is seeded with 0 so the addition below has a number to start
                ' from.
                If Len(Trim(Throw_Total_Footer(totalLen))) = 0 Then
                    Throw_Total_Footer(totalLen) = 0
                End If
                ' The running total is kept as formatted text and converted back on each addition.
                ' If the cell holds 600 and this row gives 250, it becomes FormatAmount(850, 2).
                Throw_Total_Footer(totalLen) = FormatAmount(Throw_Total_Footer(totalLen) + result2, 2)
                totalLen = totalLen + 1

                item = New Windows.Forms.ListViewItem(MastStr)
                ' The row's Tag joins a report name, fixed flags, the From, To and as-on dates,
                ' the Due filter and the salesman name with semicolons. Whatever reads the Tag
                ' gets the filters this row was built from.
                item.Tag = "BillsPayableSummary;ALL;;;" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & "N;" & "Y;" & rs.Fields("sname").Value & ";" & "N;" & "N;"
                MastList.Items.Add(item)
            End If
            rs.MoveNext()
        End While
        rs.Close()

        ' Display settings are applied after the fill, and columnsorting is given the key
        ' "SalesmanPayable" for this list.
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call columnsorting("SalesmanPayable", MastList)
        ' On normal completion the same two globals are raised as in the early exit, and DoEvents
        ' lets the list and hidden progress bar repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()

    End Sub
End Class
