' Builds a pending sales quotation report for one party, item and reference number, and fills a
' ListView with it row by row. A single UNION ALL query returns two kinds of rows. Method 1 rows
' each carry the quoted quantity and amount totals for the item. Method 2 rows each carry their
' own adjustment quantity plus those same quoted totals. The row loop shows quote rows as plain
' quantities, keeps one running pending balance per unit kind across the adjustment rows, and adds
' each displayed quantity into the footer total array by column index. The caller's labels,
' progress bar, footer array and reload flag are all changed in place.
Imports ADODB
Partial Public Class MixReport3


    ''' <summary>
    ''' Filter positions read here: 0 party name, 1 reference number, 2 item name, 3 and 4 the from
    ''' and to dates, 5 the date basis ("Due" selects due date, anything else the voucher date), 6
    ''' the unit mode (ALL, Main, Alternate or Sub), 7 "Y" to show price and amount, 8 the reference
    ''' code, 9 the record type, 10 the MC name and 11 the bin name. Throw_Total_Footer is indexed
    ''' by grid column and accumulates totals across rows; it is passed to blankLbl with the labels
    ''' before any totals are added.
    ''' </summary>
    Public Sub loadSaleQuotationsPartyWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        Dim DtlsLine As ListViewItem
        Dim CntId As Integer

        Dim Selectstr As String = ""
        Dim pendingFilter As String = ""
        Dim FinAt As Date
        Dim DtAt As Date
        ' Holds one row's cell texts, indexed by grid column. The widest layout (ALL with
        ' alternate and sub units and prices) needs 6 fixed cells plus 3 blocks of 6, which is 24
        ' cells, so 41 slots leave room.
        Dim Details(40) As String

        ' With the refresh box ticked, a call made after a load only stops. ReportReload is ByRef
        ' and is set True on the first pass, so the caller's flag stays True and later calls take
        ' this exit until the caller clears it or unticks the box. With the box unticked, every
        ' call reloads.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets the same two globals and hides the progress bar as the normal end of the method
            ' does, so callers see the same finished state either way.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Pending Sales Quotation (Party Wise)"
        ' Both items and columns are rebuilt, because the column set depends on the unit mode, the
        ' price flag and the company unit settings, which can differ between calls.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        blankLbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ''Header...
        blankLbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The six fixed columns come first. The row loop writes cells by position, so the column
        ' order here must match the Details order below exactly, including the optional Price and
        ' Amount pairs.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        ' In ALL mode each enabled unit kind gets a block of unit, quantity, adjusted and pending
        ' columns plus an optional price/amount pair. The main block is always added; the
        ' alternate and sub blocks only when the company decimal setting for them is -1. Example:
        ' with prices on and both extra units on, the grid has 6 + 6 + 6 + 6 = 24 columns.
        If ReportFilters.Item(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            If CompanyInfo.AltQtyDecimal = -1 Then
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty.", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            If CompanyInfo.SubUnitDecimal = -1 Then
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Qty.", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
        Else
            ' Any mode other than ALL gets a single block. The query below only supplies the unit
            ' and qty1 fields for Main, Alternate and Sub, so filter 6 must hold one of those
            ' values here.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If


        ''Details....
        If AppGlobals.Comp_CompanyDateType = Company_DateType_ID Then
            ' The range label uses ToForma when the company date type matches Company_DateType_ID,
            ' and a plain day-month-year format otherwise. The query dates go through
            ' ConvDateForVch in both cases.
            Lbl_Header2.Text = "From : " & ToForma(CDate(ReportFilters.Item(3))) & " To : " & ToForma(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
        Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
        ' pendingFilter is the date window written on the ip alias. It is appended to every
        ' summing subquery so that the totals and adjustments they add up fall in the same window,
        ' on the same date field, as the outer rows. It starts with " and" so it can follow any
        ' condition.
        If ReportFilters.Item(5) = "Due" Then
            FinAt = ReportFilters.Item(3)
            DtAt = ReportFilters.Item(4)
            pendingFilter = " and ip.duedate>=" & ConvDateForVch(FinAt, 0, False) & "  " & "and ip.duedate<=" & ConvDateForVch(DtAt, 0, False) & ""
        Else
            FinAt = ReportFilters.Item(3)
            DtAt = ReportFilters.Item(4)
            pendingFilter = " and ip.dated>=" & ConvDateForVch(FinAt, 0, False) & "  " & "and ip.dated<=" & ConvDateForVch(DtAt, 0, False) & ""
        End If
        ' CLng forces both codes to whole numbers before they enter the SQL text, so a non-numeric
        ' filter value raises a conversion error here instead of reaching the query.
        Dim RefCodeSql As String = CLng(ReportFilters.Item(8)).ToString()
        Dim RecTypeSql As String = CLng(ReportFilters.Item(9)).ToString()
        ' First half of the UNION ALL: one row per method 1 line in the range. Series, item name
        ' and party name come from correlated lookups on tran1 and master1 by code.
        Selectstr = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Selectstr = Selectstr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If ReportFilters.Item(6) = "ALL" Then
            ' The quantity shown for a method 1 row is not that line's own quantity. It is the sum
            ' over every method 1 line of voucher type 26 for the same item, MC, bin, reference
            ' code and record type in the date window; party and reference number do not limit
            ' this sum. The tl and p columns are constant zeros so this half has the same column
            ' list as the second half.
            Selectstr = Selectstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name is found in two steps: the item's master row (mastertype 6) gives a
            ' code from its v1 column, then the name of the master with that code is returned. v4
            ' and v8 are read the same way for the alternate and sub units.
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v1" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "


            Selectstr = Selectstr & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as aqty1,0 as tlaqty1,0 as paqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v4" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Selectstr = Selectstr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as sqty1,0 as tlsqty1,0 as psqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v8" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

        ElseIf ReportFilters.Item(6) = "Main" Then
            ' Single-unit modes produce one quantity field named qty1 and one unit field named
            ' unit, whatever the unit kind, so the row loop reads the same field names for Main,
            ' Alternate and Sub.
            Selectstr = Selectstr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v1" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters.Item(6) = "Alternate" Then
            Selectstr = Selectstr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v4" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters.Item(6) = "Sub" Then
            Selectstr = Selectstr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as qty1,0 as tlqty1,0 as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v8" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        End If
        ' amt sums the amounts over the same set of method 1 lines as the quantity; tlamt is zero
        ' in this half.
        Selectstr = Selectstr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as amt,0 as tlamt"
        ' The outer date range uses the same field as pendingFilter, chosen by filter 5.
        If ReportFilters.Item(5) = "Due" Then
            Selectstr = Selectstr & "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(26)  and duedate>=" & ConvDateForVch(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & ConvDateForVch(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            Selectstr = Selectstr & "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(26)  and dated>=" & ConvDateForVch(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & ConvDateForVch(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If
        ' MasterName2Code turns each name into its code. The item uses type 6, the same type the
        ' unit subqueries require for the item's master row.
        Selectstr = Selectstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
        Selectstr = Selectstr & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""

        ' The reference number is the only free-text filter. Doubling single quotes keeps it a
        ' valid SQL string literal; for example A'1 becomes A''1.
        Selectstr = Selectstr & " and refno = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode =" & RefCodeSql & "  and rectype = " & RecTypeSql & ""
        ' Grouping on every listed column leaves one row per distinct combination. The quantities
        ' in this half all come from correlated subqueries, so the grouping does not change their
        ' values.
        Selectstr = Selectstr & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype"


        ' UNION ALL keeps duplicates, so a quote row and an adjustment row with identical key
        ' columns both survive. Both halves must list the same columns in the same order, and the
        ' field names come from this first half.
        Selectstr = Selectstr + " union all "
        ' Second half, for adjustment rows. Unlike the first half, its WHERE clause has no voucher
        ' type, MC or bin condition.
        Selectstr = Selectstr & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Selectstr = Selectstr & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If ReportFilters.Item(6) = "ALL" Then
            ' Sums method 2 quantities for this row's own adjustment line only.
            Selectstr = Selectstr & " sum(Mainqty) as mqty1,"
            ' tlmqty1 repeats the quoted total for the item, MC, bin, reference code and record
            ' type in the window, with only vchtype<>0 instead of the type 26 condition. The row
            ' loop seeds the running pending balance from it.
            Selectstr = Selectstr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlmqty1,"
            ' pmqty1 is the negated quantity of every line in the same voucher with the same
            ' reference code and record type in the window, of any method.
            Selectstr = Selectstr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & "" & pendingFilter & " and ip.vchcode=vchitemref.vchcode ) as pmqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v1" & _
            " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            Selectstr = Selectstr & " sum(AltQty) as aqty1,"
            Selectstr = Selectstr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlaqty1,"
            Selectstr = Selectstr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as paqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v4" & _
            " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Selectstr = Selectstr & " sum(SubQty) as sqty1,"
            Selectstr = Selectstr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlsqty1,"
            Selectstr = Selectstr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & "" & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as psqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v8" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

        ElseIf ReportFilters.Item(6) = "Main" Then
            Selectstr = Selectstr & " sum(Mainqty) as qty1,"
            Selectstr = Selectstr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlqty1,"
            Selectstr = Selectstr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & " and ip.refcode=" & RefCodeSql & "" & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v1" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters.Item(6) = "Alternate" Then
            Selectstr = Selectstr & " sum(AltQty) as qty1,"
            Selectstr = Selectstr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlqty1,"
            Selectstr = Selectstr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & "" & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v4" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters.Item(6) = "Sub" Then
            Selectstr = Selectstr & " sum(SubQty) as qty1,"
            Selectstr = Selectstr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlqty1,"
            Selectstr = Selectstr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & "" & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as pqty1,"
            Selectstr = Selectstr & "(select name from master1 as m where m.code in(select v8" & _
        " from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt here is the negated total of method 2 amounts for the same voucher, reference code
        ' and record type in the window. tlamt is the quoted amount total under the same
        ' conditions as tlmqty1, and the row loop divides it by the quoted quantity to get a rate.
        Selectstr = Selectstr & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & "  and ip.method=2 " & pendingFilter & "  and ip.vchcode=vchitemref.vchcode) as amt,"
        Selectstr = Selectstr & " (select sum(amount) from vchitemref as ip where ip.rectype = " & RecTypeSql & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1" & pendingFilter & ") as tlamt"
        If ReportFilters.Item(5) = "Due" Then
            ' This half is scoped by method, rectype, refcode and the date window, and by item,
            ' party and reference number below.
            Selectstr = Selectstr & "  from vchitemref where method=2 and rectype = " & RecTypeSql & "  and duedate>=" & ConvDateForVch(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & ConvDateForVch(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            Selectstr = Selectstr & "  from vchitemref where method=2 and rectype = " & RecTypeSql & "  and dated>=" & ConvDateForVch(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & ConvDateForVch(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If

        Selectstr = Selectstr & " and refcode =" & RefCodeSql & "  and rectype = " & RecTypeSql & ""
        Selectstr = Selectstr & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
        Selectstr = Selectstr & " and refno = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "'"
        ' The ORDER BY applies to the combined result, so quote and adjustment rows interleave by
        ' date, then voucher, then item and line serial numbers. The running pending balances in
        ' the loop depend on this order.
        Selectstr = Selectstr & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"


        ' Working values for the adjustment rows. Each unit kind has a flag (0 until its first
        ' adjustment row, then 1), a running pending balance, and a holder for the quoted total
        ' read from the current row. Main uses tmpTLqty, tmpqty and tmptlmainqty. Alternate uses
        ' tmptlpaqty, tmppaqty and tmptlaqty. Sub uses tmpTLsqty, tmpsqty and tmptlsubqty.
        ' Single-unit modes use tmppqty, tmpqty1 and tmptlpqty.
        Dim tmpqty, tmpgrndqty, tmppqty, tmpTLqty As Double
        Dim tmppaqty, tmpaqty, tmptlaqty, tmptlpaqty As Double
        Dim tmpqty1, tmpgrndqty1, tmptlpqty, tmptlmainqty As Double
        Dim tmpsqty, tmpgrndsqty, tmpTLsqty, tmptlsubqty As Double
        ' None of these are reset inside the loop, so each running balance carries across every
        ' adjustment row of the report rather than restarting per voucher.
        tmpqty = 0
        tmpgrndqty = 0
        tmppqty = 0
        tmptlpaqty = 0
        tmppaqty = 0
        tmpaqty = 0
        tmptlaqty = 0
        tmpqty1 = 0
        tmpgrndqty1 = 0
        tmptlpqty = 0
        tmptlmainqty = 0
        tmpsqty = 0
        tmpgrndsqty = 0
        tmpTLsqty = 0
        tmptlsubqty = 0
        tmpTLqty = 0

        Dim FsRs As ADODB.Recordset = New ADODB.Recordset
        ' The progress calculation below divides by this recordset's RecordCount. The bar only
        ' tracks correctly when that count is the real number of rows, which ADO does not give for
        ' every cursor type.
        FsRs = QueryExecutor.RunSqlQueryReturn(Selectstr, 1)
        ' RecCnt is the 1-based number of the row being shown and is read before it is
        ' incremented. With 4 rows, the bar shows 25, 50, 75 and 100.
        RecCnt = 1
        With FsRs
            Do While Not .EOF
                ' The abort flag is checked before each row. This method sets it True at its end
                ' and on the early exit, so it must be False when a load starts or no rows are
                ' added.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = (RecCnt / FsRs.RecordCount) * 100
                RecCnt = RecCnt + 1
                ' Cells 0 to 37 are cleared for every row. Price cells skipped below, such as when
                ' a quoted total is null, then show blank instead of text left from the previous
                ' row.
                Details(0) = ""
                Details(1) = ""
                Details(2) = ""
                Details(3) = ""
                Details(4) = ""
                Details(5) = ""
                Details(6) = ""
                Details(7) = ""
                Details(8) = ""
                Details(9) = ""
                Details(10) = ""
                Details(11) = ""
                Details(12) = ""
                Details(13) = ""
                Details(14) = ""
                Details(15) = ""
                Details(16) = ""
                Details(17) = ""
                Details(18) = ""
                Details(19) = ""
                Details(20) = ""
                Details(21) = ""
                Details(22) = ""
                Details(23) = ""
                Details(24) = ""
                Details(25) = ""
                Details(26) = ""
                Details(27) = ""
                Details(28) = ""
                Details(29) = ""
                Details(30) = ""
                Details(31) = ""
                Details(32) = ""
                Details(33) = ""
                Details(34) = ""
                Details(35) = ""
                Details(36) = ""
                Details(37) = ""
                ' CntId is the column index of the next cell, and each cell position is followed
                ' by an increment so cells line up with the columns added above. The same index is
                ' used for Throw_Total_Footer.
                CntId = 0

                ' Method 1 rows are the quoted lines; any other method value is laid out as an
                ' adjustment row.
                If .Fields("method").Value = 1 Then
                    ' A negative amount is written back as positive into the recordset field, so
                    ' the price and amount cells below read the absolute value. Example: -500
                    ' becomes 500.
                    If .Fields("amt").Value < 0 Then .Fields("amt").Value = (.Fields("amt").Value * -1)
                    Details(CntId) = .Fields("refno").Value
                    CntId = CntId + 1
                    Details(CntId) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                    CntId = CntId + 1
                    Details(CntId) = Format(.Fields("duedate").Value, "dd-MM-yyyy")
                    CntId = CntId + 1
                    ' For a negative voucher code, the Vch. No. column shows the reference number
                    ' instead of the voucher number.
                    If .Fields("vchcode").Value < 0 Then
                        Details(CntId) = Trim(.Fields("refno").Value)
                        CntId = CntId + 1
                    Else
                        Details(CntId) = Trim(.Fields("vchno").Value)
                        CntId = CntId + 1
                    End If
                    Details(CntId) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value)
                    CntId = CntId + 1
                    Details(CntId) = .Fields("Iname").Value
                    CntId = CntId + 1
                    If ReportFilters.Item(6) = "ALL" Then
                        Details(CntId) = .Fields("munit").Value
                        CntId = CntId + 1
                        ' In a quote row only the quoted quantity columns add to the footer; the
                        ' adjusted and pending cells stay blank. A blank footer cell is set to 0
                        ' first so CDbl can add to it. For example, a footer of 10 and a quantity
                        ' of 5 leave it at the formatted 15.
                        Details(CntId) = DecimalFormat(.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                        Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("mqty1").Value), 2)
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The rate is the summed amount divided by the summed quantity, e.g.
                            ' 1,000 over 40 gives 25. The amount cell shows the sum itself.
                            Details(CntId) = DecimalFormat(.Fields("amt").Value / .Fields("mqty1").Value, 2)
                            CntId = CntId + 1
                            Details(CntId) = DecimalFormat(.Fields("amt").Value, 2)
                            CntId = CntId + 1
                        End If
                        ' This block and the sub-unit block below repeat the same layout for the
                        ' alternate and sub quantities. Each divides the same amount by its own
                        ' quantity to get its rate.
                        If CompanyInfo.AltQtyDecimal = -1 Then
                            Details(CntId) = .Fields("aunit").Value
                            CntId = CntId + 1
                            Details(CntId) = DecimalFormat(.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("aqty1").Value), 2)
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1

                            If ReportFilters.Item(7) = "Y" Then
                                Details(CntId) = DecimalFormat(.Fields("amt").Value / .Fields("aqty1").Value, 2)
                                CntId = CntId + 1
                                Details(CntId) = DecimalFormat(.Fields("amt").Value, 2)
                                CntId = CntId + 1
                            End If
                        End If
                        If CompanyInfo.SubUnitDecimal = -1 Then
                            Details(CntId) = .Fields("sunit").Value
                            CntId = CntId + 1
                            Details(CntId) = DecimalFormat(.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("sqty1").Value), 2)
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1
                            If ReportFilters.Item(7) = "Y" Then
                                Details(CntId) = DecimalFormat(.Fields("amt").Value / .Fields("sqty1").Value, 2)
                                CntId = CntId + 1
                                Details(CntId) = DecimalFormat(.Fields("amt").Value, 2)
                                CntId = CntId + 1
                            End If
                        End If
                    Else
                        ' Single-unit modes read the generic qty1 and unit fields, which the query
                        ' fills from the main, alternate or sub columns according to filter 6.
                        Details(CntId) = .Fields("unit").Value
                        CntId = CntId + 1
                        Details(CntId) = DecimalFormat(.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                        Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("qty1").Value), 2)
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        If ReportFilters.Item(7) = "Y" Then
                            Details(CntId) = DecimalFormat(.Fields("amt").Value / .Fields("qty1").Value, 2)
                            CntId = CntId + 1
                            Details(CntId) = DecimalFormat(.Fields("amt").Value, 2)
                            CntId = CntId + 1
                        End If
                    End If

                    ' The ListViewItem takes its texts from Details in order. The tag holds the
                    ' voucher code, series and voucher type, each followed by a semicolon.
                    DtlsLine = New ListViewItem(Details)
                    DtlsLine.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                    MastList.Items.Add(DtlsLine)
                Else
                    ' The quoted amount total is made positive when present. A null total is left
                    ' as is, and the main price cells then stay blank.
                    If Not IsDBNull(.Fields("tlamt").Value) AndAlso .Fields("tlamt").Value < 0 Then .Fields("tlamt").Value = (.Fields("tlamt").Value * -1)
                    Details(CntId) = .Fields("refno").Value
                    CntId = CntId + 1
                    Details(CntId) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                    CntId = CntId + 1
                    Details(CntId) = Format(.Fields("duedate").Value, "dd-MM-yyyy")
                    CntId = CntId + 1
                    If .Fields("vchcode").Value < 0 Then
                        Details(CntId) = Trim(.Fields("refno").Value)
                        CntId = CntId + 1
                    Else
                        Details(CntId) = Trim(.Fields("vchno").Value)
                        CntId = CntId + 1
                    End If
                    Details(CntId) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value)
                    CntId = CntId + 1
                    Details(CntId) = .Fields("Iname").Value
                    CntId = CntId + 1
                    ' In an adjustment row the quoted quantity cell is blank. The adjusted cell
                    ' shows the row's own quantity and adds it to the footer, and the pending cell
                    ' shows the running balance.
                    If ReportFilters.Item(6) = "ALL" Then
                        Details(CntId) = .Fields("munit").Value
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        ' Adjustment quantities may be stored negative; both the cell and the
                        ' footer use the absolute value. Example: -30 shows 30 and adds 30 to the
                        ' footer total.
                        If .Fields("mqty1").Value < 0 Then
                            Details(CntId) = DecimalFormat(.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("mqty1").Value * -1), 2)
                            CntId = CntId + 1
                        Else
                            Details(CntId) = DecimalFormat(.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("mqty1").Value), 2)
                            CntId = CntId + 1
                        End If
                        ' A null quoted total, as when no quote lines match, counts as zero.
                        If IsDBNull(.Fields("tlmqty1").Value) Then
                            tmptlmainqty = 0
                        Else
                            tmptlmainqty = .Fields("tlmqty1").Value
                        End If
                        ' The first adjustment row seeds the balance with the quoted total plus
                        ' its own signed quantity; later rows only add their quantity. Example:
                        ' with adjustments stored negative, a quoted 100 followed by -30 and -20
                        ' gives pending 70, then 50. The flag is never cleared in this method, so
                        ' a later adjustment row for another voucher continues from 50.
                        If tmpTLqty = 0 Then
                            tmpqty = tmptlmainqty + .Fields("mqty1").Value
                            tmpTLqty = 1
                        Else
                            tmpgrndqty = tmpqty + .Fields("mqty1").Value
                            tmpqty = tmpgrndqty
                        End If
                        ' The pending cell shows the balance without its sign, while the pending
                        ' amount below multiplies the rate by the signed balance.
                        If tmpqty < 0 Then
                            Details(CntId) = DecimalFormat(tmpqty * -1, 2)
                            CntId = CntId + 1
                        Else
                            Details(CntId) = DecimalFormat(tmpqty, 2)
                            CntId = CntId + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(.Fields("tlamt").Value) Or IsDBNull(.Fields("tlmqty1").Value) Then
                                Details(CntId) = ""
                                CntId = CntId + 1
                                Details(CntId) = ""
                                CntId = CntId + 1
                            Else
                                ' The rate is the quoted amount over the quoted quantity, and the
                                ' pending amount is that rate times the running balance. Example:
                                ' 1,000 over 100 gives 10, and a balance of 70 gives 700.
                                Details(CntId) = DecimalFormat(.Fields("tlamt").Value / .Fields("tlmqty1").Value, 2)
                                CntId = CntId + 1
                                Details(CntId) = DecimalFormat((.Fields("tlamt").Value / .Fields("tlmqty1").Value) * tmpqty, 2)
                                CntId = CntId + 1
                            End If
                        End If

                        ' The alternate block follows the main block's steps with its own flag and
                        ' balance. Its price cells are guarded only by the quoted alternate
                        ' quantity being non-null, and a skipped cell keeps the blank set at the
                        ' top of the loop.
                        If CompanyInfo.AltQtyDecimal = -1 Then
                            Details(CntId) = .Fields("aunit").Value
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1
                            If .Fields("aqty1").Value < 0 Then
                                Details(CntId) = DecimalFormat(.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                                Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("aqty1").Value * -1), 2)
                                CntId = CntId + 1
                            Else
                                Details(CntId) = DecimalFormat(.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                                Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("aqty1").Value), 2)
                                CntId = CntId + 1
                            End If
                            If IsDBNull(.Fields("tlaqty1").Value) Then
                                tmptlaqty = 0
                            Else
                                tmptlaqty = .Fields("tlaqty1").Value
                            End If
                            If tmptlpaqty = 0 Then
                                tmppaqty = tmptlaqty + .Fields("aqty1").Value
                                tmptlpaqty = 1
                            Else
                                tmpaqty = tmppaqty + .Fields("aqty1").Value
                                tmppaqty = tmpaqty
                            End If
                            If tmppaqty < 0 Then
                                Details(CntId) = DecimalFormat(tmppaqty * -1, 2)
                                CntId = CntId + 1
                            Else
                                Details(CntId) = DecimalFormat(tmppaqty, 2)
                                CntId = CntId + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                If Not IsDBNull(.Fields("tlaqty1").Value) Then Details(CntId) = DecimalFormat(.Fields("tlamt").Value / .Fields("tlaqty1").Value, 2)
                                CntId = CntId + 1
                                If Not IsDBNull(.Fields("tlaqty1").Value) Then Details(CntId) = DecimalFormat((.Fields("tlamt").Value / .Fields("tlaqty1").Value) * tmppaqty, 2)
                                CntId = CntId + 1
                            End If
                        End If
                        ' The sub unit repeats the same steps, with tmpTLsqty as the flag and
                        ' tmpsqty as the balance.
                        If CompanyInfo.SubUnitDecimal = -1 Then
                            Details(CntId) = .Fields("sunit").Value
                            CntId = CntId + 1
                            Details(CntId) = ""
                            CntId = CntId + 1
                            If .Fields("sqty1").Value < 0 Then
                                Details(CntId) = DecimalFormat(.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                                Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("sqty1").Value * -1), 2)
                                CntId = CntId + 1
                            Else
                                Details(CntId) = DecimalFormat(.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                                Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("sqty1").Value), 2)
                                CntId = CntId + 1
                            End If
                            If IsDBNull(.Fields("tlsqty1").Value) Then
                                tmptlsubqty = 0
                            Else
                                tmptlsubqty = .Fields("tlsqty1").Value
                            End If
                            If tmpTLsqty = 0 Then
                                tmpsqty = tmptlsubqty + .Fields("sqty1").Value
                                tmpTLsqty = 1
                            Else
                                tmpgrndsqty = tmpsqty + .Fields("sqty1").Value
                                tmpsqty = tmpgrndsqty
                            End If
                            If tmpsqty < 0 Then
                                Details(CntId) = DecimalFormat(tmpsqty * -1, 2)
                                CntId = CntId + 1
                            Else
                                Details(CntId) = DecimalFormat(tmpsqty, 2)
                                CntId = CntId + 1
                            End If
                            If ReportFilters.Item(7) = "Y" Then
                                If Not IsDBNull(.Fields("tlsqty1").Value) Then Details(CntId) = DecimalFormat(.Fields("tlamt").Value / .Fields("tlsqty1").Value, 2)
                                CntId = CntId + 1
                                If Not IsDBNull(.Fields("tlsqty1").Value) Then Details(CntId) = DecimalFormat((.Fields("tlamt").Value / .Fields("tlsqty1").Value) * tmpsqty, 2)
                                CntId = CntId + 1
                            End If
                        End If

                    Else
                        ' Single-unit modes keep one flag and balance (tmppqty and tmpqty1) for
                        ' whichever unit filter 6 picked, reading the generic qty1, tlqty1 and
                        ' unit fields.
                        Details(CntId) = .Fields("unit").Value
                        CntId = CntId + 1
                        Details(CntId) = ""
                        CntId = CntId + 1
                        If .Fields("qty1").Value < 0 Then
                            Details(CntId) = DecimalFormat(.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("qty1").Value * -1), 2)
                            CntId = CntId + 1
                        Else
                            Details(CntId) = DecimalFormat(.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(CntId))) = 0 Then Throw_Total_Footer(CntId) = 0
                            Throw_Total_Footer(CntId) = DecimalFormat(CDbl(Throw_Total_Footer(CntId)) + CDbl(.Fields("qty1").Value), 2)
                            CntId = CntId + 1
                        End If
                        If IsDBNull(.Fields("tlqty1").Value) Then
                            tmptlpqty = 0
                        Else
                            tmptlpqty = .Fields("tlqty1").Value
                        End If
                        If tmppqty = 0 Then
                            tmpqty1 = tmptlpqty + .Fields("qty1").Value
                            tmppqty = 1
                        Else
                            tmpgrndqty1 = tmpqty1 + .Fields("qty1").Value
                            tmpqty1 = tmpgrndqty1
                        End If
                        If tmpqty1 < 0 Then
                            Details(CntId) = DecimalFormat(tmpqty1 * -1, 2)
                            CntId = CntId + 1
                        Else
                            Details(CntId) = DecimalFormat(tmpqty1, 2)
                            CntId = CntId + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(.Fields("tlqty1").Value) Then Details(CntId) = DecimalFormat(.Fields("tlamt").Value / .Fields("tlqty1").Value, 2)
                            CntId = CntId + 1
                            If Not IsDBNull(.Fields("tlqty1").Value) Then Details(CntId) = DecimalFormat((.Fields("tlamt").Value / .Fields("tlqty1").Value) * tmpqty1, 2)
                            CntId = CntId + 1
                        End If
                    End If

                    DtlsLine = New ListViewItem(Details)
                    DtlsLine.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                    MastList.Items.Add(DtlsLine)
                End If
                ' Moves to the next row; the loop ends at EOF or when the abort flag is seen.
                .MoveNext()
            Loop
            ' Grid settings are applied only after all rows have been added.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' UpgradePosition receives the report key and the filled list once loading is
            ' complete.
            UpgradePosition("SaleQuotationsPartyWisedet", MastList)
            ' The two globals are set True and the progress bar is hidden, matching the early exit
            ' near the top.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End With
    End Sub
End Class
