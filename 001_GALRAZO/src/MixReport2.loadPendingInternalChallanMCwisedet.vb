' Builds a ListView report of pending internal challan lines for one party, item and reference by
' reading vchitemref through an ADODB recordset. It first lays out columns according to the unit
' mode and price flag in ReportFilters and fills the header labels. It then runs one UNION ALL
' query: the first half returns order rows (method 1) with their ordered totals, and the second
' half returns adjustment rows (method 2) carrying the ordered totals they count against. In the
' loop, order rows fill ordered quantity and price, while adjustment rows fill adjusted quantity
' and a pending figure carried as a running balance from row to row. Column sums go into
' Throw_Total_Footer at the same index as their column, and the AppGlobals flags plus the ByRef
' ReportReload flag let the caller stop or skip a rebuild.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the name resolved to partycode and shown as MC Name,
    ''' 1 is refno, 2 is the name resolved to itemcode, 3 and 4 are the from and to dates, 5 is
    ''' "Due" to filter on due date, 6 is the unit mode, 7 is "Y" for the price and amount columns,
    ''' 8 is refcode and 9 is rectype. Throw_Total_Footer is indexed up to the widest column index,
    ''' which is 21 in "All" mode with prices.
    ''' </summary>
    Public Sub loadPendingInternalChallanMCwisedet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                                              ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, _
                                              ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                              ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                              ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                              ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                              ByRef Lbl_Footer1 As Label, _
                                              ByRef Lbl_Footer2 As Label, _
                                              ByRef Lbl_Footer3 As Label, _
                                              ByRef Lbl_Footer4 As Label, _
                                              ByRef SelectedMaster() As String, _
                                              ByRef RefreshReport As CheckBox, _
                                              ByRef ReportReload As Boolean)
        ' Counts rows read, starting at 1, and is used only to move the progress bar.
        Dim rowno As Integer

        ' When the refresh box is ticked and a report has already been loaded through this flag,
        ' nothing is rebuilt: the list keeps what it holds, the abort and tmpentercnt flags are
        ' raised and the bar is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload True here means the next call with the refresh box ticked takes
            ' the branch above; the caller must clear the flag to force a rebuild while the box is
            ' ticked.
            ReportReload = True

            Dim vchlst As String
            ' Fixed list of vchtype codes; only the order half of the query is limited to it,
            ' while the adjustment half accepts any vchtype.
            vchlst = "11,4,39"

            LableHading.Text = "Pending Internal Challan MC-Wise Details"

            ' Both items and columns are cleared so a rerun with a different unit mode or price
            ' flag never keeps columns from the previous layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' funReset receives the header and footer labels and the footer totals array before
            ' any footer slot is summed below; the loop adds to whatever each slot already holds
            ' and treats an empty slot as 0.
            funReset(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            funReset(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first six columns, indices 0 to 5, are common to every layout and to both row
            ' kinds: refno, date, due date, voucher number, short voucher type and party name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' Mode "All" shows three unit groups (main, alternate, sub), and any other mode shows
            ' one group. With price on, "All" gives 6 + 5 + 5 + 6 = 22 columns (indices 0 to 21),
            ' or 18 with price off; a single group gives 12 with price on and 10 with it off.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Main and alternate groups each get a price column after Pending only when filter
                ' 7 is "Y", and the sub group adds price and the single Amount column, so the row
                ' builders below must advance vidx in exactly this order.
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' One heading set serves the "Main", "Alternate" and "Sub" modes; the query
                ' decides which quantity fills it.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            Lbl_Header2.Text = "From : " & ReportFilters(3) & ", To : " & ReportFilters(4)
            ' Date text follows the company setting: mGetDate when it is mDateAsPerAcYear,
            ' otherwise a fixed dd-MM-yyyy format; rows use the same rule for their date cells.
            If AppGlobals.Comp_CompanyDateType = mDateAsPerAcYear Then
                Lbl_Header2.Text = "From : " & mGetDate(CDate(ReportFilters(3))) & " To : " & mGetDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(4), Date), "dd-MM-yyyy")
            End If
            ' Filter 0 is shown here as given and is also resolved to partycode in both halves of
            ' the query.
            Lbl_Header4.Text = "MC Name : " & ReportFilters(0)

            Dim fs As ADODB.Recordset
            Dim StrFilter As String
            ' StrFilter goes only into the summing subqueries, so ordered and adjusted totals
            ' cover the same inclusive window, on due date or on voucher date, as the outer rows;
            ' FuncGetDate supplies both bounds.
            If ReportFilters(5) = "Due" Then
                StrFilter = " and ip.duedate>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & " and ip.duedate<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            Else
                StrFilter = " and ip.dated>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & " and ip.dated<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            End If
            Dim temprec As String
            ' Vfields holds one list row's cell texts, indices 0 to 40; vidx is the next cell to
            ' fill and doubles as the footer slot for that column.
            Dim Vfields(40) As String
            Dim vidx As Long = -1
            ' First half of the UNION ALL: order rows (method 1) grouped by the listed keys, with
            ' series taken from tran1, the mccode's name as Iname and the party name as pname from
            ' master1.
            temprec = "select dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.mccode)as Iname,"
            temprec = temprec & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' On order rows each quantity column is the sum over every method 1 line of the
                ' same mccode, refcode and rectype inside the date window, not only this voucher's
                ' lines; the tl and p columns are constant 0 so both halves of the union share one
                ' column list.
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name takes two lookups: the mccode's master1 row of mastertype 6 gives
                ' a code in v1 (main), v4 (alternate) or v8 (sub), and that code's master1 name is
                ' returned; if nothing matches the value is null and the loop leaves the cell
                ' empty.
                temprec = temprec & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as munit, "
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as aunit, "
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes alias whichever quantity they pick as qty1, tlqty1, pqty1 and
                ' unit, so the loop reads the same field names for Main, Alternate and Sub.
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            End If
            ' amt is the total amount of all order lines of the mccode in the window; order rows
            ' derive price and amount from it.
            temprec = temprec & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The outer filter repeats the window on the date field chosen by filter 5 and
                ' limits order rows to the vchtypes in vchlst.
                temprec = temprec & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & vchlst & ")  and duedate>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            Else
                temprec = temprec & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & vchlst & ")  and dated>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            End If
            ' Item and party names become codes through Cn_Master.MasterName2Code with master
            ' types 6 and 11; the refno text below has single quotes doubled so it stays one SQL
            ' string literal.
            temprec = temprec & " and itemcode = " & Cn_Master.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
            temprec = temprec & " and partycode = " & Cn_Master.MasterName2Code(CStr(ReportFilters(0)), 11, 0) & ""
            temprec = temprec & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Grouping on these ten keys collapses several item lines of one voucher into one
            ' report row.
            temprec = temprec & " group by dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL keeps rows from both halves even when their keys match.
            temprec = temprec & " union all "
            temprec = temprec & " select dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.mccode)as Iname,"
            temprec = temprec & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' On adjustment rows each quantity column is the negated sum of method 2 lines for
                ' the same mccode and the same voucher inside the window, so each adjustment
                ' voucher reports only its own quantity.
                temprec = temprec & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as mqty1,"
                ' The tl columns carry the ordered total (method 1 lines of the mccode in the
                ' window) onto each adjustment row; the loop seeds the pending balance with it and
                ' divides by it for price.
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlmqty1,"
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as munit, "

                temprec = temprec & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as aqty1,"
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlaqty1,"
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as aunit, "


                temprec = temprec & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as sqty1,"
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlsqty1,"
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                temprec = temprec & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as qty1,"
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlqty1,"
                temprec = temprec & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                temprec = temprec & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as qty1,"
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlqty1,"
                temprec = temprec & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                temprec = temprec & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as qty1,"
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlqty1,"
                temprec = temprec & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                temprec = temprec & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "
            End If
            ' Here amt is the negated adjustment amount of this voucher, and tlamt is the ordered
            ' amount of the mccode, which the loop uses as the numerator of the adjustment row
            ' price.
            temprec = temprec & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=2 " & StrFilter & ") as amt,"
            temprec = temprec & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & ReportFilters(9) & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.method=1 " & StrFilter & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The adjustment half has no vchtype list; it is limited by method 2, rectype, the
                ' date window, item, party, refno and refcode.
                temprec = temprec & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "  and duedate>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & "  and duedate<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            Else
                temprec = temprec & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & FuncGetDate(CType(ReportFilters(3), Date), 0, False) & "  and dated<=" & FuncGetDate(CType(ReportFilters(4), Date), 0, False) & ""
            End If
            temprec = temprec & " and itemcode = " & Cn_Master.MasterName2Code(CStr(ReportFilters(2)), 6, 0) & "  "
            temprec = temprec & " and partycode = " & Cn_Master.MasterName2Code(CStr(ReportFilters(0)), 11, 0) & ""
            temprec = temprec & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Sorting by date, then refno, then method puts an order row ahead of adjustment rows
            ' with the same date and refno, and fixes the sequence in which the running pending
            ' balances accumulate.
            temprec = temprec & " group by dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
            ' Single-unit state: TotalQty is the running pending balance, TotalQtyVar is 0 until
            ' the first adjustment row seeds it, TempQty is scratch and Tlqty1 is the current
            ' row's ordered total. Totamt1 holds an adjustment row's ordered amount made positive,
            ' and Amtvar an order row's amount made positive.
            Dim TotalQty As Double = 0, TotalQtyVar As Double = 0, TempQty As Double = 0, Tlqty1 As Double = 0
            Dim Totamt1 As Double = 0, Amtvar As Double = 0
            ' "All" mode keeps the same four roles per unit group, with M for main, A for
            ' alternate and S for sub, each with its own seed flag and balance.
            Dim TotalMqty1 As Double = 0, TotalMqtyvar As Double = 0, TempMqty As Double = 0, Tlmqty1 As Double = 0
            Dim TotalAqty1 As Double = 0, TotalAqtyvar As Double = 0, TempAqty As Double = 0, Tlaqty1 As Double = 0
            Dim TotalSqty1 As Double = 0, TotalSqtyvar As Double = 0, TempSqty As Double = 0, Tlsqty1 As Double = 0
            fs = New ADODB.Recordset
            ' The progress step below divides by fs.RecordCount, so it assumes the returned
            ' recordset reports its row count.
            fs = Cn_Execute.RunSqlQueryReturn(temprec, 1)
            rowno = 1
            Do While fs.EOF = False
                ' reportAbort is checked before each row, and this method sets it True when it
                ' finishes, so the caller has to set it False before calling or the loop stops at
                ' the first row and the list stays empty.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' rowno is 1 on the first row, so with 4 rows the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = rowno / fs.RecordCount * 100
                rowno = rowno + 1
                ' Cells 0 to 37 are reset for each row so a skipped cell, such as a null unit
                ' name, does not keep text from the previous row.
                Vfields(0) = ""
                Vfields(1) = ""
                Vfields(2) = ""
                Vfields(3) = ""
                Vfields(4) = ""
                Vfields(5) = ""
                Vfields(6) = ""
                Vfields(7) = ""
                Vfields(8) = ""
                Vfields(9) = ""
                Vfields(10) = ""
                Vfields(11) = ""
                Vfields(12) = ""
                Vfields(13) = ""
                Vfields(14) = ""
                Vfields(15) = ""
                Vfields(16) = ""
                Vfields(17) = ""
                Vfields(18) = ""
                Vfields(19) = ""
                Vfields(20) = ""
                Vfields(21) = ""
                Vfields(22) = ""
                Vfields(23) = ""
                Vfields(24) = ""
                Vfields(25) = ""
                Vfields(26) = ""
                Vfields(27) = ""
                Vfields(28) = ""
                Vfields(29) = ""
                Vfields(30) = ""
                Vfields(31) = ""
                Vfields(32) = ""
                Vfields(33) = ""
                Vfields(34) = ""
                Vfields(35) = ""
                Vfields(36) = ""
                Vfields(37) = ""
                ' vidx restarts at 0 and moves one cell right after each value; it must follow the
                ' column order set up above so each value and footer slot lands under its heading.
                vidx = 0

                ' Method 1 rows are order lines and fill the ordered quantity cells; every other
                ' row is treated as an adjustment line and fills the adjusted and pending cells.
                If fs.Fields("method").Value = 1 Then
                    ' A null amount counts as 0 and a negative one is made positive, so price and
                    ' amount are shown unsigned.
                    If IsDBNull(fs.Fields("amt").Value) Then
                        Amtvar = 0
                    Else
                        If fs.Fields("amt").Value < 0 Then
                            Amtvar = fs.Fields("amt").Value * -1
                        Else
                            Amtvar = fs.Fields("amt").Value
                        End If
                    End If
                    ' The six leading cells are filled the same way on both row kinds, with dates
                    ' following the company date setting.
                    Vfields(vidx) = fs.Fields("refno").Value
                    vidx = vidx + 1
                    If AppGlobals.Comp_CompanyDateType = mDateAsPerAcYear Then
                        Vfields(vidx) = mGetDate(CDate(fs.Fields("dated").Value))
                    Else
                        Vfields(vidx) = Format((fs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    vidx = vidx + 1
                    If AppGlobals.Comp_CompanyDateType = mDateAsPerAcYear Then
                        Vfields(vidx) = mGetDate(CDate(fs.Fields("duedate").Value))
                    Else
                        Vfields(vidx) = Format((fs.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    vidx = vidx + 1
                    Vfields(vidx) = Trim(fs.Fields("vchno").Value)

                    vidx = vidx + 1
                    ' Vchtype2ShortName turns the numeric vchtype into the text shown in the Type
                    ' column.
                    Vfields(vidx) = Cn_Master.Vchtype2ShortName(fs.Fields("vchtype").Value)

                    vidx = vidx + 1
                    Vfields(vidx) = fs.Fields("pname").Value
                    vidx = vidx + 1
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(fs.Fields("munit").Value) = False Then Vfields(vidx) = fs.Fields("munit").Value
                        vidx = vidx + 1
                        ' The ordered quantity goes into the Ord. Qty cell and into the footer
                        ' slot with the same index, while Adj. and Pending stay blank on order
                        ' rows; with price on, the ordered quantities sit at indices 7, 12 and 17.
                        Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("mqty1").Value), 2)
                        ' An empty footer slot is set to 0 before adding, so the first row starts
                        ' a fresh sum; the sum is stored as the text funcGetRateDecimal returns
                        ' and turned back into a number with CDbl on the next row.
                        If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                        Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("mqty1").Value), 2)
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        ' Price is total ordered amount over this unit's ordered quantity: amount
                        ' 500 over main quantity 100 gives 5.00, and the alternate and sub groups
                        ' divide the same amount by their own quantity, so 500 over 10 gives
                        ' 50.00.
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Amtvar / fs.Fields("mqty1").Value), 2)
                            vidx = vidx + 1
                        End If


                        ' The alternate group repeats the main steps with aunit and aqty1 at the
                        ' next four or five cells.
                        If IsDBNull(fs.Fields("aunit").Value) = False Then Vfields(vidx) = fs.Fields("aunit").Value
                        vidx = vidx + 1
                        Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                        Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("aqty1").Value), 2)
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Amtvar / fs.Fields("aqty1").Value), 2)
                            vidx = vidx + 1
                        End If
                        ' The sub group closes the row; with price on it also fills the Amount
                        ' cell at index 21 and adds to that footer slot.
                        If IsDBNull(fs.Fields("sunit").Value) = False Then Vfields(vidx) = fs.Fields("sunit").Value
                        vidx = vidx + 1
                        Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                        Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("sqty1").Value), 2)
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Amtvar / fs.Fields("sqty1").Value), 2)
                            vidx = vidx + 1
                            ' On an order row the amount shown is the ordered amount itself, made
                            ' positive.
                            Vfields(vidx) = funcGetRateDecimal(Amtvar, 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + Amtvar, 2)
                            vidx = vidx + 1
                        End If

                    Else
                        ' A single-unit order row uses the aliased unit and qty1 fields: unit at
                        ' 6, Ord. Qty at 7, and with price on, price at 10 and Amount at 11.
                        If IsDBNull(fs.Fields("unit").Value) = False Then Vfields(vidx) = fs.Fields("unit").Value
                        vidx = vidx + 1
                        Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                        Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("qty1").Value), 2)
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Amtvar / fs.Fields("qty1").Value), 2)
                            vidx = vidx + 1
                            Vfields(vidx) = funcGetRateDecimal(Amtvar, 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + Amtvar, 2)
                            vidx = vidx + 1
                        End If
                    End If
                    ' The whole 41-entry array becomes the item text and its subitems; the view
                    ' shows only as many as there are columns.
                    Dim ItemX1 As ListViewItem = New ListViewItem(Vfields)
                    ' Tag joins vchcode, series and vchtype with semicolons, ending in a
                    ' semicolon, so code reading the selected row can reach its source voucher.
                    ItemX1.Tag = fs.Fields("vchcode").Value & ";" & fs.Fields("series").Value & ";" & fs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ItemX1)
                Else
                    ' Adjustment rows take the ordered amount (tlamt), made positive, as the base
                    ' for price and value; their own amt field is not read.
                    If IsDBNull(fs.Fields("tlamt").Value) Then
                        Totamt1 = 0
                    Else
                        If fs.Fields("tlamt").Value < 0 Then
                            Totamt1 = fs.Fields("tlamt").Value * -1
                        Else
                            Totamt1 = fs.Fields("tlamt").Value
                        End If
                    End If

                    Vfields(vidx) = fs.Fields("refno").Value
                    vidx = vidx + 1
                    If AppGlobals.Comp_CompanyDateType = mDateAsPerAcYear Then
                        Vfields(vidx) = mGetDate(CDate(fs.Fields("dated").Value))
                    Else
                        Vfields(vidx) = Format((fs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    vidx = vidx + 1

                    If AppGlobals.Comp_CompanyDateType = mDateAsPerAcYear Then
                        Vfields(vidx) = mGetDate(CDate(fs.Fields("duedate").Value))
                    Else
                        Vfields(vidx) = Format((fs.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    vidx = vidx + 1
                    Vfields(vidx) = Trim(fs.Fields("vchno").Value)
                    vidx = vidx + 1
                    Vfields(vidx) = Cn_Master.Vchtype2ShortName(fs.Fields("vchtype").Value)
                    vidx = vidx + 1
                    Vfields(vidx) = fs.Fields("pname").Value
                    vidx = vidx + 1
                    ' In "All" mode each unit group does the same steps: show the adjusted
                    ' quantity unsigned and sum it, negate the field, update that unit's running
                    ' balance, then show the balance unsigned as Pending.
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(fs.Fields("munit").Value) = False Then Vfields(vidx) = fs.Fields("munit").Value
                        vidx = vidx + 1
                        ' Ord. Qty stays blank on adjustment rows.
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        ' The adjusted quantity is shown and totalled as an absolute value, so the
                        ' Adj. Qty footer sums magnitudes whatever sign the data carries.
                        If fs.Fields("mqty1").Value < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("mqty1").Value * -1), 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("mqty1").Value), 2)
                            vidx = vidx + 1
                        End If
                        ' A null ordered total counts as 0 when it seeds the balance.
                        If IsDBNull(fs.Fields("tlmqty1").Value) = True Then
                            Tlmqty1 = 0
                        Else
                            Tlmqty1 = fs.Fields("tlmqty1").Value
                        End If
                        ' The current row's mqty1 field in the recordset is overwritten with its
                        ' negation and read back just below, so the balance moves opposite to the
                        ' sign of mqty1.
                        fs.Fields("mqty1").Value = fs.Fields("mqty1").Value * (-1)
                        ' The first adjustment row of the whole report seeds the balance with its
                        ' ordered total; later rows only add to it, and it is not reset when refno
                        ' or date changes. Example: ordered 100 and mqty1 30 give 100 - 30 = 70,
                        ' and a next row with mqty1 20 gives 50.
                        If TotalMqtyvar = 0 Then
                            TotalMqty1 = Tlmqty1 + fs.Fields("mqty1").Value
                            TotalMqtyvar = 1
                        Else
                            TempMqty = TotalMqty1 + fs.Fields("mqty1").Value
                            TotalMqty1 = TempMqty
                        End If
                        ' Pending shows the balance unsigned; no footer total is kept for the
                        ' Pending columns.
                        If TotalMqty1 < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(TotalMqty1 * -1, 2)

                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(TotalMqty1, 2)
                            vidx = vidx + 1
                        End If

                        ' Price is ordered amount over ordered quantity, read from tlmqty1 on this
                        ' row; 500 over 100 gives 5.00.
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Totamt1 / fs.Fields("tlmqty1").Value), 2)
                            vidx = vidx + 1
                        End If


                        ' The alternate group repeats these steps with aqty1, tlaqty1 and its own
                        ' balance TotalAqty1.
                        If IsDBNull(fs.Fields("aunit").Value) = False Then Vfields(vidx) = fs.Fields("aunit").Value

                        vidx = vidx + 1

                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        ' Adjusted alternate quantity is shown and summed unsigned, as for the
                        ' main unit.
                        If fs.Fields("aqty1").Value < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("aqty1").Value * -1), 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("aqty1").Value), 2)
                            vidx = vidx + 1
                        End If

                        If IsDBNull(fs.Fields("tlaqty1").Value) = True Then
                            Tlaqty1 = 0
                        Else
                            Tlaqty1 = fs.Fields("tlaqty1").Value
                        End If
                        ' Negating aqty1 makes a value of 30 lower TotalAqty1 by 30.
                        fs.Fields("aqty1").Value = fs.Fields("aqty1").Value * (-1)
                        If TotalAqtyvar = 0 Then
                            TotalAqty1 = Tlaqty1 + fs.Fields("aqty1").Value
                            TotalAqtyvar = 1
                        Else
                            TempAqty = TotalAqty1 + fs.Fields("aqty1").Value
                            TotalAqty1 = TempAqty
                        End If

                        ' The alternate balance is shown unsigned in its Pending cell.
                        If TotalAqty1 < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(TotalAqty1 * -1, 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(TotalAqty1, 2)
                            vidx = vidx + 1
                        End If

                        ' Alternate price is the same ordered amount over the alternate ordered
                        ' total.
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Totamt1 / fs.Fields("tlaqty1").Value), 2)
                            vidx = vidx + 1
                        End If


                        ' The sub group repeats the steps with sqty1, tlsqty1 and TotalSqty1.
                        If IsDBNull(fs.Fields("sunit").Value) = False Then Vfields(vidx) = fs.Fields("sunit").Value
                        vidx = vidx + 1

                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        If fs.Fields("sqty1").Value < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("sqty1").Value * -1), 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("sqty1").Value), 2)
                            vidx = vidx + 1
                        End If

                        If IsDBNull(fs.Fields("tlsqty1").Value) = True Then
                            Tlsqty1 = 0
                        Else
                            Tlsqty1 = fs.Fields("tlsqty1").Value
                        End If

                        ' Negating sqty1 makes a value of 30 lower TotalSqty1 by 30.
                        fs.Fields("sqty1").Value = fs.Fields("sqty1").Value * (-1)
                        If TotalSqtyvar = 0 Then
                            TotalSqty1 = Tlsqty1 + fs.Fields("sqty1").Value
                            TotalSqtyvar = 1
                        Else
                            TempSqty = TotalSqty1 + fs.Fields("sqty1").Value
                            TotalSqty1 = TempSqty
                        End If
                        If TotalSqty1 < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(TotalSqty1 * -1, 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(TotalSqty1, 2)
                            vidx = vidx + 1
                        End If

                        ' The Amount cell uses the main-unit price and the main pending balance
                        ' TotalMqty1 even inside the sub group, for example 500 / 100 * 70 =
                        ' 350.00; it is summed into the Amount footer at index 21 with price on.
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Totamt1 / fs.Fields("tlsqty1").Value), 2)
                            vidx = vidx + 1
                            Vfields(vidx) = funcGetRateDecimal(CDbl((Totamt1 / fs.Fields("tlmqty1").Value) * TotalMqty1), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl((Totamt1 / fs.Fields("tlmqty1").Value) * TotalMqty1), 2)
                            vidx = vidx + 1
                        End If

                    Else
                        ' A single-unit adjustment row follows the same steps as a group in "All"
                        ' mode, using unit, qty1, tlqty1 and TotalQty.
                        If IsDBNull(fs.Fields("unit").Value) = False Then Vfields(vidx) = fs.Fields("unit").Value
                        vidx = vidx + 1
                        Vfields(vidx) = ""
                        vidx = vidx + 1
                        ' The adjusted quantity goes into index 8 unsigned and is summed into
                        ' footer slot 8.
                        If fs.Fields("qty1").Value < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("qty1").Value * -1), 2)
                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(CDbl(fs.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl(fs.Fields("qty1").Value), 2)
                            vidx = vidx + 1
                        End If

                        ' A null ordered total counts as 0 when seeding TotalQty.
                        If IsDBNull(fs.Fields("tlqty1").Value) = True Then
                            Tlqty1 = 0
                        Else
                            Tlqty1 = fs.Fields("tlqty1").Value
                        End If
                        ' After negation a qty1 of 30 lowers TotalQty by 30.
                        fs.Fields("qty1").Value = fs.Fields("qty1").Value * (-1)

                        ' TotalQty is seeded once per report from the first adjustment row's
                        ' ordered total and then carried across every later adjustment row.
                        If TotalQtyVar = 0 Then
                            TotalQty = Tlqty1 + fs.Fields("qty1").Value
                            TotalQtyVar = 1
                        Else
                            TempQty = TotalQty + fs.Fields("qty1").Value
                            TotalQty = TempQty
                        End If
                        ' The pending balance is shown unsigned at index 9.
                        If TotalQty < 0 Then
                            Vfields(vidx) = funcGetRateDecimal(TotalQty * -1, 2)

                            vidx = vidx + 1
                        Else
                            Vfields(vidx) = funcGetRateDecimal(TotalQty, 2)
                            vidx = vidx + 1

                        End If


                        ' Price is ordered amount over ordered quantity, and Amount is that price
                        ' times the signed balance: 500 / 100 * 70 = 350.00, summed into footer
                        ' slot 11.
                        If ReportFilters(7) = "Y" Then
                            Vfields(vidx) = funcGetRateDecimal(CDbl(Totamt1 / fs.Fields("tlqty1").Value), 2)
                            vidx = vidx + 1
                            Vfields(vidx) = funcGetRateDecimal(CDbl((Totamt1 / fs.Fields("tlqty1").Value) * TotalQty), 2)
                            If Len(Trim(Throw_Total_Footer(vidx))) = 0 Then Throw_Total_Footer(vidx) = 0
                            Throw_Total_Footer(vidx) = funcGetRateDecimal(CDbl(Throw_Total_Footer(vidx)) + CDbl((Totamt1 / fs.Fields("tlqty1").Value) * TotalQty), 2)
                            vidx = vidx + 1
                        End If

                    End If
                    ' The adjustment row is added with the same tag layout as order rows.
                    Dim ItemX1 As ListViewItem = New ListViewItem(Vfields)
                    ItemX1.Tag = fs.Fields("vchcode").Value & ";" & fs.Fields("series").Value & ";" & fs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ItemX1)
                End If
                ' Both row kinds advance here; an abort exits before this, leaving the remaining
                ' rows unread.
                fs.MoveNext()
            Loop
        End If


        ' These view settings are applied on both paths, including the one that skips the rebuild.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' On both paths the method finishes by raising reportAbort and tmpentercnt and hiding the
        ' bar; DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
