' Builds a detail report for one purchase order reference in a ListView. It composes one SQL text,
' runs it through SqlQuery.RunSqlQueryReturn, and turns each ADODB row into a ListViewItem. The
' SQL is a UNION ALL of two halves with the same column list: ordering lines (method 1), which
' carry refcode-wide ordered totals, and adjusting lines (method 2), which carry the voucher's own
' adjusted quantity plus the refcode-wide ordered total. Rows are read in date order, and
' adjusting rows carry a pending balance from row to row in local variables, so row order decides
' each Pending Qty shown. Column totals are kept as formatted text in Throw_Total_Footer, at the
' same index as the list column they total, while ReportReload and AppGlobals.reportAbort decide
' whether the report is rebuilt and whether the row loop goes on.
Partial Public Class MixReport2

    ''' <summary>
    ''' Fills MastList with the lines of one purchase order reference, with footer totals in
    ''' Throw_Total_Footer. There is one row per ordering voucher (method 1) and per adjusting
    ''' voucher (method 2). ReportFilters holds, by index: 0 party name, 1 reference number, 2 item
    ''' name, 3 and 4 from and to dates, 5 date basis, 6 unit mode ("All", "Main", "Alternate" or
    ''' "Sub"), 7 "Y" to show price and amount, 8 refcode, 9 rectype, 10 MC name, 11 bin name.
    ''' Throw_Total_Footer needs a slot for every column index the chosen layout uses, up to 23.
    ''' </summary>
    Public Sub loadPurcOrdersPartyWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' AD is compared with AppGlobals.Comp_CompanyDateType for every date the report writes;
        ' when they match, the date goes through AD2MD, otherwise it is formatted as dd-MM-yyyy.
        Const AD As String = CompanyDateTypeAD
        ' A call with the Refresh box ticked after a report has already been built runs no query.
        ' It only raises both abort flags and hides the progress bar, and the list keeps its
        ' current rows and columns. Any other call rebuilds the report and sets ReportReload to
        ' True, so the next ticked call takes this short path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending paint and input messages, so hiding the progress bar
            ' shows at once.
            Application.DoEvents()
        Else
            ' Set before the build so that a later call with RefreshReport ticked skips the
            ' reload; nothing in this method sets it back to False.
            ReportReload = True
            LableHading.Text = "Pending Open Purchase Orders Details"
            ' Both items and columns are cleared, because the column set depends on the unit mode
            ' and the price flag, and either may differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The row loop adds into whatever text each Throw_Total_Footer slot already holds and
            ' seeds only blank slots with zero, so the footer totals are right only if the slots
            ' start blank here.
            Call ClearFields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ClearFields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The six fixed columns take indexes 0 to 5, matching MstName slots 0 to 5 that are
            ' filled for every row. Each column added later must follow the order in which the row
            ' loop writes its slots, because a ListViewItem places its texts by position.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            ' In All mode three blocks of columns follow, one per unit, each with the same layout.
            ' With price shown, Main takes indexes 6 to 11, Alt 12 to 17 and Sub 18 to 23; without
            ' price they take 6 to 9, 10 to 13 and 14 to 17.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Price and Amount appear only when filter 7 is exactly "Y". The row loop applies
                ' the same test before writing those cells, which keeps columns and cells aligned.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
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
                ' Any unit mode other than All gets one block: Units at 6, Ord. Qty at 7, Adj. Qty
                ' at 8, Pending Qty at 9, plus Price and Amount at 10 and 11 when shown. The SQL
                ' adds qty1 and unit only for Main, Alternate and Sub, so filter 6 must be one of
                ' those or All for the row loop to find its fields.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If


            If AppGlobals.Comp_CompanyDateType = AD Then
                Lbl_Header2.Text = "From : " & [AD2MD](ReportFilters(3)) & " To : " & [AD2MD](ReportFilters(4))
            Else
                ' CDate reads filters 3 and 4 here, and again when the SQL date range is built, so
                ' both must be valid date values.
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' Bin, party and MC names are shown as given in the filters; below, the same names are
            ' turned into codes for the query.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)


            ' One row buffer reused for every record. Slots 0 to 37 are reset per record, and the
            ' highest slot any layout writes is 23. The ListViewItem constructor makes its own
            ' subitems from the texts, so refilling the array for the next record leaves rows
            ' already added unchanged.
            Dim MstName(40) As String

            Dim pos As Integer
            Dim pos1 As Long = -1
            ' CLng forces the refcode filter to a whole number before it goes into the SQL text,
            ' so a non-numeric value raises an error here instead of producing a broken query.
            ' CStr turns it back into text for concatenation; for example "0042" becomes "42". The
            ' rectype filter on the next line is treated the same way.
            Dim refCodeValue As String = CStr(CLng(ReportFilters(8)))
            Dim recTypeValue As String = CStr(CLng(ReportFilters(9)))
            ' First half of the UNION ALL: ordering lines. Series, item name and party name come
            ' from correlated subqueries on this row's vchcode, itemcode and partycode. All three
            ' are in the GROUP BY, so each group gets a single value.
            Dim sql As String = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            sql = sql + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            ' In All mode this half returns three unit groups (mqty1, aqty1, sqty1 with munit,
            ' aunit, sunit). The tl and p columns are constant zero here only so that the column
            ' list lines up with the second half, where they hold real sums.
            If ReportFilters(6) = "All" Then
                ' mqty1 sums Mainqty over every method 1, vchtype 13 line with the same item, MC,
                ' bin, refcode and rectype. The sum is not limited to this row's vchcode, refno or
                ' party, so every ordering row of the refcode shows the same total. For example,
                ' ordering lines of 60 and 40 give mqty1 = 100 on each ordering row.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found in two steps. The item's master1 row (mastertype 6) gives
                ' a code in v1, and that code's master1 name is returned. The Alt and Sub units
                ' use v4 and v8 the same way.
                sql = sql & "(select name from master1 as m where m.code in" & "(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as munit, "
                ' aqty1 uses exactly the same filters as mqty1 but sums AltQty, and sqty1 below
                ' sums SubQty. The three quantities of one row therefore come from the same set of
                ' ordering lines.
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as aunit, "
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes return the chosen quantity as qty1 and its unit name as
                ' unit. The row loop then reads the same field names whichever of Main, Alternate
                ' or Sub is picked; only the summed column (Mainqty, AltQty, SubQty) and the unit
                ' field (v1, v4, v8) differ.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            End If

            ' amt is the same refcode-wide sum as the quantities, taken over amount. The row loop
            ' divides it by each unit's quantity to show a price; for example amt 1200 over mqty1
            ' 10 gives 120.00.
            sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(13) " & " and ip.rectype = " & recTypeValue & "  and ip.itemcode=vchitemref.itemcode " & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as amt,0 as tlamt"

            ' Filter 5 picks the date field for the range: "Due" filters on duedate, and any other
            ' value filters on dated. Both ends of the range are inclusive.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where  method=1 and rectype = " & recTypeValue & " " & " and vchtype in(13) " & " and duedate>=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(3)), 0, False) & " " & " and duedate<=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where  method=1 and rectype = " & recTypeValue & " " & " and vchtype in(13) " & " and dated>=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(3)), 0, False) & " " & " and dated<=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC, bin and party names are turned into codes by MasterName2Code and placed
            ' into the SQL without quotes, so the codes it returns must be numeric text.
            sql = sql & " and itemcode = " & MasterNo2.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " "
            sql = sql & " and partycode = " & MasterNo2.MasterName2Code(ReportFilters(0), 2) & ""
            ' The reference number is the only quoted value. Each single quote in it is doubled so
            ' it stays inside the SQL string literal; for example A'1 becomes 'A''1'.
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & refCodeValue & "  and rectype = " & recTypeValue & ""
            ' Grouping by the voucher columns gives one row per voucher, even when a voucher has
            ' several matching lines. Every plain column in the select list appears here, as GROUP
            ' BY requires.
            sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"

            ' UNION ALL keeps the rows of both halves without removing duplicates. Both halves
            ' must return the same number of columns in the same order, so a column added to one
            ' half needs a matching column at the same place in the other.
            sql = sql & " union all "
            sql = sql & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters(6) = "All" Then
                ' Second half: adjusting lines. Here mqty1 is the negated sum of Mainqty on method
                ' 2 lines of this same voucher. The sign is flipped once in SQL and flipped back
                ' in the row loop. Unlike the first half, these subqueries test only vchtype <> 0
                ' and have no vchtype 13 test.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                ' tlmqty1 is the refcode-wide total of ordering quantity (method 1 lines of any
                ' non-zero vchtype). The row loop uses it to seed the pending balance on the first
                ' adjusting row and to work out an average ordering price.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlmqty1,"
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as pmqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as munit, "
                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlaqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as aunit, "
                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlsqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as psqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes return qty1, tlqty1 and pqty1 under fixed names with the
                ' same meaning as the All-mode columns, so the row loop's single-unit branch
                ' serves each of the three units.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlqty1,"
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v1 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v4 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in" & "(select v8 from master1 as m where m.code=vchitemref.itemcode " & " and m.mastertype=6))as unit, "
            End If

            ' tlamt is the refcode-wide ordering amount. An adjusting row prices its quantity at
            ' tlamt divided by the ordered quantity instead of using its own amount.
            sql = sql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=2  and ip.vchcode=vchitemref.vchcode) as amt,"
            sql = sql & " (select sum(amount) from vchitemref as ip where ip.rectype = " & recTypeValue & " " & " and ip.itemcode=vchitemref.itemcode" & " and ip.mccode=" & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " " & " and ip.vchtype<>0  " & "   and ip.refcode=" & refCodeValue & " " & " and ip.method=1) as tlamt"


            ' The adjusting half applies the same date-field choice and range to the adjusting
            ' line's own dates. An adjustment dated outside the range is therefore left out even
            ' when its order falls inside it.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where method=2 and rectype = " & recTypeValue & " " & " and duedate>=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(3)), 0, False) & " " & " and duedate<=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where method=2 and rectype = " & recTypeValue & "" & " and dated>=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(3)), 0, False) & " " & " and dated<=" & SqlFormatter.FormatDateQid(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The second half repeats the first half's item, MC, bin, party, reference and refcode
            ' filters, so both halves cover the same reference line.
            sql = sql & " and itemcode = " & MasterNo2.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterNo2.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterNo2.MasterName2Code(ReportFilters(11), 130) & " "
            sql = sql & " and partycode = " & MasterNo2.MasterName2Code(ReportFilters(0), 2) & ""
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode =" & refCodeValue & "  and rectype = " & recTypeValue & ""
            ' Rows come back sorted by date, then reference, then method, so on the same date an
            ' ordering row (method 1) comes before its adjustments. The loop builds the pending
            ' balance in this order.
            sql = sql & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"


            ' Running-balance state for adjusting rows, one set per unit. The set ending in u
            ' serves single-unit mode, the unsuffixed set serves Main in All mode, and the a and s
            ' sets serve Alt and Sub. In each set, totalpend is only a first-row flag (0, then 1),
            ' totalord carries the balance, querytotalpend holds the row's ordered total, and
            ' querytotaladj holds the new balance before it is copied back.
            Dim totalordqtyu As Double = 0
            Dim totalpendqtyu As Double = 0
            Dim querytotaladjqtyu As Double = 0
            Dim querytotalpendqtyu As Double = 0

            Dim totalordqty As Double = 0
            Dim totalpendqty As Double = 0
            Dim querytotaladjqty As Double = 0
            Dim querytotalpendqty As Double = 0

            Dim totalordqtya As Double = 0
            Dim totalpendqtya As Double = 0
            Dim querytotaladjqtya As Double = 0
            Dim querytotalpendqtya As Double = 0

            Dim totalordqtys As Double = 0
            Dim totalpendqtys As Double = 0
            Dim querytotaladjqtys As Double = 0
            Dim querytotalpendqtys As Double = 0

            Dim rs As New ADODB.Recordset
            ' The whole SQL text runs in one call. The loop reads RecordCount for the progress
            ' bar, and the adjusting branch writes into field values, so the recordset returned
            ' must allow both.
            rs = SqlQuery.RunSqlQueryReturn(sql, 1)
            Dim Rcnt As Integer
            ' Rcnt is the 1-based number of the record being filled.
            Rcnt = 1
            While rs.EOF = False
                ' The loop runs only while AppGlobals.reportAbort is False. This method sets the
                ' flag to True on every exit, so a caller must set it back to False before the
                ' next call. Otherwise the loop leaves before the first record and the list stays
                ' empty.
                If AppGlobals.reportAbort = True Then Exit While
                ' Percent done, set before the row is filled: record 3 of 12 gives (3 / 12) * 100
                ' = 25.
                PrgressBar.Value = (Rcnt / rs.RecordCount) * 100
                Rcnt = Rcnt + 1
                ' Every slot of the row buffer is cleared because some cells are skipped on some
                ' rows. An example is Price and Amount on an adjusting row whose ordered total is
                ' NULL. Without this reset those cells would show the previous row's text.
                MstName(0) = ""
                MstName(1) = ""
                MstName(2) = ""
                MstName(3) = ""
                MstName(4) = ""
                MstName(5) = ""
                MstName(6) = ""
                MstName(7) = ""
                MstName(8) = ""
                MstName(9) = ""
                MstName(10) = ""
                MstName(11) = ""
                MstName(12) = ""
                MstName(13) = ""
                MstName(14) = ""
                MstName(15) = ""
                MstName(16) = ""
                MstName(17) = ""
                MstName(18) = ""
                MstName(19) = ""
                MstName(20) = ""
                MstName(21) = ""
                MstName(22) = ""
                MstName(23) = ""
                MstName(24) = ""
                MstName(25) = ""
                MstName(26) = ""
                MstName(27) = ""
                MstName(28) = ""
                MstName(29) = ""
                MstName(30) = ""
                MstName(31) = ""
                MstName(32) = ""
                MstName(33) = ""
                MstName(34) = ""
                MstName(35) = ""
                MstName(36) = ""
                MstName(37) = ""
                ' pos is the column index being written. Each cell write is followed by pos + 1,
                ' so the order of writes below must match the column order added above.
                pos = 0
                Dim lvitm As ListViewItem
                ' Method 1 rows come from the first half of the query and method 2 rows from the
                ' second. Any value other than 1 is treated as an adjusting row.
                If rs.Fields("method").Value = 1 Then
                    MstName(pos) = rs.Fields("refno").Value
                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = AD Then
                        MstName(pos) = [AD2MD](rs.Fields("dated").Value)
                    Else
                        MstName(pos) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = AD Then
                        MstName(pos) = [AD2MD](rs.Fields("duedate").Value)
                    Else
                        MstName(pos) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    pos = pos + 1
                    MstName(pos) = Trim(rs.Fields("vchno").Value)
                    pos = pos + 1
                    MstName(pos) = MasterNo2.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    pos = pos + 1
                    MstName(pos) = rs.Fields("Iname").Value
                    pos = pos + 1
                    ' On an ordering row each unit block fills only Ord. Qty, plus Price and
                    ' Amount when shown. Adj. and Pending stay blank, and the balance variables
                    ' are not touched, so ordering rows never change the running pending balance.
                    If ReportFilters(6) = "All" Then
                        MstName(pos) = rs.Fields("munit").Value
                        pos = pos + 1
                        MstName(pos) = NumberToWords.FormatNum(rs.Fields("mqty1").Value, 2)
                        ' A blank footer slot is seeded with 0 first, because CDbl raises an error
                        ' on an empty string. After that the slot holds the formatted total, which
                        ' CDbl parses again on each row.
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                        Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("mqty1").Value), 2)
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is amount divided by this unit's quantity, both refcode-wide
                            ' sums from the query: amt 1200 and mqty1 10 give 120.00.
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value / rs.Fields("mqty1").Value, 2)
                            pos = pos + 1
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value, 2)
                            ' In All mode, ordering rows add the same amt into each unit's own
                            ' Amount footer slot (11, 17 and 23 when price is shown).
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("amt").Value), 2)
                            pos = pos + 1
                        End If

                        ' Alt block: its columns are 12 to 17 with price and 10 to 13 without. pos
                        ' already holds the right start, because the Main block advanced it by 6
                        ' or 4.
                        MstName(pos) = rs.Fields("aunit").Value
                        pos = pos + 1
                        MstName(pos) = NumberToWords.FormatNum(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                        Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("aqty1").Value), 2)
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            ' The Alt price divides the same amt by the Alt quantity: amt 1200
                            ' over aqty1 2 gives 600.00, against 120.00 for Main.
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value / rs.Fields("aqty1").Value, 2)
                            pos = pos + 1
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("amt").Value), 2)
                            pos = pos + 1
                        End If

                        ' Sub block: columns 18 to 23 with price, 14 to 17 without. Its price
                        ' divides amt by sqty1.
                        MstName(pos) = rs.Fields("sunit").Value
                        pos = pos + 1
                        MstName(pos) = NumberToWords.FormatNum(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                        Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("sqty1").Value), 2)
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value / rs.Fields("sqty1").Value, 2)
                            pos = pos + 1
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("amt").Value), 2)
                            pos = pos + 1
                        End If

                    Else
                        ' Single-unit layout: unit at 6, Ord. Qty at 7, blank Adj. and Pending at
                        ' 8 and 9, then Price and Amount at 10 and 11 when shown.
                        MstName(pos) = rs.Fields("unit").Value
                        pos = pos + 1
                        MstName(pos) = NumberToWords.FormatNum(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                        Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("qty1").Value), 2)
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If ReportFilters(7) = "Y" Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2)
                            pos = pos + 1
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("amt").Value), 2)
                            pos = pos + 1
                        End If
                    End If
                    ' The first text becomes the item's label under Ref. No., and the remaining
                    ' texts become subitems in column order.
                    lvitm = New ListViewItem(MstName)
                    ' The tag holds vchcode, series and vchtype joined by semicolons, with a
                    ' trailing semicolon, for example 512;3;13; . Splitting it on ";" gives the
                    ' three values in that order, followed by an empty last piece.
                    lvitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitm)
                Else
                    ' Adjusting row: cells 0 to 5 are filled as for an ordering row. The unit
                    ' blocks below show the adjusted quantity and the running pending balance
                    ' instead of the ordered quantity.
                    MstName(pos) = rs.Fields("refno").Value
                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = AD Then
                        MstName(pos) = [AD2MD](rs.Fields("dated").Value)
                    Else
                        MstName(pos) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    If AppGlobals.Comp_CompanyDateType = AD Then
                        MstName(pos) = [AD2MD](rs.Fields("duedate").Value)
                    Else
                        MstName(pos) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If

                    pos = pos + 1
                    MstName(pos) = Trim(rs.Fields("vchno").Value)
                    pos = pos + 1
                    MstName(pos) = MasterNo2.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    pos = pos + 1
                    MstName(pos) = rs.Fields("Iname").Value
                    pos = pos + 1
                    If ReportFilters(6) = "All" Then
                        MstName(pos) = rs.Fields("munit").Value
                        pos = pos + 1
                        ' Ord. Qty stays blank on adjusting rows, so the Ord. Qty footer counts
                        ' only ordering rows.
                        MstName(pos) = ""
                        pos = pos + 1
                        ' Adj. Qty shows the absolute value of mqty1 and adds that to its footer,
                        ' whatever sign the stored lines have: -30 and 30 both show 30.00.
                        If rs.Fields("mqty1").Value < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("mqty1").Value), 2)
                            pos = pos + 1
                        End If

                        ' A refcode with no matching ordering line yields a NULL tlmqty1. It
                        ' counts as 0 ordered, so the balance then starts from the adjustment
                        ' alone.
                        If IsDBNull(rs.Fields("tlmqty1").Value) = True Then
                            querytotalpendqty = 0
                        Else
                            querytotalpendqty = rs.Fields("tlmqty1").Value
                        End If
                        ' The field is overwritten with its sign flipped back, so from here on
                        ' mqty1 holds this voucher's method 2 Mainqty sum as stored. Both the
                        ' balance and the amount below read this new value, so this line must stay
                        ' before them.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' On the first adjusting row the balance starts at the ordered total plus
                        ' this voucher's stored sum; later rows only add their own sum. For
                        ' example, ordered 100 with a first adjustment stored as -30 gives 70, and
                        ' a second stored as -20 gives 50. The balance is never reset between
                        ' rows, which works because every row shares one reference.
                        If totalpendqty = 0 Then
                            totalordqty = querytotalpendqty + rs.Fields("mqty1").Value
                            totalpendqty = 1
                        Else
                            querytotaladjqty = totalordqty + rs.Fields("mqty1").Value
                            totalordqty = querytotaladjqty
                        End If
                        ' Pending Qty shows the absolute balance, so a balance of -5 shows as
                        ' 5.00. The sign is kept in totalordqty for the next row.
                        If totalordqty < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(totalordqty * -1, 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(totalordqty, 2)
                            pos = pos + 1
                        End If
                        ' Price is the average ordering price, tlamt / tlmqty1. Amount is that
                        ' price times the adjusted quantity, which is the rewritten field times
                        ' -1, i.e. the query's mqty1. For example, tlamt 12000 over tlmqty1 100
                        ' gives 120.00, and an adjustment of 30 gives 3600.00. With a NULL tlmqty1
                        ' both cells stay blank and the footer is only seeded.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then MstName(pos) = NumberToWords.FormatNum(rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value, 2)
                            pos = pos + 1
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then MstName(pos) = NumberToWords.FormatNum((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1), 2)
                            ' This Amount footer slot is shared with ordering rows, so its total
                            ' adds order amounts from method 1 rows and priced adjustments from
                            ' method 2 rows.
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            If Not IsDBNull(rs.Fields("tlmqty1").Value) Then Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1)), 2)
                            pos = pos + 1
                        End If

                        ' The Alt block of an adjusting row repeats the Main steps with aqty1,
                        ' tlaqty1 and its own balance variables, so each unit keeps a separate
                        ' running pending quantity.
                        MstName(pos) = rs.Fields("aunit").Value
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        ' The same absolute-value rule as Main applies to the Alt Adj. Qty cell
                        ' and its footer.
                        If rs.Fields("aqty1").Value < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("aqty1").Value), 2)
                            pos = pos + 1
                        End If

                        If IsDBNull(rs.Fields("tlaqty1").Value) = True Then
                            querytotalpendqtya = 0
                        Else
                            querytotalpendqtya = rs.Fields("tlaqty1").Value
                        End If
                        ' As with Main, the write-back turns aqty1 into the stored sum for this
                        ' voucher, which feeds both the Alt balance and the Alt amount.
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        If totalpendqtya = 0 Then
                            totalordqtya = querytotalpendqtya + rs.Fields("aqty1").Value
                            totalpendqtya = 1
                        Else
                            querytotaladjqtya = totalordqtya + rs.Fields("aqty1").Value
                            totalordqtya = querytotaladjqtya
                        End If
                        If totalordqtya < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(totalordqtya * -1, 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(totalordqtya, 2)
                            pos = pos + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The Alt price divides the same tlamt by the Alt ordered total; for
                            ' example 12000 over 20 gives 600.00.
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then MstName(pos) = NumberToWords.FormatNum(rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value, 2)
                            pos = pos + 1
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then MstName(pos) = NumberToWords.FormatNum((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1)), 2)
                            pos = pos + 1
                        End If

                        ' The Sub block repeats the Main steps with sqty1, tlsqty1 and the s
                        ' balance variables.
                        MstName(pos) = rs.Fields("sunit").Value
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("sqty1").Value), 2)
                            pos = pos + 1
                        End If

                        If IsDBNull(rs.Fields("tlsqty1").Value) = True Then
                            querytotalpendqtys = 0
                        Else
                            querytotalpendqtys = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        ' The Sub balance has its own first-row flag, totalpendqtys, and is seeded
                        ' from tlsqty1, separately from the Main and Alt balances.
                        If totalpendqtys = 0 Then
                            totalordqtys = querytotalpendqtys + rs.Fields("sqty1").Value
                            totalpendqtys = 1
                        Else
                            querytotaladjqtys = totalordqtys + rs.Fields("sqty1").Value
                            totalordqtys = querytotaladjqtys
                        End If
                        If totalordqtys < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(totalordqtys * -1, 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(totalordqtys, 2)
                            pos = pos + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then MstName(pos) = NumberToWords.FormatNum(rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value, 2)
                            pos = pos + 1
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then MstName(pos) = NumberToWords.FormatNum((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1)), 2)
                            pos = pos + 1
                        End If

                    Else
                        ' Single-unit adjusting row: unit at 6, blank Ord. Qty at 7, adjusted
                        ' quantity at 8 and pending balance at 9. It uses qty1, tlqty1 and the
                        ' balance variables ending in u.
                        MstName(pos) = rs.Fields("unit").Value
                        pos = pos + 1
                        MstName(pos) = ""
                        pos = pos + 1
                        If rs.Fields("qty1").Value < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl(rs.Fields("qty1").Value), 2)
                            pos = pos + 1
                        End If

                        If IsDBNull(rs.Fields("tlqty1").Value) = True Then
                            querytotalpendqtyu = 0
                        Else
                            querytotalpendqtyu = rs.Fields("tlqty1").Value
                        End If
                        ' The flipped value drives both the balance and, through qty1 * -1, the
                        ' amount, so this line must stay before the balance update.
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        If totalpendqtyu = 0 Then
                            totalordqtyu = querytotalpendqtyu + rs.Fields("qty1").Value
                            totalpendqtyu = 1
                        Else
                            querytotaladjqtyu = totalordqtyu + rs.Fields("qty1").Value
                            totalordqtyu = querytotaladjqtyu
                        End If
                        ' Negative balances show as positive here as well; the signed value stays
                        ' in totalordqtyu for the next adjusting row.
                        If totalordqtyu < 0 Then
                            MstName(pos) = NumberToWords.FormatNum(totalordqtyu * -1, 2)
                            pos = pos + 1
                        Else
                            MstName(pos) = NumberToWords.FormatNum(totalordqtyu, 2)
                            pos = pos + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then MstName(pos) = NumberToWords.FormatNum(rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value, 2)
                            pos = pos + 1
                            ' Amount is the average price times the adjusted quantity. It is added
                            ' to the Amount footer at index 11 only when tlqty1 is not NULL.
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then MstName(pos) = NumberToWords.FormatNum((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(pos))) = 0 Then Throw_Total_Footer(pos) = 0
                            If Not IsDBNull(rs.Fields("tlqty1").Value) Then Throw_Total_Footer(pos) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(pos)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1)), 2)
                            pos = pos + 1
                        End If
                    End If
                    lvitm = New ListViewItem(MstName)
                    ' Adjusting rows carry the same tag layout as ordering rows, so a selected row
                    ' of either kind gives vchcode, series and vchtype.
                    lvitm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitm)
                End If
                ' Moves to the next record before the next abort check. An Exit While skips this
                ' and goes straight to closing the recordset.
                rs.MoveNext()

            End While
            ' Reached after the last record or after an abort; any rows already added stay in the
            ' list.
            rs.Close()
        End If

        ' Runs on both paths, including the short refresh path, so the list always ends in details
        ' view with grid lines and whole-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True on exit; the abort check in the row loop shows what that means
        ' for the next call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
