' Builds a ListView report of pending sale orders or pending indents for one item, party,
' reference, MC and bin. Each order line appears next to the adjustments posted against it, with a
' running pending balance. A single UNION ALL query returns two kinds of row, sorted by date and
' voucher: order rows (method 1) carrying their ordered quantities and amount, and adjustment rows
' (method 2) carrying negated adjusted quantities plus the total ordered quantity and amount. The
' row loop turns each record into a string array whose positions match the columns added earlier,
' and adds column totals into Throw_Total_Footer at the same indices. The caller's ReportReload
' flag and the shared AppGlobals.reportAbort flag let a repeated click stop a running report
' instead of starting another.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Drawing.Printing

Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 "Due" to filter on due date instead of voucher date, 6 unit mode
    ''' ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 reference
    ''' code, 9 record type, 10 MC name, 11 bin name. The labels, list, progress bar and footer
    ''' array are filled in place, and this method only ever sets ReportReload to True.
    ''' </summary>
    Sub loadSaleOrdersItemWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar,
                     ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                     ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                     ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                     ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim qrystring As String
        Dim col As Integer
        ' Cell texts for one list row; the index of each entry equals the position of its column,
        ' so the write order below must follow the column order built above.
        Dim itemArr() As String
        Dim itminList As ListViewItem

        ' Absolute amount for the current row: the order amount on order rows and the total order
        ' amount on adjustment rows. On adjustment rows it is made negative just before it is
        ' added to the footer.
        Dim X1 As Double
        ' Running pending balance for the single-unit modes: newordqty carries the balance,
        ' newtotqty is a 0/1 flag marking whether the balance has been seeded, newqty is a
        ' temporary, and loadqty is the total ordered quantity of the current row.
        Dim newordqty, newtotqty, newqty, loadqty As Double
        ' Running balance variables for the main unit in "All" mode, used the same way as the
        ' single-unit set above.
        Dim mnewordqty, mnewtotqty, mnewqty, mtloadqty As Double
        ' Running balance variables for the alternate unit in "All" mode.
        Dim anewordqty, anewtotqty, anewqty, atloadqty As Double
        ' Running balance variables for the sub unit in "All" mode.
        Dim snewordqty, snewtotqty, snewqty, stloadqty As Double
        ' Date clause on alias ip that is appended to every correlated subquery, so the per-row
        ' sums cover the same period as the outer rows.
        Dim datefromcase As String

        '******** Very Important Find Master By Passign Partycode 
        Dim mpcode As Long

        'if report already running and clik again then abort the report
        If RefreshReport.Checked = True And ReportReload = True Then
            'use same line for all reports
            AppGlobals.tmpentercnt = True
            ' The row loop checks this flag before each record, so a report that is already
            ' running leaves its loop at the next record and keeps the rows it has already added.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run, such as the repaint of the now hidden progress
            ' bar, before falling through to the common ending.
            Application.DoEvents()
        Else
            ' Marks a run in progress through the ByRef parameter, so a later call with refresh
            ' checked takes the abort branch instead of starting again.
            ReportReload = True

            ' mtyp is the voucher type inserted into every "vchtype in(...)" clause. When
            ' ReportFilters(9) matches neither branch, mtyp and mpcode both stay 0 and the heading
            ' text is left unchanged.
            Dim mtyp As Long
            ' Record types 37, 38 and 39 select the indent report with voucher type 31.
            If (ReportFilters.Item(9) = 37 Or ReportFilters.Item(9) = 39 Or ReportFilters.Item(9) = 38) Then
                LableHading.Text = "Pending Indent Details"
                mtyp = 31
                ' For indents the party name is resolved as master type 11; for sale orders it is
                ' resolved as master type 2.
                mpcode = (MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0))
            ElseIf (ReportFilters.Item(9) = 3 Or ReportFilters.Item(9) = 5) Then
                LableHading.Text = "Pending Sale Orders - Item Wise Details"
                mtyp = 12
                mpcode = (MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0))
            End If

            ' Items and columns are removed first so this run's columns are not appended after
            ' those of a previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called with the header and footer labels and the footer totals array before any
            ' total is accumulated in the loop.
            cleargrid(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            cleargrid(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '******************* Column Heading Details **************
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The six fixed columns take indices 0 to 5; the quantity groups start at index 6.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode each unit gets Unit, Ord., Adj. and Pending columns plus an optional
            ' Price, and only the sub-unit group adds Amount. With prices shown: main 6 to 10,
            ' alternate 11 to 15, sub 16 to 20, Amount 21. Without prices: main 6 to 9, alternate
            ' 10 to 13, sub 14 to 17.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Every mode other than "All" shows one unit group: Unit 6, Ord. 7, Adj. 8,
                ' Pending 9, and with prices shown Price 10 and Amount 11.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            '******************* END Column Heading Details **************

            '********************* Show Company Header ***************************
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                ' Both range dates follow the company date setting, either the alternate calendar
                ' or dd-MM-yyyy; ReportFilters(3) and (4) must be convertible by CDate.
                Lbl_Header2.Text = "Date From : " & ToAltDate(ReportFilters(3)) & " To : " & ToAltDate(ReportFilters(4))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' These header labels show the raw filter names as given, not the codes looked up
            ' later for the query.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)



            '*********************End company Header   ***************************

            '********************* Filter Condition  ***************************
            If ReportFilters(5) = "Due" Then
                ' Both ends of the range are inclusive. The column tested, due date or voucher
                ' date, matches the one used by the outer WHERE clauses below.
                datefromcase = " and ip.duedate >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" & _
                                "  and ip.duedate <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "
            Else
                datefromcase = " and ip.dated >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" & _
                               "  and ip.dated <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "
            End If

            '********************* END Filter Condition  ***************************
            ReDim itemArr(40)
            Dim tcnt As Long = -1
            ' Reference code and record type are converted to Long once, so they are inserted into
            ' the SQL as bare numbers.
            Dim mrefcode As Long = CLng(ReportFilters(8))
            Dim mrectype As Long = CLng(ReportFilters(9))
            ' First SELECT of the union, for order lines. The series comes from tran1, and the
            ' item and party names come from master1, each through a correlated subquery on the
            ' current vchitemref row.
            qrystring = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," &
                          "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Ordered main quantity of this order line: the sum of method 1 rows with the same
                ' item, MC, bin, reference and voucher within the dates. The tl and p columns are
                ' constant 0 in this half only so that both SELECTs line up column by column.
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names come from the item's master row (mastertype 6): v1 points to the main
                ' unit's master record, v4 to the alternate and v8 to the sub unit.
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' Ordered alternate quantity, with the same conditions as the main quantity above.
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  aqty1,0 as tlaqty1,0 as paqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' Ordered sub quantity, with the same conditions as the main quantity above.
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  sqty1,0 as tlsqty1,0 as psqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' In single-unit modes the chosen quantity is aliased qty1 and its unit is aliased
                ' unit, so the row loop reads the same field names whichever unit was picked.
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  qty1,0 as tlqty1,0 as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  qty1,0 as tlqty1,0 as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as  qty1,0 as tlqty1,0 as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums the amount of all matching order lines of the item, MC, bin and reference
            ' in the range. Unlike the quantity subqueries it has no vchcode condition, so it is
            ' not limited to this voucher.
            qrystring = qrystring & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  amt,0 as tlamt"


            ' Outer filter for the order half: method 1, the chosen record type and voucher type,
            ' and the date range on due date or voucher date.
            If ReportFilters(5) = "Due" Then
                qrystring = qrystring & "  from vchitemref where  method=1 and rectype = " & mrectype & "  and vchtype in(" & mtyp & ")  " & _
                                        "  and duedate >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" & _
                                        "  and duedate <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "

            Else
                qrystring = qrystring & "  from vchitemref where  method=1 and rectype = " & mrectype & "  and vchtype in(" & mtyp & ") " &
                                        "  and dated >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" &
                                        "  and dated <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "

            End If


            ' Item, MC and bin names are turned into codes through master types 6, 11 and 130,
            ' which restricts order rows to the selected item in that MC and bin.
            qrystring = qrystring & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "

            ' mpcode comes from the record-type branch above; it is 0 when neither branch matched.
            qrystring = qrystring & " and partycode = " & mpcode & ""


            ' Single quotes in the reference number are doubled so the text stays one SQL string
            ' literal.
            qrystring = qrystring & " and refno = '" & Replace(ReportFilters(1), "'", "''") & "' and refcode =" & mrefcode & "  and rectype = " & mrectype & ""

            ' Every plain selected column is grouped, so each distinct order line appears once,
            ' carrying its correlated sums.
            qrystring = qrystring & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL keeps duplicate rows. The second SELECT must produce the same number of
            ' columns in the same order as the first, in every unit mode.
            qrystring = qrystring & " union all "
            ' Second SELECT of the union, for adjustment rows (method 2). Its outer WHERE filters
            ' only on method, record type, dates and reference code, with no item, party, MC or
            ' bin condition.
            qrystring = qrystring & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," &
                          "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Adjusted main quantity: the method 2 sum for the same voucher, multiplied by -1;
                ' the row loop later shows its absolute value.
                qrystring = qrystring & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode ) as mqty1,"
                ' tlmqty1 is the total ordered main quantity over all matching order lines, with
                ' no voucher condition. The row loop uses it as the starting pending balance and
                ' as the divisor for price.
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlmqty1,"
                ' pmqty1 sums main quantity for the reference and dates across every method, since
                ' it has no method condition.
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as pmqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' Alternate adjusted, ordered-total and all-method sums, built the same way as the
                ' main ones above.
                qrystring = qrystring & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as aqty1,"
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlaqty1,"
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as paqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' Sub-unit adjusted, ordered-total and all-method sums, built the same way as the
                ' main ones above.
                qrystring = qrystring & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as sqty1,"
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlsqty1,"
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as psqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit versions: adjusted quantity as qty1, total ordered as tlqty1 and the
                ' all-method sum as pqty1, matching the aliases of the first half.
                qrystring = qrystring & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as qty1,"
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlqty1,"
                qrystring = qrystring & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                qrystring = qrystring & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as qty1,"
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlqty1,"
                qrystring = qrystring & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                qrystring = qrystring & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & " and ip.vchcode = vchitemref.vchcode) as qty1,"
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlqty1,"
                qrystring = qrystring & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "" & datefromcase & ") as pqty1,"
                qrystring = qrystring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated sum of adjustment amounts. tlamt is the total ordered amount,
            ' which the row loop uses as X1 for price and pending value.
            qrystring = qrystring & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & mrectype & " and ip.refcode=" & mrefcode & "  and ip.method=2" & datefromcase & ") as amt,"
            qrystring = qrystring & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & mtyp & ")  and ip.rectype = " & mrectype & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & mrefcode & "  and ip.method=1" & datefromcase & ") as  tlamt"
            ' Date filter for the adjustment half, on the same column as the order half.
            If ReportFilters(5) = "Due" Then
                qrystring = qrystring & "  from vchitemref where method=2 and rectype = " & mrectype & "" &
                                        "  and duedate >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" &
                                        "  and duedate <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "
            Else
                qrystring = qrystring & "  from vchitemref where method=2 and rectype = " & mrectype & " " &
                                        "  and dated >= " & LTF_wide_format(CDate(ReportFilters(3)), 0, False) & "" &
                                        "  and dated <= " & LTF_wide_format(CDate(ReportFilters(4)), 0, False) & " "
            End If

            qrystring = qrystring & " and refcode =" & mrefcode & ""
            ' Rows are sorted by date, then voucher, then item and line numbers. The running
            ' pending balance in the loop is computed in this order.
            qrystring = qrystring & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' All running totals start at zero. The 0 in each ...totqty flag makes the first
            ' adjustment row seed its balance from the ordered total.
            newordqty = 0
            newtotqty = 0
            newqty = 0
            loadqty = 0
            X1 = 0
            mnewordqty = 0
            mnewtotqty = 0
            mnewqty = 0
            mtloadqty = 0
            anewordqty = 0
            anewtotqty = 0
            anewqty = 0
            atloadqty = 0
            snewordqty = 0
            snewtotqty = 0
            snewqty = 0
            stloadqty = 0
            Dim RSItem1 As New Recordset
            ' The whole SQL text runs in one call, and the returned recordset is walked forward
            ' with MoveNext.
            RSItem1 = QueryExecutor.RunSqlQueryReturn(qrystring, 1)

            Dim itemCount As Integer
            ' Counting from 1 means the first record already moves the bar; for example, record 5
            ' of 20 gives 5 / 20 * 100 = 25.
            itemCount = 1

            While (RSItem1.EOF = False)
                'Function abort use same line in every loop
                If (AppGlobals.reportAbort = True) Then
                    ' Leaving here skips the remaining records but still runs the common ending
                    ' below.
                    Exit While
                End If

                PrgressBar.Value = (itemCount / RSItem1.RecordCount) * 100
                itemCount = itemCount + 1

                ' Cells 0 to 37 are blanked so values from a previous row, whose kind or layout
                ' may differ, cannot show up in this one.
                itemArr(0) = ""
                itemArr(1) = ""
                itemArr(2) = ""
                itemArr(3) = ""
                itemArr(4) = ""
                itemArr(5) = ""
                itemArr(6) = ""
                itemArr(7) = ""
                itemArr(8) = ""
                itemArr(9) = ""
                itemArr(10) = ""
                itemArr(11) = ""
                itemArr(12) = ""
                itemArr(13) = ""
                itemArr(14) = ""
                itemArr(15) = ""
                itemArr(16) = ""
                itemArr(17) = ""
                itemArr(18) = ""
                itemArr(19) = ""
                itemArr(20) = ""
                itemArr(21) = ""
                itemArr(22) = ""
                itemArr(23) = ""
                itemArr(24) = ""
                itemArr(25) = ""
                itemArr(26) = ""
                itemArr(27) = ""
                itemArr(28) = ""
                itemArr(29) = ""
                itemArr(30) = ""
                itemArr(31) = ""
                itemArr(32) = ""
                itemArr(33) = ""
                itemArr(34) = ""
                itemArr(35) = ""
                itemArr(36) = ""
                itemArr(37) = ""

                ' col always points to the next cell to fill, and each write is followed by an
                ' increment.
                col = 0

                ' method 1 rows come from the order half of the union; every other row is an
                ' adjustment from the second half.
                If RSItem1.Fields("method").Value = 1 Then
                    '************************  Sale Order From Vchitem. table
                    If IsDBNull(RSItem1.Fields("amt").Value) = True Then
                        ' X1 is the absolute order amount, and 0 when the sum is null; for
                        ' example, an amt of -500 gives 500.
                        X1 = 0
                    ElseIf RSItem1.Fields("amt").Value < 0 Then
                        X1 = RSItem1.Fields("amt").Value * (-1)
                    Else : X1 = RSItem1.Fields("amt").Value
                    End If

                    ' The first six cells (reference, date, due date, voucher number, type, party)
                    ' are filled the same way for both kinds of row.
                    itemArr(col) = RSItem1.Fields("refno").Value
                    col = col + 1

                    If (AppGlobals.Comp_CompanyDateType = AltDateType) Then
                        itemArr(col) = ToAltDate(RSItem1.Fields("dated").Value)
                    Else
                        itemArr(col) = Format(CDate(RSItem1.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    col = col + 1

                    If (AppGlobals.Comp_CompanyDateType = AltDateType) Then
                        itemArr(col) = ToAltDate(RSItem1.Fields("duedate").Value)
                    Else
                        itemArr(col) = Format(CDate(RSItem1.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    col = col + 1

                    ' A negative vchcode shows the reference number in the voucher number column
                    ' instead of vchno.
                    If RSItem1.Fields("vchcode").Value < 0 Then
                        itemArr(col) = Trim(RSItem1.Fields("refno").Value)
                        col = col + 1

                    Else
                        itemArr(col) = Trim(RSItem1.Fields("vchno").Value)
                        col = col + 1
                    End If

                    itemArr(col) = MasterData.Vchtype2ShortName(RSItem1.Fields("vchtype").Value)
                    col = col + 1

                    ' pname is the party of this voucher row, looked up from master1 by partycode.
                    itemArr(col) = RSItem1.Fields("pname").Value
                    col = col + 1

                    If ReportFilters(6) = "All" Then
                        itemArr(col) = RSItem1.Fields("munit").Value
                        col = col + 1
                        ' On order rows only the Ord. column holds a quantity; Adj. and Pending
                        ' stay blank.
                        itemArr(col) = FormatDecimal(RSItem1.Fields("mqty1").Value, 2)
                        ' An empty footer entry is first set to 0 so the addition starts from a
                        ' number. Totals use the same index as the list column, so footer sums
                        ' line up with their columns.
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("mqty1").Value), 2)
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is X1 divided by this line's ordered quantity; for example, X1
                            ' 1000 and mqty1 50 give 20.00. amt covers all matching order lines,
                            ' not just this voucher.
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("mqty1").Value, 2)
                            col = col + 1
                        End If


                        itemArr(col) = RSItem1.Fields("aunit").Value
                        col = col + 1
                        ' Alternate quantity, added to its own footer column like the main one.
                        itemArr(col) = FormatDecimal(RSItem1.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("aqty1").Value), 2)
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If ReportFilters(7) = "Y" Then
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("aqty1").Value, 2)
                            col = col + 1
                        End If


                        itemArr(col) = RSItem1.Fields("sunit").Value
                        col = col + 1
                        ' Sub quantity, added to its own footer column like the main one.
                        itemArr(col) = FormatDecimal(RSItem1.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("sqty1").Value), 2)
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If ReportFilters(7) = "Y" Then
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("sqty1").Value, 2)
                            col = col + 1
                            ' The Amount cell shows X1 and adds it to the Amount footer total.
                            itemArr(col) = FormatDecimal(X1, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + X1, 2)
                            col = col + 1
                        End If
                    Else
                        ' Single-unit order row: one unit group read from the unit and qty1
                        ' aliases, then price and amount when prices are on.
                        itemArr(col) = RSItem1.Fields("unit").Value
                        col = col + 1
                        itemArr(col) = FormatDecimal(RSItem1.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("qty1").Value), 2)
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If ReportFilters(7) = "Y" Then
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("qty1").Value, 2)
                            col = col + 1
                            itemArr(col) = FormatDecimal(X1, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + X1, 2)
                            col = col + 1
                        End If
                    End If

                    ' The list item takes the whole array; only entries up to the last header
                    ' column are displayed.
                    itminList = New ListViewItem(itemArr)
                    ' The tag packs voucher code, series and voucher type, separated by semicolons
                    ' with a trailing semicolon, for code that reads the selected row.
                    itminList.Tag = RSItem1.Fields("vchcode").Value & ";" & RSItem1.Fields("series").Value & ";" & RSItem1.Fields("vchtype").Value & ";"

                    MastList.Items.Add(itminList)

                Else

                    ' ************ Code for total quantity aaily 
                    If IsDBNull(RSItem1.Fields("tlamt").Value) = True Then
                        ' On adjustment rows X1 is the absolute total ordered amount (tlamt), and
                        ' 0 when null, so price and pending value are based on the whole order.
                        X1 = 0
                    ElseIf RSItem1.Fields("tlamt").Value < 0 Then
                        X1 = RSItem1.Fields("tlamt").Value * (-1)
                    Else : X1 = RSItem1.Fields("tlamt").Value
                    End If


                    itemArr(col) = RSItem1.Fields("refno").Value
                    col = col + 1


                    If (AppGlobals.Comp_CompanyDateType = AltDateType) Then
                        itemArr(col) = ToAltDate(RSItem1.Fields("dated").Value)
                    Else
                        itemArr(col) = Format(CDate(RSItem1.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    col = col + 1


                    If (AppGlobals.Comp_CompanyDateType = AltDateType) Then
                        itemArr(col) = ToAltDate(RSItem1.Fields("duedate").Value)
                    Else
                        itemArr(col) = Format(CDate(RSItem1.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    col = col + 1

                    If RSItem1.Fields("vchcode").Value < 0 Then
                        itemArr(col) = Trim(RSItem1.Fields("refno").Value)
                        col = col + 1

                    Else
                        itemArr(col) = Trim(RSItem1.Fields("vchno").Value)
                        col = col + 1
                    End If

                    itemArr(col) = MasterData.Vchtype2ShortName(RSItem1.Fields("vchtype").Value)
                    col = col + 1

                    itemArr(col) = RSItem1.Fields("pname").Value
                    col = col + 1

                    If ReportFilters(6) = "All" Then
                        ' Adjustment rows leave Ord. blank and put the absolute adjusted quantity
                        ' under Adj. The footer also adds the absolute value, so Adj. totals are
                        ' never reduced by the sign flip in the query.
                        itemArr(col) = RSItem1.Fields("munit").Value
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If RSItem1.Fields("mqty1").Value < 0 Then
                            itemArr(col) = FormatDecimal(RSItem1.Fields("mqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("mqty1").Value * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal(RSItem1.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("mqty1").Value), 2)

                            col = col + 1
                        End If

                        ' A null ordered total counts as 0 for the balance. The price below still
                        ' divides by the raw field.
                        If IsDBNull(RSItem1.Fields("tlmqty1").Value) = True Then
                            mtloadqty = 0
                        Else : mtloadqty = RSItem1.Fields("tlmqty1").Value
                        End If

                        ' The first adjustment row seeds the balance as ordered total minus its
                        ' own quantity, and later rows subtract from the carried value. For
                        ' example, tlmqty1 100 and mqty1 30 give 70, and a next row with 20 gives
                        ' 50. Nothing resets the flag inside the loop, so the balance carries
                        ' across every later adjustment row of the result.
                        If mnewtotqty = 0 Then
                            mnewordqty = mtloadqty - RSItem1.Fields("mqty1").Value
                            mnewtotqty = 1
                        Else
                            mnewqty = mnewordqty - RSItem1.Fields("mqty1").Value
                            mnewordqty = mnewqty
                        End If

                        ' Only the displayed figure is made absolute; mnewordqty keeps its sign
                        ' for the pending-value calculation at the end of the row.
                        If mnewordqty < 0 Then
                            itemArr(col) = FormatDecimal((mnewordqty * (-1)), 2)
                            col = col + 1
                        Else : itemArr(col) = FormatDecimal((mnewordqty), 2)
                            col = col + 1
                        End If


                        If ReportFilters(7) = "Y" Then
                            ' Price per main unit is the total ordered amount divided by the total
                            ' ordered main quantity; for example, 1000 / 100 gives 10.00.
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlmqty1").Value, 2)
                            col = col + 1
                        End If

                        itemArr(col) = RSItem1.Fields("aunit").Value
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1

                        ' Alternate adjusted quantity, shown and totalled as an absolute value
                        ' like the main one.
                        If RSItem1.Fields("aqty1").Value < 0 Then
                            itemArr(col) = FormatDecimal(RSItem1.Fields("aqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("aqty1").Value * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal(RSItem1.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("aqty1").Value), 2)
                            col = col + 1
                        End If

                        If IsDBNull(RSItem1.Fields("tlaqty1").Value) = True Then
                            atloadqty = 0
                        Else : atloadqty = RSItem1.Fields("tlaqty1").Value
                        End If

                        ' The alternate balance is seeded and carried with its own flag,
                        ' independently of the main balance.
                        If anewtotqty = 0 Then
                            anewordqty = atloadqty - RSItem1.Fields("aqty1").Value
                            anewtotqty = 1
                        Else
                            anewqty = anewordqty - RSItem1.Fields("aqty1").Value
                            anewordqty = anewqty
                        End If

                        If anewordqty < 0 Then
                            itemArr(col) = FormatDecimal((anewordqty * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal((anewordqty), 2)
                            col = col + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Alternate price uses the same total order amount, divided by the
                            ' total ordered alternate quantity.
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlaqty1").Value, 2)
                            col = col + 1
                        End If

                        itemArr(col) = RSItem1.Fields("sunit").Value
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        ' Sub adjusted quantity, shown and totalled as an absolute value like the
                        ' main one.
                        If RSItem1.Fields("sqty1").Value < 0 Then
                            itemArr(col) = FormatDecimal(RSItem1.Fields("sqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("sqty1").Value * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal(RSItem1.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("sqty1").Value), 2)
                            col = col + 1
                        End If

                        If IsDBNull(RSItem1.Fields("tlsqty1").Value) = True Then
                            stloadqty = 0
                        Else : stloadqty = RSItem1.Fields("tlsqty1").Value
                        End If

                        ' The sub balance is seeded and carried with its own flag, independently
                        ' of the other two units.
                        If snewtotqty = 0 Then
                            snewordqty = stloadqty - RSItem1.Fields("sqty1").Value
                            snewtotqty = 1
                        Else
                            snewqty = snewordqty - RSItem1.Fields("sqty1").Value
                            snewordqty = snewqty
                        End If

                        If snewordqty < 0 Then
                            itemArr(col) = FormatDecimal((snewordqty * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal((snewordqty), 2)
                            col = col + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlsqty1").Value, 2)
                            col = col + 1
                        End If
                        ' In "All" mode the pending value always uses the main unit: price times
                        ' the signed main balance, for example 1000 / 100 * 70 = 700.00. This cell
                        ' is written whatever ReportFilters(7) holds.
                        itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlmqty1").Value * mnewordqty, 2)
                        ' X1 was non-negative, so this makes it zero or negative. The displayed
                        ' cell above was already built from the positive value, while the footer
                        ' add below takes the pending value off the Amount total: with the numbers
                        ' above the footer changes by -700.
                        If X1 > 0 Then X1 = X1 * (-1) Else X1 = X1
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(X1 / RSItem1.Fields("tlmqty1").Value * mnewordqty), 2)
                        col = col + 1

                    Else

                        ' Single-unit adjustment row: the same steps as the main unit in "All"
                        ' mode, using qty1, tlqty1 and the newordqty balance.
                        itemArr(col) = RSItem1.Fields("unit").Value
                        col = col + 1
                        itemArr(col) = ""
                        col = col + 1
                        If RSItem1.Fields("qty1").Value < 0 Then
                            itemArr(col) = FormatDecimal(RSItem1.Fields("qty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("qty1").Value * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal(RSItem1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(RSItem1.Fields("qty1").Value), 2)
                            col = col + 1
                        End If

                        If IsDBNull(RSItem1.Fields("tlqty1").Value) = True Then
                            loadqty = 0
                        Else : loadqty = RSItem1.Fields("tlqty1").Value
                        End If

                        ' Same seeding rule as the main unit; for example, tlqty1 40 and qty1 10
                        ' give 30 on the first adjustment row.
                        If newtotqty = 0 Then
                            newordqty = loadqty - RSItem1.Fields("qty1").Value
                            newtotqty = 1
                        Else
                            newqty = newordqty - RSItem1.Fields("qty1").Value
                            newordqty = newqty
                        End If

                        If newordqty < 0 Then
                            itemArr(col) = FormatDecimal((newordqty * (-1)), 2)
                            col = col + 1
                        Else
                            itemArr(col) = FormatDecimal((newordqty), 2)
                            col = col + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlqty1").Value, 2)
                            col = col + 1
                            ' Pending value is price times the signed balance; the Price and
                            ' Amount cells both appear only when prices are shown.
                            itemArr(col) = FormatDecimal(X1 / RSItem1.Fields("tlqty1").Value * newordqty, 2)
                            ' Negating X1 here makes the footer Amount total go down by the
                            ' pending value, while the cell keeps the positive figure.
                            If X1 > 0 Then X1 = X1 * (-1) Else X1 = X1
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(X1 / RSItem1.Fields("tlqty1").Value * newordqty), 2)
                            col = col + 1
                        End If


                    End If

                    itminList = New ListViewItem(itemArr)
                    ' The tag is built the same way as on order rows, so code reading the
                    ' selection sees one format for both kinds of row.
                    itminList.Tag = RSItem1.Fields("vchcode").Value & ";" & RSItem1.Fields("series").Value & ";" & RSItem1.Fields("vchtype").Value & ";"

                    MastList.Items.Add(itminList)

                End If
                ' Moves to the next record; the loop ends at EOF or when the abort flag is found
                ' set.
                RSItem1.MoveNext()


            End While
        End If

        ' These display settings are applied after both branches, including the abort branch.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags end up True after a normal finish as well as after an abort, so either path
        ' leaves the same shared state.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending window messages, such as the repaint of the list and the hidden
        ' progress bar, before returning.
        Application.DoEvents()

    End Sub
End Class
