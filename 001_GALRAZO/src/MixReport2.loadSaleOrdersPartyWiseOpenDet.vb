' Builds a detail report of pending open sale orders for one party into a ListView, for the single
' reference, item, MC and bin chosen through ReportFilters. One UNION ALL query returns two kinds
' of rows: method-1 rows carry ordered quantities and amounts, and method-2 rows carry each
' voucher's adjustment along with the ordered totals, sorted by date, reference number and method.
' The row loop writes each record into MyRow at a moving column index c. It adds numeric cells
' into Throw_Total_Footer at the same index so the footer totals line up with the columns. It also
' keeps running pending balances across method-2 rows. The column layout, the SELECT list and the
' loop's cell order all branch on ReportFilters(6) and ReportFilters(7), and they must be kept in
' step.
Imports System.Data.SqlClient
Imports ADODB

Imports System.Math
Imports System.Drawing.Printing
Imports System.Globalization

Partial Public Class MixReport2

#Region "Sale Order"


    ''' <summary>
    ''' Reads ReportFilters by index: 0 is the party name, 1 the reference number, 2 the item name,
    ''' 3 and 4 the from and to dates, 5 "Due" to filter on due date, 6 the unit mode (All, Main,
    ''' Alternate or Sub), 7 "Y" to add price and amount columns, 8 the reference code, 9 the record
    ''' type, 10 the MC name and 11 the bin name. Throw_Total_Footer receives column totals indexed
    ''' by ListView column position. ReportReload is written back to the caller.
    ''' </summary>
    Public Sub loadSaleOrdersPartyWiseOpenDet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, _
                                        ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), _
                                        ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, _
                                        ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, _
                                        ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, _
                                        ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, _
                                        ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds the cell texts of the row being built; each slot is addressed by c, which equals
        ' the ListView column that the cell lands in.
        Dim MyRow As String()
        Dim xx As System.Windows.Forms.ListViewItem
        Dim c As Integer
        Dim mst As Long
        Dim sql As String

        ' When the refresh box is checked and a report is already loaded, the call only stops a
        ' running load: it raises the flag the row loop checks, hides the progress bar and lets
        ' pending UI messages run. ReportReload stays True, so every later call takes this path
        ' while the box stays checked, until the caller clears the flag or the box is unchecked.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible() = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport checked takes the
            ' stop path above instead of rebuilding the report.
            ReportReload = True
            LableHading.Text = "Pending Sale Open Orders - Party Wise Details"
            ' Old rows and columns are removed before the new layout is added, because the column
            ' set changes with the unit mode and the price option.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first six columns (indexes 0 to 5) appear in every layout, and the loop fills
            ' the same six cells in this order for both method-1 and method-2 rows.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            ' In All mode, three blocks follow, one each for the main, alternate and sub units.
            ' Each block has unit, ordered, adjusted and pending columns, plus price and amount
            ' when ReportFilters(7) is "Y". With price on there are 24 columns (0 to 23), for
            ' example main pending at 9 and alternate unit at 12; without price there are 18. The
            ' block order here must match the order in which the loop advances c.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' With price on, the alternate block covers columns 12 to 17; without price it
                ' covers 10 to 13.
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' With price on, the sub block covers columns 18 to 23; without price it covers 14
                ' to 17.
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' The single-unit modes show one block: unit at 6, ordered at 7, adjusted at 8,
                ' pending at 9, and price and amount at 10 and 11 when enabled.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If


            ' The date header follows the company date setting: getDateConversion output when it
            ' is DateTypeMiladi, otherwise day-month-year text. Each row's date and due-date cells
            ' make the same choice.
            If AppGlobals.Comp_CompanyDateType = DateTypeMiladi Then
                Lbl_Header2.Text = "From : " & getDateConversion(CDate(ReportFilters(3))) & " To : " & getDateConversion(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The header labels show the bin, party and MC filter names exactly as the caller
            ' passed them.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)

            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            Dim refCodeValue As Long
            Dim recTypeValue As Long
            ' The reference code and record type are spliced as text into many parts of the query.
            ' Any value that does not parse as a whole number in the invariant culture raises an
            ' ArgumentException before any SQL is built. This exit also skips the list settings
            ' and flag resets at the end of the method.
            If Not Long.TryParse(CStr(ReportFilters(8)), NumberStyles.Integer, CultureInfo.InvariantCulture, refCodeValue) _
               OrElse Not Long.TryParse(CStr(ReportFilters(9)), NumberStyles.Integer, CultureInfo.InvariantCulture, recTypeValue) Then
                Throw New ArgumentException("Reference code and record type must be whole numbers.")
            End If

            ' New String(40) gives 41 slots (0 to 40), which is more than the 24 cells of the
            ' widest layout.
            MyRow = New String(40) {}
            mst = -1

            ' This is the first half of the UNION ALL, which returns the method-1 rows. Along with
            ' the grouped key columns, it looks up the voucher's series code in tran1 and the item
            ' and party names in master1 by code.
            sql = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            ' Each unit mode adds its own quantity sums and unit name. All adds three sets named
            ' mqty1/aqty1/sqty1 with munit/aunit/sunit, and the other modes add one set named qty1
            ' with unit. The second half must produce the same columns in the same order, because
            ' UNION ALL pairs columns by position.
            If ReportFilters(6) = "All" Then

                ' Ordered quantity is the sum over every method-1 row with the same record type,
                ' item, MC, bin and reference code. It is not tied to this row's vchcode, so if
                ' two method-1 vouchers share the reference code, each row shows their combined
                ' total. The tl and p columns are constant 0 here only so they line up with the
                ' second half.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes from the master1 row whose code is the item's v1 value (v4
                ' for alternate, v8 for sub), and the item row must have mastertype 6.
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as munit, "

                ' The alternate sum repeats the main conditions using AltQty and fills aqty1, with
                ' zero placeholders for tlaqty1 and paqty1.
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as aunit, "

                ' The sub sum repeats the main conditions using SubQty and fills sqty1, with zero
                ' placeholders for tlsqty1 and psqty1.
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes select one of Mainqty, AltQty or SubQty under the common
                ' alias qty1, so the loop reads the same field names whatever the mode.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12) " & _
                " and ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "
            End If

            ' The method-1 amount uses the same conditions as the quantity sums. tlamt is 0 here
            ' only as a placeholder for the second half's column.
            sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(12) " & _
            " and ip.rectype = " & ReportFilters(9) & " " & _
            " and ip.itemcode=vchitemref.itemcode " & _
            " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
            " and ip.vchtype<>0 " & _
            "    and ip.refcode=" & ReportFilters(8) & " " & _
            " and ip.method=1) as amt,0 as tlamt"

            ' When ReportFilters(5) is "Due" the filter uses the due date, and anything else uses
            ' the voucher date. Both bounds are inclusive.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where " & _
                " method=1 and rectype = " & ReportFilters(9) & " " & _
                " and vchtype in(12) " & _
                " and duedate>=" & FromDateDMY(CDate(ReportFilters(3)), 0, False) & " " & _
                " and duedate<=" & FromDateDMY(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where " & _
                    " method=1 and rectype = " & ReportFilters(9) & " " & _
                   " and vchtype in(12) " & _
                   " and dated>=" & FromDateDMY(CDate(ReportFilters(3)), 0, False) & " " & _
                   " and dated<=" & FromDateDMY(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' The item, MC and bin names are turned into codes by MasterName2Code with the second
            ' argument shown, and each code is spliced in as text.
            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & _
                        " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11) & _
                        " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " "
            ' The party name is converted the same way, so the query returns rows for one item of
            ' one party at one MC and bin.
            sql = sql & " and partycode = " & (MasterData.MasterName2Code(ReportFilters(0), 2) & "")

            ' The reference number is the only string literal in the query, and any single quote
            ' in it is doubled so it stays one SQL string. Together with refcode and rectype, this
            ' narrows the results to one order reference. That is why the loop's running pending
            ' balances can carry across all rows without being reset.
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & " " & _
                  " and rectype = " & ReportFilters(9) & ""

            ' Grouping collapses repeated vchitemref rows of the same voucher and key into one
            ' report row. The quantities come from the correlated subqueries, not from the grouped
            ' rows.
            sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

            sql = sql & " union all "

            ' This is the second half, which returns method-2 rows, one per voucher, with the same
            ' leading columns as the first half.
            sql = sql & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The adjusted quantity covers this voucher alone: the method-2 sum correlated on
                ' vchcode, multiplied by -1. For example, a voucher whose matching rows sum to -30
                ' returns 30, and one summing to 30 returns -30.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
               " and ip.itemcode=vchitemref.itemcode" & _
               " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
               " and ip.vchtype<>0 " & _
               "    and ip.refcode=" & ReportFilters(8) & " " & _
               " and ip.method=2 " & _
               " and ip.vchcode=vchitemref.vchcode) as mqty1,"
                ' tlmqty1 repeats the method-1 ordered total for the whole reference, which is
                ' where the loop's running pending balance starts.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                                             " and ip.itemcode=vchitemref.itemcode" & _
                                             " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                                             " and ip.vchtype<>0 " & _
                                             "    and ip.refcode=" & ReportFilters(8) & " " & _
                                             " and ip.method=1) as tlmqty1,"
                ' pmqty1 sums this voucher's matching rows of any method.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode" & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.vchcode=vchitemref.vchcode) as pmqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as munit, "

                ' The alternate block follows the main pattern: this voucher's negated method-2
                ' AltQty, the reference's method-1 total, and this voucher's sum of any method.
                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                        " and ip.itemcode=vchitemref.itemcode" & _
                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                        " and ip.vchtype<>0 " & _
                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                        " and ip.method=2 " & _
                        " and ip.vchcode=vchitemref.vchcode) as aqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                    " and ip.itemcode=vchitemref.itemcode" & _
                    " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters(8) & " " & _
                    " and ip.method=1) as tlaqty1,"

                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                        " and ip.itemcode=vchitemref.itemcode" & _
                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                        " and ip.vchtype<>0 " & _
                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                        " and ip.vchcode=vchitemref.vchcode) as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as aunit, "

                ' The sub block follows the same pattern with SubQty, in the same column order as
                ' the first half's sub block.
                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                                        " and ip.itemcode=vchitemref.itemcode" & _
                                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                                        " and ip.vchtype<>0 " & _
                                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                                        " and ip.method=2 " & _
                                        " and ip.vchcode=vchitemref.vchcode) as sqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                        " and ip.itemcode=vchitemref.itemcode" & _
                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                        " and ip.vchtype<>0 " & _
                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                        " and ip.method=1) as tlsqty1,"

                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                                       " and ip.itemcode=vchitemref.itemcode" & _
                                       " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                                       " and ip.vchtype<>0 " & _
                                       "    and ip.refcode=" & ReportFilters(8) & " " & _
                                       " and ip.vchcode=vchitemref.vchcode) as psqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes compute the same three sums under the names qty1, tlqty1
                ' and pqty1 for whichever quantity column the mode selects.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
               " and ip.itemcode=vchitemref.itemcode" & _
               " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
               " and ip.vchtype<>0 " & _
               "    and ip.refcode=" & ReportFilters(8) & " " & _
               " and ip.method=2 " & _
               " and ip.vchcode=vchitemref.vchcode) as qty1,"

                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                " and ip.itemcode=vchitemref.itemcode" & _
                " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                " and ip.vchtype<>0 " & _
                "    and ip.refcode=" & ReportFilters(8) & " " & _
                " and ip.method=1) as tlqty1,"
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
              " and ip.itemcode=vchitemref.itemcode" & _
              " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
              " and ip.vchtype<>0 " & _
              "    and ip.refcode=" & ReportFilters(8) & " " & _
              " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                ' In Alternate mode the three sums read AltQty, keeping the qty1, tlqty1 and pqty1
                ' names.
                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                        " and ip.itemcode=vchitemref.itemcode" & _
                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                        " and ip.vchtype<>0 " & _
                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                        " and ip.method=2 " & _
                        " and ip.vchcode=vchitemref.vchcode) as qty1,"

                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                    " and ip.itemcode=vchitemref.itemcode" & _
                    " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters(8) & " " & _
                    " and ip.method=1) as tlqty1,"

                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
              " and ip.itemcode=vchitemref.itemcode" & _
              " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
              " and ip.vchtype<>0 " & _
              "    and ip.refcode=" & ReportFilters(8) & " " & _
              " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                ' In Sub mode the three sums read SubQty, keeping the same names.
                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                        " and ip.itemcode=vchitemref.itemcode" & _
                        " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                        " and ip.vchtype<>0 " & _
                        "    and ip.refcode=" & ReportFilters(8) & " " & _
                        " and ip.method=2 " & _
                        " and ip.vchcode=vchitemref.vchcode) as qty1,"

                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                    " and ip.itemcode=vchitemref.itemcode" & _
                    " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
                    " and ip.vchtype<>0 " & _
                    "    and ip.refcode=" & ReportFilters(8) & " " & _
                    " and ip.method=1) as tlqty1,"

                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
              " and ip.itemcode=vchitemref.itemcode" & _
              " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
              " and ip.vchtype<>0 " & _
              "    and ip.refcode=" & ReportFilters(8) & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                " and m.mastertype=6))as unit, "
            End If

            ' amt is this voucher's method-2 amount, negated. tlamt is the method-1 amount total
            ' for the reference, and the loop prices each adjustment from tlamt and the ordered
            ' total.
            sql = sql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
            " and ip.itemcode=vchitemref.itemcode" & _
            " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
            " and ip.vchtype<>0 " & _
            "    and ip.refcode=" & ReportFilters(8) & " " & _
            " and ip.method=2 " & _
            " and ip.vchcode=vchitemref.vchcode) as amt," & _
            " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
            " and ip.itemcode=vchitemref.itemcode" & _
            " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " " & _
            " and ip.vchtype<>0 " & _
            "    and ip.refcode=" & ReportFilters(8) & " " & _
            " and ip.method=1) as tlamt"

            ' Unlike the first half, the outer filter here has no vchtype condition. The choice
            ' between due date and voucher date is the same.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " " & _
                " and duedate>=" & FromDateDMY(CDate(ReportFilters(3)), 0, False) & " " & _
                " and duedate<=" & FromDateDMY(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & "" & _
                " and dated>=" & FromDateDMY(CDate(ReportFilters(3)), 0, False) & " " & _
                " and dated<=" & FromDateDMY(CDate(ReportFilters(4)), 0, False) & ""

            End If


            ' These item, MC, bin and party conditions match the first half, so both halves
            ' describe the same order line.
            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130) & " "
            sql = sql & " and partycode = " & (MasterData.MasterName2Code(ReportFilters(0), 2) & "")

            ' These are the same reference number, reference code and record type conditions as in
            ' the first half.
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & ReportFilters(8) & " " & _
                  " and rectype = " & ReportFilters(9) & ""

            ' Sorting by date, reference number and method puts a method-1 row ahead of method-2
            ' rows on the same date, and puts the adjustments in date order. The running balance
            ' in the loop depends on this order.
            sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"
            ' These hold the running state for the pending balances and live outside the loop so
            ' it carries from row to row. Each balance has a flag that is 0 until the first
            ' method-2 row: oo with pp for main in All mode, vv with ww for alternate, aaba with
            ' aada for sub, and qq with rr in the single-unit modes.
            Dim oo As Double = 0
            Dim pp As Double = 0
            Dim qq As Double = 0
            Dim rr As Double = 0
            Dim ss As Double = 0
            Dim tt As Double = 0
            Dim uu As Double = 0
            Dim vv As Double = 0
            Dim ww As Double = 0
            Dim xxy As Double = 0
            Dim yy As Double = 0
            Dim zz As Double = 0
            Dim aaaa As Double = 0
            Dim aaba As Double = 0
            Dim aaca As Double = 0
            Dim aada As Double = 0

            Dim Q1 As New ADODB.Recordset
            ' QueryExecutor runs the SQL and returns an ADODB recordset. The loop reads fields by
            ' the column aliases set above, so renaming an alias means changing the matching reads
            ' too.
            Q1 = QueryExecutor.RunSqlQueryReturn(sql, 1)
            Dim rowNo As Integer
            ' rowNo counts from 1 so the bar reaches 100 on the last row; with 4 rows it shows 25,
            ' 50, 75 and 100.
            rowNo = 1
            Do While Not Q1.EOF()
                ' This is checked on every row, so a later call that takes the stop path and sets
                ' the flag ends the load. This method only ever sets the flag True, so it must
                ' already be False when a new load reaches the loop, or no rows are read.
                If AppGlobals.reportAbort Then Exit Do
                PrgressBar.Value = (rowNo / Q1.RecordCount) * 100
                rowNo = rowNo + 1
                ' Every cell used by any layout is blanked first, so values from the previous row
                ' do not stay in cells this row skips. Examples are the ordered cell of a method-2
                ' row, or a price left unset when tlmqty1 is null.
                MyRow(0) = ""
                MyRow(1) = ""
                MyRow(2) = ""
                MyRow(3) = ""
                MyRow(4) = ""
                MyRow(5) = ""
                MyRow(6) = ""
                MyRow(7) = ""
                MyRow(8) = ""
                MyRow(9) = ""
                MyRow(10) = ""
                MyRow(11) = ""
                MyRow(12) = ""
                MyRow(13) = ""
                MyRow(14) = ""
                MyRow(15) = ""
                MyRow(16) = ""
                MyRow(17) = ""
                MyRow(18) = ""
                MyRow(19) = ""
                MyRow(20) = ""
                MyRow(21) = ""
                MyRow(22) = ""
                MyRow(23) = ""
                MyRow(24) = ""
                MyRow(25) = ""
                MyRow(26) = ""
                MyRow(27) = ""
                MyRow(28) = ""
                MyRow(29) = ""
                MyRow(30) = ""
                MyRow(31) = ""
                MyRow(32) = ""
                MyRow(33) = ""
                MyRow(34) = ""
                MyRow(35) = ""
                MyRow(36) = ""
                MyRow(37) = ""

                ' c restarts at 0 and advances after every cell, so it always equals both the
                ' column being filled and the footer slot its total goes into.
                c = 0
                'main
                If Q1("method").Value = 1 Then

                    ' Method-1 rows fill the ordered, price and amount cells and leave adjusted
                    ' and pending blank. Any other method value goes to the Else branch.
                    MyRow(c) = Q1("refno").Value
                    c = c + 1

                    If AppGlobals.Comp_CompanyDateType = DateTypeMiladi Then
                        MyRow(c) = getDateConversion(CDate(Q1("dated").Value))
                    Else
                        MyRow(c) = Format(Q1("dated").Value, "dd-MM-yyyy")
                    End If
                    c = c + 1

                    If AppGlobals.Comp_CompanyDateType = DateTypeMiladi Then
                        MyRow(c) = getDateConversion(CDate(Q1("duedate").Value))
                    Else
                        MyRow(c) = Format(Q1("duedate").Value, "dd-MM-yyyy")
                    End If
                    c = c + 1

                    ' The voucher number is trimmed, and the voucher type is shown through
                    ' Vchtype2ShortName.
                    MyRow(c) = Trim(Q1("vchno").Value)
                    c = c + 1

                    MyRow(c) = MasterData.Vchtype2ShortName(Q1("vchtype").Value)
                    c = c + 1

                    MyRow(c) = Q1("Iname").Value
                    c = c + 1

                    If ReportFilters(6) = "All" Then

                        ' This is the main block for All mode: unit, ordered quantity, blank
                        ' adjusted and pending cells, then price and amount if enabled.
                        MyRow(c) = Q1("munit").Value
                        c = c + 1
                        MyRow(c) = D5(Q1("mqty1").Value, 2)
                        ' A footer slot that is Nothing or blank is seeded with 0 first, because
                        ' CDbl on an empty string throws. The sum is then passed through D5 with 2
                        ' and stored back as text.
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("mqty1").Value), 2)
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        If ReportFilters(7) = "Y" Then
                            ' Price is amt divided by this block's ordered quantity. All three
                            ' blocks divide the same amt, so with amt 1200, 10 main units and 120
                            ' alternate units, the prices shown are 120 and 10.
                            MyRow(c) = D5(Q1("amt").Value / Q1("mqty1").Value, 2)
                            c = c + 1


                            ' The same amt is shown and added to the footer in each block's amount
                            ' column, so in All mode one row contributes it to three footer
                            ' totals.
                            MyRow(c) = D5(Q1("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("amt").Value), 2)
                            c = c + 1
                        End If


                        'Alternate
                        MyRow(c) = Q1("aunit").Value
                        c = c + 1
                        ' The alternate ordered quantity goes into its own footer slot, 13 with
                        ' price on or 11 without.
                        MyRow(c) = D5(Q1("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("aqty1").Value), 2)
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        If ReportFilters(7) = "Y" Then
                            MyRow(c) = D5(Q1("amt").Value / Q1("aqty1").Value, 2)
                            c = c + 1

                            MyRow(c) = D5(Q1("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("amt").Value), 2)
                            c = c + 1
                        End If

                        'Sub
                        MyRow(c) = Q1("sunit").Value
                        c = c + 1
                        ' The sub ordered quantity goes into slot 19 with price on or 15 without.
                        MyRow(c) = D5(Q1("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("sqty1").Value), 2)
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        If ReportFilters(7) = "Y" Then
                            MyRow(c) = D5(Q1("amt").Value / Q1("sqty1").Value, 2)
                            c = c + 1

                            MyRow(c) = D5(Q1("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("amt").Value), 2)
                            c = c + 1

                        End If

                    Else
                        ' The single-unit modes follow the same pattern with one block read from
                        ' qty1 and unit.
                        MyRow(c) = Q1("unit").Value
                        c = c + 1
                        MyRow(c) = D5(Q1("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("qty1").Value), 2)
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        If ReportFilters(7) = "Y" Then
                            MyRow(c) = D5(Q1("amt").Value / Q1("qty1").Value, 2)
                            c = c + 1

                            MyRow(c) = D5(Q1("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("amt").Value), 2)
                            c = c + 1
                        End If
                    End If


                    ' Each row becomes a ListView item whose Tag holds the voucher code, series
                    ' code and voucher type, each followed by a semicolon, for example
                    ' "501;3;12;".
                    xx = New System.Windows.Forms.ListViewItem(MyRow)
                    xx.Tag = Q1("vchcode").Value & ";" & Q1("series").Value & ";" & Q1("vchtype").Value & ";"
                    MastList.Items.Add(xx)

                Else
                    ' Method-2 rows show an adjustment: a blank ordered cell, the adjusted
                    ' quantity, the pending balance, and optionally a price and amount derived
                    ' from the ordered totals.
                    MyRow(c) = Q1("refno").Value
                    c = c + 1

                    If AppGlobals.Comp_CompanyDateType = DateTypeMiladi Then
                        MyRow(c) = getDateConversion(CDate(Q1("dated").Value))
                    Else
                        MyRow(c) = Format(Q1("dated").Value, "dd-MM-yyyy")
                    End If
                    c = c + 1

                    If AppGlobals.Comp_CompanyDateType = DateTypeMiladi Then
                        MyRow(c) = getDateConversion(CDate(Q1("duedate").Value))
                    Else
                        MyRow(c) = Format(Q1("duedate").Value, "dd-MM-yyyy")
                    End If
                    c = c + 1

                    MyRow(c) = Trim(Q1("vchno").Value)
                    c = c + 1

                    MyRow(c) = MasterData.Vchtype2ShortName(Q1("vchtype").Value)
                    c = c + 1

                    MyRow(c) = Q1("Iname").Value
                    c = c + 1

                    If ReportFilters(6) = "All" Then

                        MyRow(c) = Q1("munit").Value
                        c = c + 1

                        ' The ordered cell is left blank for adjustment rows; only method-1 rows
                        ' fill it.
                        MyRow(c) = ""
                        c = c + 1

                        ' The adjusted cell and its footer total always get the magnitude, so a
                        ' returned -30 or 30 both show and add 30.
                        If Q1("mqty1").Value < 0 Then
                            MyRow(c) = D5(Q1("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("mqty1").Value * -1), 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(Q1("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("mqty1").Value), 2)
                            c = c + 1
                        End If


                        ' a is the ordered total for the reference, or 0 when no method-1 row
                        ' matched and the sum came back null.
                        Dim a As Double
                        If IsDBNull(Q1("tlmqty1").Value) = True Then
                            a = 0
                        Else
                            a = Q1("tlmqty1").Value
                        End If

                        ' The field is negated in the recordset itself, so later reads in this row
                        ' see the flipped value. The price and amount lines below multiply by -1
                        ' again to recover the value the query returned.
                        Q1("mqty1").Value = Q1("mqty1").Value * -1
                        ' The first method-2 row starts the balance from the ordered total, and
                        ' later rows add to the previous balance instead, so tlmqty1 is read only
                        ' once. With tlmqty1 at 100 and returned values 30 then 20, the field
                        ' becomes -30 and pp is 70, then -20 and pp is 50. The flag oo is tested
                        ' instead of pp because the balance can reach 0.
                        If oo = 0 Then
                            pp = Q1("mqty1").Value + a
                            oo = 1
                        Else
                            qq = Q1("mqty1").Value + pp
                            pp = qq
                        End If


                        ' Pending is shown as a magnitude, so a balance of -10 shows 10. It is not
                        ' added to the footer.
                        If pp < 0 Then
                            MyRow(c) = D5(pp * -1, 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(pp, 2)
                            c = c + 1
                        End If

                        ' Price is the ordered amount divided by the ordered quantity, and amount
                        ' is that price times the returned adjustment. With tlamt 1200, tlmqty1 10
                        ' and a returned 4, the price is 120 and the amount 480. When tlmqty1 is
                        ' null, both cells stay blank and the footer slot is only seeded with 0.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(Q1("tlmqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlmqty1").Value, 2)
                            c = c + 1

                            If Not IsDBNull(Q1("tlmqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlmqty1").Value * (Q1("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            If Not IsDBNull(Q1("tlmqty1").Value) Then Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("tlamt").Value / Q1("tlmqty1").Value * (Q1("mqty1").Value * -1)), 2)
                            c = c + 1
                        End If

                        'Alternate
                        MyRow(c) = Q1("aunit").Value
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        ' The alternate block repeats the main steps with aqty1 and tlaqty1 and
                        ' its own balance pair, vv and ww.
                        If Q1("aqty1").Value < 0 Then
                            MyRow(c) = D5(Q1("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("aqty1").Value * -1), 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(Q1("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("aqty1").Value), 2)
                            c = c + 1
                        End If

                        Dim aa As Double
                        If IsDBNull(Q1("tlaqty1").Value) = True Then
                            aa = 0
                        Else
                            aa = Q1("tlaqty1").Value
                        End If
                        ' Negating the field in place here also lets the alternate amount below
                        ' recover the returned value by multiplying by -1.
                        Q1("aqty1").Value = Q1("aqty1").Value * -1
                        If vv = 0 Then
                            ww = Q1("aqty1").Value + aa
                            vv = 1
                        Else
                            xxy = Q1("aqty1").Value + ww
                            ww = xxy
                        End If


                        ' The alternate pending balance is shown as a magnitude and is not
                        ' totalled.
                        If ww < 0 Then
                            MyRow(c) = D5(ww * -1, 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(ww, 2)
                            c = c + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The alternate price divides the same tlamt by the alternate ordered
                            ' total, so it reflects the same order value in alternate units.
                            If Not IsDBNull(Q1("tlaqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlaqty1").Value, 2)
                            c = c + 1

                            If Not IsDBNull(Q1("tlaqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlaqty1").Value * (Q1("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            If Not IsDBNull(Q1("tlaqty1").Value) Then Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("tlamt").Value / Q1("tlaqty1").Value * (Q1("aqty1").Value * -1)), 2)
                            c = c + 1
                        End If

                        'Sub
                        MyRow(c) = Q1("sunit").Value
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1

                        ' The sub block repeats the same steps with sqty1, tlsqty1 and the pair
                        ' aaba and aada.
                        If Q1("sqty1").Value < 0 Then
                            MyRow(c) = D5(Q1("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("sqty1").Value * -1), 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(Q1("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("sqty1").Value), 2)
                            c = c + 1
                        End If

                        Dim cc As Double
                        If IsDBNull(Q1("tlsqty1").Value) = True Then
                            cc = 0
                        Else
                            cc = Q1("tlsqty1").Value
                        End If

                        Q1("sqty1").Value = Q1("sqty1").Value * -1
                        ' aaba plays the role for sub that oo plays for main: the first row adds
                        ' cc, and later rows build on aada.
                        If aaba = 0 Then
                            aada = Q1("sqty1").Value + cc
                            aaba = 1
                        Else
                            aaca = Q1("sqty1").Value + aada
                            aada = aaca
                        End If

                        If aada < 0 Then
                            MyRow(c) = D5(aada * -1, 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(aada, 2)
                            c = c + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The sub price and amount follow the main formulas using tlsqty1, and
                            ' the cells stay blank when it is null.
                            If Not IsDBNull(Q1("tlsqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlsqty1").Value, 2)
                            c = c + 1

                            If Not IsDBNull(Q1("tlsqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlsqty1").Value * (Q1("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            If Not IsDBNull(Q1("tlsqty1").Value) Then Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("tlamt").Value / Q1("tlsqty1").Value * (Q1("sqty1").Value * -1)), 2)
                            c = c + 1
                        End If

                    Else
                        ' In the single-unit modes, qq is the first-row flag and rr the balance.
                        ' In All mode qq is only a scratch sum, and the two branches never run in
                        ' the same call because ReportFilters(6) does not change during it.
                        MyRow(c) = Q1("unit").Value
                        c = c + 1

                        MyRow(c) = ""
                        c = c + 1
                        ' As in All mode, the adjusted cell and its footer always take the
                        ' magnitude of qty1.
                        If Q1("qty1").Value < 0 Then
                            MyRow(c) = D5(Q1("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("qty1").Value * -1), 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(Q1("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("qty1").Value), 2)
                            c = c + 1
                        End If

                        ' This falls back to 0 when no method-1 row matched, so the first balance
                        ' becomes the negated adjustment alone.
                        Dim a As Double
                        If IsDBNull(Q1("tlqty1").Value) = True Then
                            a = 0
                        Else
                            a = Q1("tlqty1").Value
                        End If

                        ' The in-place negation is undone by the extra -1 in the amount formula
                        ' below.
                        Q1("qty1").Value = Q1("qty1").Value * -1
                        If qq = 0 Then
                            rr = Q1("qty1").Value + a
                            qq = 1
                        Else
                            ss = Q1("qty1").Value + rr
                            rr = ss
                        End If


                        ' The single-unit pending cell is shown as a magnitude and is not added to
                        ' any footer slot.
                        If rr < 0 Then
                            MyRow(c) = D5(rr * -1, 2)
                            c = c + 1
                        Else
                            MyRow(c) = D5(rr, 2)
                            c = c + 1
                        End If

                        ' The price and amount use the same tlamt-based formulas as the All blocks
                        ' and stay blank when tlqty1 is null.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(Q1("tlqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlqty1").Value, 2)
                            c = c + 1

                            If Not IsDBNull(Q1("tlqty1").Value) Then MyRow(c) = D5(Q1("tlamt").Value / Q1("tlqty1").Value * (Q1("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            If Not IsDBNull(Q1("tlqty1").Value) Then Throw_Total_Footer(c) = D5(CDbl(Throw_Total_Footer(c)) + CDbl(Q1("tlamt").Value / Q1("tlqty1").Value * (Q1("qty1").Value * -1)), 2)
                            c = c + 1
                        End If

                    End If
                    ' Method-2 rows carry the same Tag format as method-1 rows.
                    xx = New System.Windows.Forms.ListViewItem(MyRow)
                    xx.Tag = Q1("vchcode").Value & ";" & Q1("series").Value & ";" & Q1("vchtype").Value & ";"
                    MastList.Items.Add(xx)

                End If
                ' MoveNext is the only advance; an abort leaves through Exit Do before reaching
                ' it.
                Q1.MoveNext()


            Loop
            ' Closes the recordset after the last row or after an abort.
            Q1.Close()
        End If


        ' Details view, grid lines and full-row selection are applied on both paths, including the
        ' stop path that loads nothing.
        MastList.View() = View.Details
        MastList.GridLines() = True
        MastList.FullRowSelect = True

        ' Both paths finish by setting tmpentercnt and reportAbort to True and hiding the progress
        ' bar. DoEvents lets pending window messages, such as repaints, run before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible() = False
        Application.DoEvents()
    End Sub


#End Region


End Class
