' Fills a details-mode ListView with an item-wise listing of one reference: the rows for the
' chosen party, reference number, item, MC and bin within a date range, with quantity columns for
' each unit and optional price and amount columns. One UNION ALL query returns two kinds of rows.
' Method 1 rows are shown as ordered quantity. Method 2 rows are shown as adjusted quantity, with
' a pending balance kept in local variables and carried from row to row in the query's date order.
' Column totals build up in Throw_Total_Footer at the same index as the column they sum. The
' shared AppGlobals.reportAbort flag stops the row loop and is set True on every exit, and
' OrderRate supplies the per-unit rate used to price method 2 rows.
Partial Public Class ChallanRepModule

#Region "Purchase Return Challan Perform"

    ''' <summary>
    ''' Builds or stops the listing depending on RefreshReport and ReportReload. ReportFilters is
    ''' read by position: 0 party name, 1 reference number, 2 item name, 3 and 4 the from and to
    ''' dates, 5 "Due" to filter by due date instead of voucher date, 6 the unit mode ("ALL",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 and 9 the numeric
    ''' reference code and record type, 10 MC name and 11 bin name. Names are turned into codes
    ''' through MasterData.MasterName2Code before they go into the SQL.
    ''' </summary>
    Public Sub loadPurcReturnChallanItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
         ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
         ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
         ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
         ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' will is compared with AppGlobals.Comp_CompanyDateType wherever a date is written. On a
        ' match the date goes through Dayfmt; otherwise it is formatted as dd-MM-yyyy. The header
        ' and both date columns use the same test, so they agree.
        Const will As String = CompanyDateTypeAD
        ' One-based count of rows read, used only to work out the progress percentage.
        Dim BackgrndReportCount As Long

        ' When RefreshReport is checked and ReportReload is True, this call only raises the abort
        ' flags and hides the progress bar, and the current rows stay in place. The build branch
        ' sets ReportReload True and this branch does not reset it, so further calls with the box
        ' checked keep taking this path.
        If RefreshReport.Checked = True And ReportReload = True Then

            ' These are the same flag values the method leaves at its end; nothing in this method
            ' sets them back to False.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False

            ' Lets the form process pending messages so the hidden progress bar is repainted
            ' before the method returns.
            Application.DoEvents()

        Else

            ' Marks the list as loaded through the ByRef argument, so a later call while
            ' RefreshReport is checked goes to the stop branch instead of rebuilding.
            ReportReload = True
            ' Rows and columns are both cleared because the column set depends on this call's unit
            ' mode and price flag, and the fill loop writes values by column position.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Throw_Total_Footer is handed to Footerclear with the header and footer labels before
            ' any totals are added. The loop treats a blank total slot as 0, so sums start from
            ' whatever Footerclear leaves in each slot.
            Footerclear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Footerclear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The six leading columns, indexes 0 to 5, are the same in every layout. The column
            ' order here must match the order in which the loop fills RowData and
            ' Throw_Total_Footer, because all three are addressed by the same running index.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' "ALL" mode adds three unit groups, with Main starting at index 6. With prices on,
            ' each group has six columns, Alt starts at 12, Sub starts at 18, and the list has 24
            ' columns. With prices off, each group has four columns and the list has 18.
            If ReportFilters.Item(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

                ' Price and Amount follow a group's pending column only when filter 7 is "Y". The
                ' loop makes the same test at the same points, so the indexes stay aligned.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any mode other than "ALL" gets a single group at indexes 6 to 9, plus Price and
                ' Amount at 10 and 11 when enabled, for 12 or 10 columns in all.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            If AppGlobals.Comp_CompanyDateType = will Then
                ' The header shows the filter's from and to dates in the same format chosen for
                ' the date columns below.
                Lbl_Header2.Text = "From : " & Dayfmt(CDate(ReportFilters.Item(3))) & " To : " & Dayfmt(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' The header labels repeat the raw bin, item and MC names from the filters, not the
            ' codes they resolve to.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)

            ' list_columns1 is called only after the columns exist, with the report's key and the
            ' list.
            list_columns1("PurcReturnChallanItemwisedet", MastList)
            ' RowData has 41 slots, more than the 24 columns of the widest layout. A ListViewItem
            ' built from it gets one entry per slot, and the list displays only as many entries as
            ' it has columns.
            Dim RowData(40) As String
            Dim RowIndex As Integer
            Dim j As Long = -1

            ' The reference code and record type are converted once and then joined into every
            ' subquery as numbers. CLng raises an error for a non-numeric filter value, before any
            ' query runs.
            Dim FilterRefCode As Long = CLng(ReportFilters.Item(8))
            Dim FilterRecType As Long = CLng(ReportFilters.Item(9))

            ' The first half of the union selects method 1 rows of voucher type 4. It adds per-row
            ' lookups: the voucher's series from tran1, and the item and party names from master1.
            Dim Str As String = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str = Str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters.Item(6) = "ALL" Then
                ' mqty1 sums Mainqty over every method 1, type 4 row with the same item, MC, bin,
                ' reference code and record type. It has no voucher condition, so each method 1
                ' row carries the total for the whole reference. tlmqty1 and pmqty1 are constant 0
                ' here so that this half has the same columns, in the same order, as the second
                ' half, which UNION ALL requires.
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes in two steps: take the v1 value of the item's master1 row,
                ' then read the name of the master1 row with that code. The alternate and sub
                ' units use v4 and v8 in the same way.
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "


            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit modes alias the chosen quantity as qty1, tlqty1 and pqty1 and its
                ' unit as unit. The loop can then read one set of names whichever unit was picked.
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "


            End If

            ' amt is the reference-wide total method 1 amount. tlamt is fixed at 0 here to line up
            ' with the second half's columns.
            Str = Str & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as amt,0 as tlamt"

            ' When filter 5 is "Due", duedate is bounded by the from and to dates; any other value
            ' bounds dated. DateFormat.SavDate renders both dates into the SQL text.
            If ReportFilters.Item(5) = "Due" Then
                Str = Str & "  from vchitemref where  method=1 and rectype = " & FilterRecType & "  and vchtype in(4)  "
                Str = Str & " and duedate>=" & DateFormat.SavDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & DateFormat.SavDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Str = Str & "  from vchitemref where  method=1 and rectype = " & FilterRecType & "  and vchtype in(4)  "
                Str = Str & " and dated>=" & DateFormat.SavDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & DateFormat.SavDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' The outer rows are limited to one item, MC, bin, party and reference. Every row the
            ' loop sees therefore belongs to the same running balance.
            Str = Str & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            Str = Str & " and partycode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            ' Doubling single quotes keeps a reference number that contains an apostrophe inside
            ' the SQL string literal.
            Str = Str & " and refno = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode =" & FilterRefCode & "  and rectype = " & FilterRecType & ""

            ' Grouping by the voucher-level columns collapses several lines of one voucher into a
            ' single row. Every other output column is a scalar subquery keyed on these grouped
            ' values.
            Str = Str & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"
            ' UNION ALL appends the second half without removing duplicates. Both halves return
            ' the same column names, so the loop reads either kind of row with the same field
            ' names.
            Str = Str & " union all "

            ' The second half produces method 2 rows with the same series, item-name and
            ' party-name lookups as the first half.
            Str = Str & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str = Str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters.Item(6) = "ALL" Then
                ' In this half, mqty1 is the negated Mainqty sum of method 2 rows for this voucher
                ' only, because vchcode must match. tlmqty1 repeats the reference-wide method 1
                ' total from the first half, and pmqty1 sums every method for the voucher. The
                ' loop turns mqty1 and tlmqty1 into the adjusted and pending figures.
                Str = Str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as mqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlmqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as pmqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                ' The alternate unit repeats the three-part pattern with AltQty: negated
                ' per-voucher method 2 sum, reference-wide method 1 total, and all-method voucher
                ' sum.
                Str = Str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as aqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlaqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as paqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                ' The sub unit repeats the same three-part pattern with SubQty and reads its unit
                ' name through v8.
                Str = Str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as sqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlsqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as psqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "


            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit modes build the same three sums for the chosen quantity under the
                ' shared names qty1, tlqty1 and pqty1.
                Str = Str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as qty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Str = Str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as qty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                Str = Str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as qty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & ") as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            End If

            ' Here amt is the negated method 2 amount for the voucher, and tlamt is the
            ' reference-wide method 1 amount. The loop prices method 2 rows from tlamt, not from
            ' amt.
            Str = Str & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=2) as amt,"
            Str = Str & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)  and ip.rectype = " & FilterRecType & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & FilterRefCode & "  and ip.method=1) as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' This half selects rows by method 2 and record type without the voucher type 4
                ' condition of the first half. It applies the same choice between due date and
                ' voucher date.
                Str = Str & "  from vchitemref where method=2 and rectype = " & FilterRecType & " "
                Str = Str & " and duedate>=" & DateFormat.SavDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & DateFormat.SavDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Str = Str & "  from vchitemref where method=2 and rectype = " & FilterRecType & " "
                Str = Str & " and dated>=" & DateFormat.SavDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & DateFormat.SavDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            Str = Str & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            Str = Str & " and partycode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            Str = Str & " and refno = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode =" & FilterRefCode & "  and rectype = " & FilterRecType & ""

            ' Ordering by date, then reference number, then method puts method 1 rows ahead of
            ' method 2 rows of the same date. The pending balance is built up in this order, so a
            ' different order changes every pending figure after the first.
            Str = Str & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' Running state for single-unit mode. Credit_Qty is the pending balance. Purch_Qty is
            ' 0 until the first method 2 row seeds the balance and 1 after. TempCredit_Qty and
            ' Temp_PurchQty hold each row's intermediate values.
            Dim Credit_Qty, Purch_Qty, TempCredit_Qty, Temp_PurchQty As Double
            ' The same running state for the main unit in "ALL" mode, with PurchQty as its seed
            ' flag.
            Dim CreditQty, PurchQty, TempCreditQty, TempPurchQty As Double
            ' The same running state for the alternate unit in "ALL" mode, with PurchAltQty as its
            ' seed flag.
            Dim CreditAltQty, PurchAltQty, TempCreditAltQty, TempPurchAltQty As Double
            ' The same running state for the sub unit in "ALL" mode, with PurchSubQty as its seed
            ' flag.
            Dim CreditSubQty, PurchSubQty, TempCreditSubQty, TempPurchSubQty As Double

            ' Every seed flag starts at 0, so the first method 2 row of each unit seeds its
            ' balance from the reference total instead of adding to a previous balance.
            Credit_Qty = 0
            Purch_Qty = 0
            TempCredit_Qty = 0
            Temp_PurchQty = 0

            CreditQty = 0
            PurchQty = 0
            TempCreditQty = 0
            TempPurchQty = 0

            CreditAltQty = 0
            PurchAltQty = 0
            TempCreditAltQty = 0
            TempPurchAltQty = 0

            CreditSubQty = 0
            PurchSubQty = 0
            TempCreditSubQty = 0
            TempPurchSubQty = 0

            Dim n_RecordSet As New ADODB.Recordset
            ' The whole query runs once, and the loop then walks the returned recordset forward.
            n_RecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(Str, 1)
            BackgrndReportCount = 1

            While n_RecordSet.EOF = False
                ' reportAbort is the only early exit. Rows already added stay in the list, and the
                ' recordset is still closed after the loop.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' For example, on the 3rd of 8 rows the value is CInt(3 / 8 * 100) = CInt(37.5) =
                ' 38, because CInt rounds halves to the even number. The last row gives 100.
                PrgressBar.Value = CInt((BackgrndReportCount / n_RecordSet.RecordCount) * 100)
                BackgrndReportCount = BackgrndReportCount + 1


                ' Blanking the slots on each row matters because RowData is reused and some slots
                ' are written only conditionally, such as a unit name that is DBNull. Without the
                ' reset, a value from the previous row would show.
                RowData(0) = ""
                RowData(1) = ""
                RowData(2) = ""
                RowData(3) = ""
                RowData(4) = ""
                RowData(5) = ""
                RowData(6) = ""
                RowData(7) = ""
                RowData(8) = ""
                RowData(9) = ""
                RowData(10) = ""
                RowData(11) = ""
                RowData(12) = ""
                RowData(13) = ""
                RowData(14) = ""
                RowData(15) = ""
                RowData(16) = ""
                RowData(17) = ""
                RowData(18) = ""
                RowData(19) = ""
                RowData(20) = ""
                RowData(21) = ""
                RowData(22) = ""
                RowData(23) = ""
                RowData(24) = ""
                RowData(25) = ""
                RowData(26) = ""
                RowData(27) = ""
                RowData(28) = ""
                RowData(29) = ""
                RowData(30) = ""
                RowData(31) = ""
                RowData(32) = ""
                RowData(33) = ""
                RowData(34) = ""
                RowData(35) = ""
                RowData(36) = ""
                RowData(37) = ""

                ' RowIndex is advanced after every slot, blank ones included, so each value lands
                ' at its column's index and the matching footer index.
                RowIndex = 0

                ' Method 1 rows fill the ordered-quantity column and leave the adjusted and
                ' pending columns blank. All other rows take the Else branch.
                If n_RecordSet.Fields("method").Value = 1 Then
                    RowData(RowIndex) = n_RecordSet.Fields("refno").Value
                    RowIndex = RowIndex + 1
                    ' Both date columns use the same format test as the header.
                    If AppGlobals.Comp_CompanyDateType = will Then
                        RowData(RowIndex) = Dayfmt(n_RecordSet.Fields("dated").Value)
                    Else
                        RowData(RowIndex) = Format(n_RecordSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    RowIndex = RowIndex + 1
                    If AppGlobals.Comp_CompanyDateType = will Then
                        RowData(RowIndex) = Dayfmt(n_RecordSet.Fields("duedate").Value)
                    Else
                        RowData(RowIndex) = Format(n_RecordSet.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    RowIndex = RowIndex + 1
                    ' The voucher number is trimmed before display.
                    RowData(RowIndex) = Trim(n_RecordSet.Fields("vchno").Value)
                    RowIndex = RowIndex + 1
                    ' The Type column shows the short name that MasterData returns for the row's
                    ' vchtype.
                    RowData(RowIndex) = AppGlobals.MasterData.Vchtype2ShortName(n_RecordSet.Fields("vchtype").Value)
                    RowIndex = RowIndex + 1
                    RowData(RowIndex) = n_RecordSet.Fields("pname").Value
                    RowIndex = RowIndex + 1
                    If ReportFilters.Item(6) = "ALL" Then
                        RowData(RowIndex) = n_RecordSet.Fields("munit").Value
                        RowIndex = RowIndex + 1
                        ' Each quantity written is also added into Throw_Total_Footer at the same
                        ' index. A blank slot is first set to 0 so CDbl succeeds. The sum is
                        ' stored back as formatted text and parsed again on the next row.
                        RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("mqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                        Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("mqty1").Value)), 2)
                        RowIndex = RowIndex + 1
                        ' On method 1 rows the adjusted and pending slots stay blank but still
                        ' take their positions.
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the reference-wide amount divided by the reference-wide
                            ' main quantity; for example, amt 500 over mqty1 20 gives 25.00.
                            ' Amount shows amt unchanged and adds it to its own footer slot.
                            RowData(RowIndex) = NumFormat.Unit((n_RecordSet.Fields("amt").Value / n_RecordSet.Fields("mqty1").Value), 2)
                            RowIndex = RowIndex + 1

                            RowData(RowIndex) = NumFormat.Unit(n_RecordSet.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("amt").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                        ' A DBNull unit name leaves the slot blank from the reset at the top of
                        ' the loop, and RowIndex still advances.
                        If Not IsDBNull(n_RecordSet.Fields("aunit").Value) Then RowData(RowIndex) = n_RecordSet.Fields("aunit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("aqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                        Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("aqty1").Value)), 2)
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The same total amount is divided by the alternate quantity. With amt
                            ' 500 and aqty1 4, the alternate price is 125.00, while the amount
                            ' column again shows 500.00.
                            RowData(RowIndex) = NumFormat.Unit((n_RecordSet.Fields("amt").Value / n_RecordSet.Fields("aqty1").Value), 2)
                            RowIndex = RowIndex + 1
                            RowData(RowIndex) = NumFormat.Unit(n_RecordSet.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("amt").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                        If Not IsDBNull(n_RecordSet.Fields("sunit").Value) Then RowData(RowIndex) = n_RecordSet.Fields("sunit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("sqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                        Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("sqty1").Value)), 2)
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The sub group is priced the same way, from the total amount over
                            ' sqty1, and its Amount footer adds amt once more.
                            RowData(RowIndex) = NumFormat.Unit((n_RecordSet.Fields("amt").Value / n_RecordSet.Fields("sqty1").Value), 2)
                            RowIndex = RowIndex + 1
                            RowData(RowIndex) = NumFormat.Unit(n_RecordSet.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("amt").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                    Else
                        ' A single-unit row writes unit, ordered quantity, two blanks, and
                        ' optionally price and amount, at indexes 6 to 11.
                        RowData(RowIndex) = n_RecordSet.Fields("unit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("qty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                        Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("qty1").Value)), 2)
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        If ReportFilters.Item(7) = "Y" Then
                            RowData(RowIndex) = NumFormat.Unit((n_RecordSet.Fields("amt").Value / n_RecordSet.Fields("qty1").Value), 2)
                            RowIndex = RowIndex + 1
                            RowData(RowIndex) = NumFormat.Unit(n_RecordSet.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("amt").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                    End If
                    ' The Tag packs vchcode, series and vchtype into one string, each followed by
                    ' a semicolon, so the row can be traced back to its voucher.
                    Dim RowData1 As New ListViewItem(RowData)
                    RowData1.Tag = n_RecordSet.Fields("vchcode").Value & ";" & n_RecordSet.Fields("series").Value & ";" & n_RecordSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(RowData1)
                Else
                    ' A method 2 row fills the same six leading columns, then puts its quantity in
                    ' the adjusted column and the running balance in the pending column.
                    RowData(RowIndex) = n_RecordSet.Fields("refno").Value
                    RowIndex = RowIndex + 1
                    If AppGlobals.Comp_CompanyDateType = will Then
                        RowData(RowIndex) = Dayfmt(n_RecordSet.Fields("dated").Value)
                    Else
                        RowData(RowIndex) = Format(n_RecordSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    RowIndex = RowIndex + 1
                    If AppGlobals.Comp_CompanyDateType = will Then
                        RowData(RowIndex) = Dayfmt(n_RecordSet.Fields("duedate").Value)
                    Else
                        RowData(RowIndex) = Format(n_RecordSet.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    RowIndex = RowIndex + 1
                    RowData(RowIndex) = Trim(n_RecordSet.Fields("vchno").Value)
                    RowIndex = RowIndex + 1
                    RowData(RowIndex) = AppGlobals.MasterData.Vchtype2ShortName(n_RecordSet.Fields("vchtype").Value)
                    RowIndex = RowIndex + 1
                    RowData(RowIndex) = n_RecordSet.Fields("pname").Value
                    RowIndex = RowIndex + 1
                    If ReportFilters.Item(6) = "ALL" Then
                        RowData(RowIndex) = n_RecordSet.Fields("munit").Value
                        RowIndex = RowIndex + 1
                        ' The ordered-quantity slot is blank on method 2 rows.
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        ' The adjusted column shows the absolute value of mqty1, and the footer
                        ' adds that absolute value. Both -5 and 5 show as 5.00 and add 5.
                        If n_RecordSet.Fields("mqty1").Value < 0 Then
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("mqty1").Value * -1)), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("mqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("mqty1").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                        ' tlmqty1 is DBNull when the reference has no matching method 1 rows; 0 is
                        ' used in that case.
                        If IsDBNull(n_RecordSet.Fields("tlmqty1").Value) Then
                            TempPurchQty = 0
                        Else
                            TempPurchQty = n_RecordSet.Fields("tlmqty1").Value
                        End If

                        ' Flips the sign of mqty1 inside the recordset. The balance and amount
                        ' lines below read the flipped value, so moving this line changes both.
                        n_RecordSet.Fields("mqty1").Value = (n_RecordSet.Fields("mqty1").Value * -1)

                        ' Worked example: tlmqty1 is 20, and mqty1 arrives as 5 because the
                        ' voucher's method 2 Mainqty sums to -5. The flip gives -5, so the first
                        ' method 2 row sets CreditQty to 20 + -5 = 15 and PurchQty to 1. A next
                        ' row arriving as 3 gives 15 + -3 = 12. Later rows ignore their own
                        ' tlmqty1.
                        If PurchQty = 0 Then
                            CreditQty = (TempPurchQty + n_RecordSet.Fields("mqty1").Value)
                            PurchQty = 1
                        Else
                            TempCreditQty = (CreditQty + n_RecordSet.Fields("mqty1").Value)
                            CreditQty = TempCreditQty
                        End If

                        ' Pending shows the absolute value of the running balance, so -2 shows as
                        ' 2.00. Pending is not added to any footer total.
                        If CreditQty < 0 Then
                            RowData(RowIndex) = NumFormat.Unit((CreditQty * -1), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CreditQty, 2)
                            RowIndex = RowIndex + 1
                        End If
                        ' The rate is OrderRate(tlamt, tlmqty1), the reference-wide method 1
                        ' amount per main unit, so 500 over 20 gives 25.00.
                        If ReportFilters.Item(7) = "Y" Then
                            RowData(RowIndex) = NumFormat.Unit(OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlmqty1").Value), 2)
                            RowIndex = RowIndex + 1

                            ' Amount multiplies that rate by mqty1 * -1, which undoes the flip and
                            ' uses the quantity with its sign as read from the query. A rate of 25
                            ' with mqty1 read as 5 gives 125.00, and the same value is added to
                            ' the footer slot.
                            RowData(RowIndex) = NumFormat.Unit(((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlmqty1").Value) * (n_RecordSet.Fields("mqty1").Value * -1))), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlmqty1").Value) * (n_RecordSet.Fields("mqty1").Value * -1)))), 2)
                            RowIndex = RowIndex + 1
                        End If
                        ' The alternate group repeats the main group's steps with aqty1, tlaqty1,
                        ' CreditAltQty and PurchAltQty, at the indexes that follow the main group.
                        If Not IsDBNull(n_RecordSet.Fields("aunit").Value) Then RowData(RowIndex) = n_RecordSet.Fields("aunit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        ' As with the main unit, the adjusted alternate quantity is shown and
                        ' totalled as an absolute value.
                        If n_RecordSet.Fields("aqty1").Value < 0 Then
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("aqty1").Value * -1)), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("aqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("aqty1").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If

                        ' When the reference has no method 1 alternate total, the balance is
                        ' seeded from 0.
                        If IsDBNull(n_RecordSet.Fields("tlaqty1").Value) Then
                            TempPurchAltQty = 0
                        Else
                            TempPurchAltQty = n_RecordSet.Fields("tlaqty1").Value
                        End If

                        n_RecordSet.Fields("aqty1").Value = (n_RecordSet.Fields("aqty1").Value * -1)

                        ' The alternate balance is seeded once from the reference total and then
                        ' reduced row by row, in the same way as the main balance.
                        If PurchAltQty = 0 Then
                            CreditAltQty = (TempPurchAltQty + n_RecordSet.Fields("aqty1").Value)
                            PurchAltQty = 1
                        Else
                            TempCreditAltQty = (CreditAltQty + n_RecordSet.Fields("aqty1").Value)
                            CreditAltQty = TempCreditAltQty
                        End If

                        ' The pending alternate balance is shown without its sign.
                        If CreditAltQty < 0 Then
                            RowData(RowIndex) = NumFormat.Unit((CreditAltQty * -1), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CreditAltQty, 2)
                            RowIndex = RowIndex + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The alternate rate uses the same tlamt divided by tlaqty1. Its
                            ' amount is that rate times the alternate quantity as read from the
                            ' query.
                            RowData(RowIndex) = NumFormat.Unit(OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlaqty1").Value), 2)
                            RowIndex = RowIndex + 1

                            RowData(RowIndex) = NumFormat.Unit(((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlaqty1").Value) * (n_RecordSet.Fields("aqty1").Value * -1))), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlaqty1").Value) * (n_RecordSet.Fields("aqty1").Value * -1)))), 2)
                            RowIndex = RowIndex + 1
                        End If

                        ' The sub group repeats the same steps with sqty1, tlsqty1, CreditSubQty
                        ' and PurchSubQty.
                        If Not IsDBNull(n_RecordSet.Fields("sunit").Value) Then RowData(RowIndex) = n_RecordSet.Fields("sunit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        If n_RecordSet.Fields("sqty1").Value < 0 Then
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("sqty1").Value * -1)), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("sqty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("sqty1").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If
                        If IsDBNull(n_RecordSet.Fields("tlsqty1").Value) Then
                            TempPurchSubQty = 0
                        Else
                            TempPurchSubQty = n_RecordSet.Fields("tlsqty1").Value
                        End If
                        n_RecordSet.Fields("sqty1").Value = (n_RecordSet.Fields("sqty1").Value * -1)

                        ' The sub balance seeds from tlsqty1 on the first method 2 row and adds
                        ' each flipped sqty1 after that.
                        If PurchSubQty = 0 Then
                            CreditSubQty = (TempPurchSubQty + n_RecordSet.Fields("sqty1").Value)
                            PurchSubQty = 1
                        Else
                            TempCreditSubQty = (CreditSubQty + n_RecordSet.Fields("sqty1").Value)
                            CreditSubQty = TempCreditSubQty
                        End If

                        If CreditSubQty < 0 Then
                            RowData(RowIndex) = NumFormat.Unit((CreditSubQty * -1), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CreditSubQty, 2)
                            RowIndex = RowIndex + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            RowData(RowIndex) = NumFormat.Unit(OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlsqty1").Value), 2)
                            RowIndex = RowIndex + 1

                            RowData(RowIndex) = NumFormat.Unit(((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlsqty1").Value) * (n_RecordSet.Fields("sqty1").Value * -1))), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlsqty1").Value) * (n_RecordSet.Fields("sqty1").Value * -1)))), 2)
                            RowIndex = RowIndex + 1
                        End If

                    Else
                        ' A single-unit method 2 row repeats the main-group steps under the shared
                        ' names, at indexes 6 to 11, using Credit_Qty and Purch_Qty.
                        RowData(RowIndex) = n_RecordSet.Fields("unit").Value
                        RowIndex = RowIndex + 1
                        RowData(RowIndex) = ""
                        RowIndex = RowIndex + 1
                        ' The adjusted quantity is shown and totalled as an absolute value, as in
                        ' the "ALL" groups.
                        If n_RecordSet.Fields("qty1").Value < 0 Then
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("qty1").Value * -1)), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(CDbl(n_RecordSet.Fields("qty1").Value), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl(n_RecordSet.Fields("qty1").Value)), 2)
                            RowIndex = RowIndex + 1
                        End If

                        If IsDBNull(n_RecordSet.Fields("tlqty1").Value) Then
                            Temp_PurchQty = 0
                        Else
                            Temp_PurchQty = n_RecordSet.Fields("tlqty1").Value
                        End If
                        n_RecordSet.Fields("qty1").Value = (n_RecordSet.Fields("qty1").Value * -1)

                        ' For example, with tlqty1 20 and qty1 flipped to -5, the first row gives
                        ' Credit_Qty 15 and every later row subtracts from that.
                        If Purch_Qty = 0 Then
                            Credit_Qty = (Temp_PurchQty + n_RecordSet.Fields("qty1").Value)
                            Purch_Qty = 1
                        Else
                            TempCredit_Qty = (Credit_Qty + n_RecordSet.Fields("qty1").Value)
                            Credit_Qty = TempCredit_Qty
                        End If

                        ' The pending column shows Credit_Qty without its sign.
                        If Credit_Qty < 0 Then
                            RowData(RowIndex) = NumFormat.Unit((Credit_Qty * -1), 2)
                            RowIndex = RowIndex + 1
                        Else
                            RowData(RowIndex) = NumFormat.Unit(Credit_Qty, 2)
                            RowIndex = RowIndex + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' Rate and amount follow the main-unit rule: tlamt over tlqty1, times
                            ' the quantity as read from the query.
                            RowData(RowIndex) = NumFormat.Unit(OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlqty1").Value), 2)
                            RowIndex = RowIndex + 1

                            RowData(RowIndex) = NumFormat.Unit(((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlqty1").Value) * (n_RecordSet.Fields("qty1").Value * -1))), 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then : Throw_Total_Footer(RowIndex) = 0 : End If
                            Throw_Total_Footer(RowIndex) = NumFormat.Unit((CDbl(Throw_Total_Footer(RowIndex)) + CDbl((OrderRate(n_RecordSet.Fields("tlamt").Value, n_RecordSet.Fields("tlqty1").Value) * (n_RecordSet.Fields("qty1").Value * -1)))), 2)
                            RowIndex = RowIndex + 1
                        End If

                    End If
                    ' Method 2 rows carry the same vchcode, series and vchtype Tag as method 1
                    ' rows.
                    Dim RowData1 As New ListViewItem(RowData)
                    RowData1.Tag = n_RecordSet.Fields("vchcode").Value & ";" & n_RecordSet.Fields("series").Value & ";" & n_RecordSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(RowData1)
                End If
                ' Moves to the next row. The EOF test at the top of the loop ends the walk after
                ' the last row.
                n_RecordSet.MoveNext()

            End While
            ' The recordset is closed whether the loop ran to the end or stopped on reportAbort.
            n_RecordSet.Close()

        End If

        ' These display settings are applied on both branches, including the stop branch.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The flags are set True on every exit, including after a full build. Nothing here resets
        ' reportAbort, so it must be False when a build starts, or the loop leaves at its first
        ' row without adding any.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        ' Lets the form repaint the list and the hidden progress bar before control returns to the
        ' caller.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Gives the per-unit rate used to price method 2 rows: a reference-wide amount divided by a
    ''' reference-wide quantity, both passed as raw recordset values.
    ''' </summary>
    Private Function OrderRate(ByVal TotalAmt As Object, ByVal TotalQty As Object) As Object
        ' A DBNull quantity, which occurs when the reference has no method 1 rows, gives a rate of
        ' 0 instead of a division.
        If IsDBNull(TotalQty) Then Return 0
        ' Late-bound division of the two Object values; for example, 500 and 20 give 25.
        Return TotalAmt / TotalQty
    End Function

#End Region

End Class
