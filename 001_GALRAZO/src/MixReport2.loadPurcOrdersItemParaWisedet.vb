' Builds a pending-orders or pending-indents list for one item: order lines show ordered
' quantities, and adjustment lines show the adjusted quantity and the balance still pending, in
' one unit or in all three units, with optional price and amount columns. The method reads its
' settings from positional entries of ReportFilters and sets the heading, columns and header
' labels. It then runs one two-part UNION ALL query: method=1 rows carry the ordered totals, and
' method=2 rows carry each adjustment together with the ordered total it is measured against. Rows
' come back sorted by date and voucher, and the loop carries running pending balances from one
' adjustment row to the next, so row order drives every pending figure. Column totals build up in
' Throw_Total_Footer by column index, and AppGlobals.reportAbort both stops the loop and is set
' again on exit.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is the party name, 1 the ref. no., 2 the item
    ''' name, and 3 and 4 the date range. Entry 5 is "Due" to filter on due date instead of voucher
    ''' date. Entry 6 is the unit mode ("All", "Main", "Alternate" or "Sub"), 7 is "Y" for price and
    ''' amount columns, 8 the ref. code and 9 the rectype. Entry 10 is the MC name, 11 the bin name,
    ''' and 12 to 16 are the five parameter codes. ReportReload and Throw_Total_Footer are written
    ''' back to the caller.
    ''' </summary>
    Public Sub loadPurcOrdersItemParaWisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Both stay 0 when Item(9) is not 10, 18 or 21. In that case the ordered-quantity
        ' subqueries, which require both vchtype in(0) and vchtype<>0, sum no rows and yield NULL.
        Dim VchTypeP, PartyCode As Long
        Dim WhereString As String
        Dim Sqlstring As String
        ' Holds the cells of one ListView line, left to right in column order. Throwrow is the
        ' index of the next cell to write and also serves as the footer slot index.
        Dim Throw_Array() As String
        Dim Throwitems As ListViewItem
        ' Set to -1 here, then reset to 0 at the start of each row before any cell is written.
        Dim Throwrow As Integer

        ' Running pending balances: Tqty for the single-unit modes, and Tqty1, Tqty2 and Tqty3 for
        ' the main, alternate and sub units in "All" mode. Each is seeded from the ordered total
        ' on the first adjustment row and then carries across every later adjustment row of the
        ' result, not per reference.
        Dim Tqty As Double
        ' TQty_P, TQty_P1, TQty_E1 and TQty_P2 are 0/1 flags that record whether the matching
        ' running balance has been seeded yet. Tlqty, tlqty1, Tlqty2 and Tlqty3 hold the ordered
        ' total read from the current row.
        Dim TQty_P As Double
        Dim tmpgqty As Double
        Dim Tlqty As Double
        Dim Tamt_Br2 As Double
        Dim Tamt_Br1 As Double
        Dim Tqty1 As Double
        Dim TQty_P1 As Double
        Dim tmpgqty1 As Double
        Dim tlqty1 As Double
        Dim Tqty2 As Double
        Dim TQty_E1 As Double
        Dim tmpgqty2 As Double
        Dim Tlqty2 As Double
        Dim Tqty3 As Double
        Dim TQty_P2 As Double
        Dim tmpgqty3 As Double
        Dim Tlqty3 As Double

        ' When the refresh box is ticked and the report has already been built once, the list is
        ' left as it is and only the closing steps at Jump1 run. The progress bar is hidden first
        ' so it does not stay on screen.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True

            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo Jump1
        Else
            ' ReportReload is ByRef, so the caller's flag is set here. The next call with the
            ' refresh box ticked then takes the early exit above, while an unticked box rebuilds
            ' every time.
            ReportReload = True
        End If

        ' Rectype 10 uses voucher type 31 and looks the party up with master type 11. Rectypes 18
        ' and 21 use voucher type 13 and master type 2. The same Item(9) number becomes RecTypeSql
        ' in every query filter below.
        If (ReportFilters.Item(9)) = 10 Then
            LableHading.Text = "Pending Indent Details"
            VchTypeP = 31
            PartyCode = MasC.MasterName2Code(ReportFilters.Item(0), 11, 0)
        ElseIf (ReportFilters.Item(9)) = 18 Or (ReportFilters.Item(9)) = 21 Then
            LableHading.Text = "Pending Purchase Orders Details"
            VchTypeP = 13
            PartyCode = MasC.MasterName2Code(ReportFilters.Item(0), 2, 0)
        End If

        ' Both items and columns are cleared because the column set depends on Item(6) and
        ' Item(7), which can differ from one call to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' ResetFooter receives the labels and the footer array before any row adds to
        ' Throw_Total_Footer. The loop adds onto whatever text each footer cell already holds and
        ' treats only a blank cell as 0.
        ResetFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ResetFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' These five columns, indexes 0 to 4, are shared by both layouts and match the first five
        ' cells that every row writes.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)


        ' With "All", the layout repeats unit, ordered, adjusted and pending for the main,
        ' alternate and sub units. When Item(7) is "Y", a price follows each group and one amount
        ' comes at the end: 21 columns with prices, 17 without. The loop must add cells in exactly
        ' this order, because a value's position is what ties it to its column and to its footer
        ' slot.
        If (ReportFilters.Item(6)) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If (ReportFilters.Item(7)) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
            If (ReportFilters.Item(7)) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            If (ReportFilters.Item(7)) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        Else
            ' Any other unit mode shows a single unit group: 9 columns, or 11 with price and
            ' amount. The query names its columns qty1, unit and so on in all three single-unit
            ' modes, so one loop branch serves Main, Alternate and Sub.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If (ReportFilters.Item(7)) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

        End If


        ' Financial-date companies get their dates through GetFinancialDate. Others get the
        ' dd-MM-yyyy text of the raw filter values, and CDate throws if a value cannot be read as
        ' a date.
        If AppGlobals.Comp_CompanyDateType = dts_financial Then
            Lbl_Header2.Text = "Date From : " + GetFinancialDate(ReportFilters.Item(3)) + " To : " + GetFinancialDate(ReportFilters.Item(4))
        Else
            Lbl_Header2.Text = "Date From : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        ' The bin name is shown only when bins are enabled, but the five parameter codes are
        ' turned into names either way.
        If SysPrefrence.EnableBin = True Then
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11) & _
            ", Para1:" & MasC.MasterParameterCode2Name(ReportFilters.Item(12)) & _
            ", Para2:" & MasC.MasterParameterCode2Name(ReportFilters.Item(13)) & _
            ", Para3:" & MasC.MasterParameterCode2Name(ReportFilters.Item(14)) & _
            ", Para4:" & MasC.MasterParameterCode2Name(ReportFilters.Item(15)) & _
            ", Para5:" & MasC.MasterParameterCode2Name(ReportFilters.Item(16)) & _
            ""
        Else
            Lbl_Header3.Text = "Para1:" + MasC.MasterParameterCode2Name(ReportFilters.Item(12)) + _
            ", Para2:" + MasC.MasterParameterCode2Name(ReportFilters.Item(13)) + _
            ", Para3:" + MasC.MasterParameterCode2Name(ReportFilters.Item(14)) + _
            ", Para4:" + MasC.MasterParameterCode2Name(ReportFilters.Item(15)) + _
            ", Para5:" + MasC.MasterParameterCode2Name(ReportFilters.Item(16)) + _
            ""
        End If


        ' Headers 4 and 5 show the item and MC names exactly as given in the filters; no code
        ' lookup is done for them.
        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)

        ' The 41 slots (0 to 40) exceed the widest layout of 21 columns. The ListViewItem built
        ' from the array gets a subitem for every slot, but Details view shows only as many as
        ' there are columns.
        ReDim Throw_Array(40)
        Throwrow = -1

        ' WhereString is used only inside correlated subqueries, which is why it carries the ip.
        ' prefix. It picks due date or voucher date by the same Item(5) test as the outer filters,
        ' so ordered totals and listed rows cover the same date window.
        If (ReportFilters.Item(5)) = "Due" Then
            WhereString = " and ip.duedate>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            WhereString = " and ip.dated>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If

        ' Text filters have their single quotes doubled so each value stays one SQL string
        ' literal; for example, A'B becomes A''B. Appending "" first turns a Nothing entry into an
        ' empty string.
        Dim RefNoSql As String = Replace(ReportFilters.Item(1) & "", "'", "''")
        Dim ParaSql1 As String = Replace(ReportFilters.Item(12) & "", "'", "''")
        Dim ParaSql2 As String = Replace(ReportFilters.Item(13) & "", "'", "''")
        Dim ParaSql3 As String = Replace(ReportFilters.Item(14) & "", "'", "''")
        Dim ParaSql4 As String = Replace(ReportFilters.Item(15) & "", "'", "''")
        Dim ParaSql5 As String = Replace(ReportFilters.Item(16) & "", "'", "''")
        ' Ref. code and rectype are converted to Long, so they go into the SQL as bare numbers.
        ' CLng throws if either entry is not numeric.
        Dim RefCodeSql As Long = CLng(ReportFilters.Item(8))
        Dim RecTypeSql As Long = CLng(ReportFilters.Item(9))

        ' The first half of the UNION ALL selects the order or indent rows themselves (method=1).
        ' The opening parenthesis closes only just before the final order by, which then sorts the
        ' combined result. Series, item name and party name come from per-row lookups in tran1 and
        ' master1.
        Sqlstring = "(select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Sqlstring = Sqlstring + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If (ReportFilters.Item(6)) = "All" Then
            ' The ordered quantity is not this row's own quantity. It is a correlated sum over
            ' every method=1 row with the same item, MC, bin, ref. code, rectype, voucher type,
            ' parameters and date window. For example, two order lines of 6 and 4 units each show
            ' 10. The tl and p columns are fixed at 0 in this half.
            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name comes from the item's master record (mastertype 6). Its v1 holds the
            ' main unit's code, which is looked up again in master1 for the name; the alternate
            ' and sub units use v4 and v8 the same way.
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "


            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as aqty1,0 as tlaqty1,0 as paqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as sqty1,0 as tlsqty1,0 as psqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf (ReportFilters.Item(6)) = "Main" Then
            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf (ReportFilters.Item(6)) = "Alternate" Then
            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf (ReportFilters.Item(6)) = "Sub" Then
            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If

        ' amt uses the same correlated filter as the quantity. The price on an order line is
        ' therefore this total amount over the total ordered quantity; for example, amt 500 over
        ' 10 units gives 50.
        Sqlstring = Sqlstring + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
        "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
        WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as amt,0 as tlamt"


        ' This is the outer filter of the first half. The date column tested here must match the
        ' one in WhereString, which is built from the same Item(5) test.
        If (ReportFilters.Item(5)) = "Due" Then
            Sqlstring = Sqlstring + "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(" & VchTypeP & ") and  duedate>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            Sqlstring = Sqlstring + "  from vchitemref where  method=1 and rectype = " & RecTypeSql & "  and vchtype in(" & VchTypeP & ") and  dated>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If


        ' Item, MC and bin names are turned into codes with master types 6, 11 and 130, and each
        ' must match exactly.
        Sqlstring = Sqlstring & " and itemcode = " & MasC.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "

        Sqlstring = Sqlstring + " and partycode = " & PartyCode & ""

        ' Ref. no., ref. code, rectype and the five parameters are all equality tests. Rectype is
        ' tested a second time here with the same value.
        Sqlstring = Sqlstring + " and refno = '" & RefNoSql & "' and refcode =" & RefCodeSql & "  and rectype = " & RecTypeSql & " and para1='" & ParaSql1 & "' and para2='" & ParaSql2 & "' and para3='" & ParaSql3 & "' and para4='" & ParaSql4 & "' and para5='" & ParaSql5 & "' "

        ' Grouping on every selected plain column yields one row per distinct order line. The
        ' quantity and amount values come only from the subqueries.
        Sqlstring = Sqlstring + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype "

        ' Both halves must give the same number of columns in the same order. The quantity, tl and
        ' p columns, the unit names, amt and tlamt line up by position.
        Sqlstring = Sqlstring + " union all "

        ' The second half selects adjustment rows (method=2), with the same leading columns as the
        ' first half.
        Sqlstring = Sqlstring + " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        Sqlstring = Sqlstring + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

        If (ReportFilters.Item(6)) = "All" Then
            ' In the adjustment half, each quantity column is the row's own quantity times -1.
            Sqlstring = Sqlstring + " sum(Mainqty)*-1 as mqty1,"
            ' tlmqty1 repeats the first half's ordered main total on every adjustment row. This
            ' lets the loop seed the running pending balance without looking back at earlier order
            ' rows.
            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlmqty1,"

            ' pmqty1 sums the main quantity of every row with this rectype and ref. code in the
            ' date window, orders and adjustments alike.
            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as pmqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

            Sqlstring = Sqlstring + " sum(AltQty)*-1 as aqty1,"

            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlaqty1,"

            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as paqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

            Sqlstring = Sqlstring + " sum(SubQty)*-1 as sqty1,"

            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlsqty1,"

            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as psqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

        ElseIf (ReportFilters.Item(6)) = "Main" Then
            ' Single-unit modes follow the same pattern: the adjustment's own sum negated as qty1,
            ' the ordered total as tlqty1, and the overall sum as pqty1.
            Sqlstring = Sqlstring + " sum(Mainqty)*-1 as qty1,"
            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlqty1,"

            Sqlstring = Sqlstring + " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf (ReportFilters.Item(6)) = "Alternate" Then
            Sqlstring = Sqlstring + " sum(AltQty)*-1 as qty1,"
            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlqty1,"

            Sqlstring = Sqlstring + " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf (ReportFilters.Item(6)) = "Sub" Then
            Sqlstring = Sqlstring + " sum(SubQty)*-1 as qty1,"
            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
            "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
            WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlqty1,"
            Sqlstring = Sqlstring + " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeSql & "  and ip.refcode=" & RefCodeSql & " " & _
            WhereString & ") as pqty1,"
            Sqlstring = Sqlstring + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If

        ' In this half, amt is the negated total of all method=2 amounts for the ref. code in the
        ' window. Adjustment lines take their price from tlamt instead.
        Sqlstring = Sqlstring + " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeSql & " and ip.refcode=" & RefCodeSql & "  and ip.method=2 " & WhereString & ") as amt,"

        ' tlamt is the ordered total amount, the same figure the first half returns as amt.
        Sqlstring = Sqlstring + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchTypeP & ")  and ip.rectype = " & RecTypeSql & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasC.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasC.MasterName2Code(ReportFilters.Item(11), 130, 0) & _
        "  and ip.vchtype<>0     and ip.refcode=" & RefCodeSql & "  and ip.method=1 " & _
        WhereString & "  and ip.para1='" & ParaSql1 & "' and ip.para2='" & ParaSql2 & "' and ip.para3='" & ParaSql3 & "' and ip.para4='" & ParaSql4 & "' and ip.para5='" & ParaSql5 & "' ) as tlamt"

        ' Unlike the first half, adjustment rows are filtered only by method, rectype, date window
        ' and ref. code. There is no test on item, party, MC, bin, voucher type, ref. no. or
        ' parameters.
        If (ReportFilters.Item(5)) = "Due" Then
            Sqlstring = Sqlstring + "  from vchitemref where method=2 and rectype = " & RecTypeSql & " and  duedate>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        Else
            Sqlstring = Sqlstring + "  from vchitemref where method=2 and rectype = " & RecTypeSql & " and dated>=" & GetSqlValue(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & GetSqlValue(CDate(ReportFilters.Item(4)), 0, False) & ""
        End If

        Sqlstring = Sqlstring + " and refcode =" & RefCodeSql & ""

        ' Sorting by date, then voucher code, item line, sub line and ref. code fixes the order in
        ' which adjustment rows are applied to the running pending balances.
        Sqlstring = Sqlstring + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype ) order by dated,vchcode,itemsrno,srno,refcode"

        ' Balances and flags start at 0 on each build, so seeding restarts with the first
        ' adjustment row of this result.
        Tqty = 0
        TQty_P = 0
        tmpgqty = 0
        Tlqty = 0
        Tamt_Br2 = 0
        Tamt_Br1 = 0
        Tqty1 = 0
        TQty_P1 = 0
        tmpgqty1 = 0
        tlqty1 = 0
        Tqty2 = 0
        TQty_E1 = 0
        tmpgqty2 = 0
        Tlqty2 = 0
        Tqty3 = 0
        TQty_P2 = 0
        tmpgqty3 = 0
        Tlqty3 = 0
        Dim VAR_Rs As New ADODB.Recordset
        ' The whole result is read through this one recordset, and its RecordCount drives the
        ' progress bar below.
        VAR_Rs = QueryExecutor.RunSqlQueryReturn(Sqlstring, 1)

        Dim tmpenteri As Integer
        tmpenteri = 1
        Do While VAR_Rs.EOF = False
            ' This method always ends by setting AppGlobals.reportAbort to True, so the caller
            ' must clear it before the next run, or the loop stops before reading its first row.
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If

            ' Progress is the 1-based row number over the row count; with 4 rows the bar reads 25,
            ' 50, 75 and then 100.
            PrgressBar.Value = (tmpenteri / VAR_Rs.RecordCount) * 100
            tmpenteri = tmpenteri + 1

            ' Cells are blanked before each row because the same array is reused for every line.
            Throw_Array(0) = ""
            Throw_Array(1) = ""
            Throw_Array(2) = ""
            Throw_Array(3) = ""
            Throw_Array(4) = ""
            Throw_Array(5) = ""
            Throw_Array(6) = ""
            Throw_Array(7) = ""
            Throw_Array(8) = ""
            Throw_Array(9) = ""
            Throw_Array(10) = ""
            Throw_Array(11) = ""
            Throw_Array(12) = ""
            Throw_Array(13) = ""
            Throw_Array(14) = ""
            Throw_Array(15) = ""
            Throw_Array(16) = ""
            Throw_Array(17) = ""
            Throw_Array(18) = ""
            Throw_Array(19) = ""
            Throw_Array(20) = ""
            Throw_Array(21) = ""
            Throw_Array(22) = ""
            Throw_Array(23) = ""
            Throw_Array(24) = ""
            Throw_Array(25) = ""
            Throw_Array(12) = ""
            Throw_Array(27) = ""
            Throw_Array(28) = ""
            Throw_Array(29) = ""
            Throw_Array(30) = ""
            Throw_Array(31) = ""
            Throw_Array(32) = ""
            Throw_Array(33) = ""
            Throw_Array(34) = ""
            Throw_Array(35) = ""
            Throw_Array(36) = ""
            Throw_Array(37) = ""
            ' Cell writing restarts at column 0, and Throwrow then counts up in step with the
            ' column layout.
            Throwrow = 0

            ' method=1 rows are order or indent lines and fill only the ordered side. Any other
            ' method value is handled as an adjustment line.
            If VAR_Rs.Fields("method").Value = 1 Then
                ' Tamt_Br1 is the absolute ordered amount, or 0 when amt is NULL; -500 and 500
                ' both give 500.
                If IsDBNull(VAR_Rs.Fields("amt").Value) Then
                    Tamt_Br1 = 0
                Else
                    If VAR_Rs.Fields("amt").Value < 0 Then
                        Tamt_Br1 = VAR_Rs.Fields("amt").Value * -1
                    Else
                        Tamt_Br1 = VAR_Rs.Fields("amt").Value
                    End If
                End If

                Throw_Array(Throwrow) = VAR_Rs.Fields("refno").Value
                Throwrow = Throwrow + 1
                If AppGlobals.Comp_CompanyDateType = dts_financial Then
                    Throw_Array(Throwrow) = GetFinancialDate(VAR_Rs.Fields("dated").Value)
                Else
                    Throw_Array(Throwrow) = Format(VAR_Rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Throwrow = Throwrow + 1
                ' A negative vchcode shows the ref. no. in the voucher number column instead of
                ' vchno.
                If (VAR_Rs.Fields("vchcode").Value < 0) Then
                    Throw_Array(Throwrow) = Trim(VAR_Rs.Fields("refno").Value)
                    Throwrow = Throwrow + 1
                Else
                    Throw_Array(Throwrow) = Trim(VAR_Rs.Fields("vchno").Value)
                    Throwrow = Throwrow + 1
                End If


                Throw_Array(Throwrow) = MasC.Vchtype2ShortName(VAR_Rs.Fields("vchtype").Value)
                Throwrow = Throwrow + 1
                Throw_Array(Throwrow) = VAR_Rs.Fields("pname").Value
                Throwrow = Throwrow + 1
                If (ReportFilters.Item(6)) = "All" Then
                    Throw_Array(Throwrow) = VAR_Rs.Fields("munit").Value
                    Throwrow = Throwrow + 1
                    ' The ordered total is formatted to 2 decimals and also added to the footer
                    ' slot of the same index. The footer keeps formatted text, which is converted
                    ' back to a number on each addition.
                    Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("mqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                    Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("mqty1").Value), 2)
                    Throwrow = Throwrow + 1

                    ' Order lines leave adjusted and pending blank; those values appear only on
                    ' adjustment lines.
                    Throw_Array(Throwrow) = ""   'adj.
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""   'pen.
                    Throwrow = Throwrow + 1
                    If ReportFilters.Item(7) = "Y" Then
                        ' Unit price is the ordered amount over this unit's ordered total; 500
                        ' over 10 gives 50.00.
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1 / VAR_Rs.Fields("mqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    Throw_Array(Throwrow) = VAR_Rs.Fields("aunit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("aqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                    Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("aqty1").Value), 2)
                    Throwrow = Throwrow + 1

                    Throw_Array(Throwrow) = ""   'adj.
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""   'pen.
                    Throwrow = Throwrow + 1
                    If ReportFilters.Item(7) = "Y" Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1 / VAR_Rs.Fields("aqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    Throw_Array(Throwrow) = VAR_Rs.Fields("sunit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("sqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                    Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("sqty1").Value), 2)
                    Throwrow = Throwrow + 1

                    Throw_Array(Throwrow) = ""   'adj.
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""   'pen.
                    Throwrow = Throwrow + 1
                    If ReportFilters.Item(7) = "Y" Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1 / VAR_Rs.Fields("sqty1").Value), 2)
                        Throwrow = Throwrow + 1
                        ' The amount cell is the whole positive ordered amount, added as it is to
                        ' the amount footer.
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1), 2)  'Amount
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + Tamt_Br1, 2)
                        Throwrow = Throwrow + 1
                    End If

                Else
                    ' The single-unit layout keeps the same cell order with qty1 and unit, and
                    ' puts price and amount directly after pending.
                    Throw_Array(Throwrow) = VAR_Rs.Fields("unit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                    Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("qty1").Value), 2)
                    Throwrow = Throwrow + 1

                    Throw_Array(Throwrow) = ""   'adj.
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""   'pen.
                    Throwrow = Throwrow + 1
                    If ReportFilters.Item(7) = "Y" Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1 / VAR_Rs.Fields("qty1").Value), 2)
                        Throwrow = Throwrow + 1
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br1), 2)  'Amount
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + Tamt_Br1, 2)
                        Throwrow = Throwrow + 1
                    End If
                End If

                ' Array slot 0 becomes the item's text and the remaining slots become subitems.
                Throwitems = New ListViewItem(Throw_Array)
                ' The tag packs voucher code, series and voucher type as
                ' "vchcode;series;vchtype;", with a trailing semicolon.
                Throwitems.Tag = VAR_Rs.Fields("vchcode").Value & ";" & VAR_Rs.Fields("series").Value & ";" & VAR_Rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(Throwitems)

            Else
                ' On an adjustment line, Tamt_Br2 takes the absolute ordered total amount (tlamt),
                ' not the adjustment's own amount. Price and amount below are therefore valued at
                ' the ordered rate.
                If IsDBNull(VAR_Rs.Fields("tlamt").Value) Then
                    Tamt_Br2 = 0
                Else
                    If VAR_Rs.Fields("tlamt").Value < 0 Then
                        Tamt_Br2 = VAR_Rs.Fields("tlamt").Value * -1
                    Else
                        Tamt_Br2 = VAR_Rs.Fields("tlamt").Value
                    End If

                End If

                Throw_Array(Throwrow) = VAR_Rs.Fields("refno").Value
                Throwrow = Throwrow + 1
                If AppGlobals.Comp_CompanyDateType = dts_financial Then
                    Throw_Array(Throwrow) = GetFinancialDate(VAR_Rs.Fields("dated").Value)
                Else
                    Throw_Array(Throwrow) = Format(VAR_Rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                Throwrow = Throwrow + 1
                If (VAR_Rs.Fields("vchcode").Value < 0) Then
                    Throw_Array(Throwrow) = Trim(VAR_Rs.Fields("refno").Value)
                    Throwrow = Throwrow + 1
                Else
                    Throw_Array(Throwrow) = Trim(VAR_Rs.Fields("vchno").Value)
                    Throwrow = Throwrow + 1
                End If

                Throw_Array(Throwrow) = MasC.Vchtype2ShortName(VAR_Rs.Fields("vchtype").Value)
                Throwrow = Throwrow + 1
                Throw_Array(Throwrow) = VAR_Rs.Fields("pname").Value
                Throwrow = Throwrow + 1
                If (ReportFilters.Item(6)) = "All" Then
                    Throw_Array(Throwrow) = VAR_Rs.Fields("munit").Value
                    Throwrow = Throwrow + 1
                    ' The ordered column stays blank. The adjusted column shows the adjustment as
                    ' a positive figure, and its footer grows by the same positive value.
                    Throw_Array(Throwrow) = ""
                    Throwrow = Throwrow + 1
                    ' mqty1 is already the negated sum, and both branches show and total its
                    ' absolute value whichever sign it has.
                    If VAR_Rs.Fields("mqty1").Value < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("mqty1").Value * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("mqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    ' The ordered main total seeds the main-unit balance; a NULL, where no order
                    ' rows matched, counts as 0.
                    If IsDBNull(VAR_Rs.Fields("tlmqty1").Value) Then
                        tlqty1 = 0
                    Else
                        tlqty1 = VAR_Rs.Fields("tlmqty1").Value
                    End If

                    ' The negated value is written into the current recordset row and read back
                    ' just below, which turns mqty1 back into the adjustment's own sum.
                    VAR_Rs.Fields("mqty1").Value = VAR_Rs.Fields("mqty1").Value * (-1)

                    ' The first adjustment row seeds Tqty1 with the ordered total plus that sum,
                    ' and later rows add onto the carried balance. For example, with tlmqty1 10
                    ' and rows whose mqty1 is 3 and then 2, the field becomes -3 and then -2, and
                    ' Tqty1 goes to 7 and then 5.
                    If TQty_P1 = 0 Then
                        Tqty1 = tlqty1 + VAR_Rs.Fields("mqty1").Value
                        TQty_P1 = 1
                    Else
                        tmpgqty1 = Tqty1 + VAR_Rs.Fields("mqty1").Value
                        Tqty1 = tmpgqty1
                    End If

                    ' Pending is shown as a positive figure whatever the sign of Tqty1.
                    If Tqty1 < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(Tqty1 * -1, 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(Tqty1, 2)
                        Throwrow = Throwrow + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        ' The price is the ordered amount over the ordered main total read
                        ' straight from the field; 500 over 10 gives 50.00.
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / VAR_Rs.Fields("tlmqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    ' The alternate unit repeats the main-unit steps with aqty1, tlaqty1 and
                    ' Tqty2, using TQty_E1 as its seed flag.
                    Throw_Array(Throwrow) = VAR_Rs.Fields("aunit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""
                    Throwrow = Throwrow + 1
                    If VAR_Rs.Fields("aqty1").Value < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("aqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("aqty1").Value * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("aqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    If IsDBNull(VAR_Rs.Fields("tlaqty1").Value) Then
                        Tlqty2 = 0
                    Else
                        Tlqty2 = VAR_Rs.Fields("tlaqty1").Value
                    End If

                    VAR_Rs.Fields("aqty1").Value = VAR_Rs.Fields("aqty1").Value * (-1)

                    If TQty_E1 = 0 Then
                        Tqty2 = Tlqty2 + VAR_Rs.Fields("aqty1").Value
                        TQty_E1 = 1
                    Else
                        tmpgqty2 = Tqty2 + VAR_Rs.Fields("aqty1").Value
                        Tqty2 = tmpgqty2
                    End If

                    If Tqty2 < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(Tqty2 * -1, 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(Tqty2, 2)
                        Throwrow = Throwrow + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / VAR_Rs.Fields("tlaqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If


                    ' The sub unit repeats the same steps with sqty1, tlsqty1 and Tqty3, using
                    ' TQty_P2 as its seed flag.
                    Throw_Array(Throwrow) = VAR_Rs.Fields("sunit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""
                    Throwrow = Throwrow + 1
                    If VAR_Rs.Fields("sqty1").Value < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("sqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("sqty1").Value * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("sqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If


                    If IsDBNull(VAR_Rs.Fields("tlsqty1").Value) Then
                        Tlqty3 = 0
                    Else
                        Tlqty3 = VAR_Rs.Fields("tlsqty1").Value
                    End If

                    VAR_Rs.Fields("sqty1").Value = VAR_Rs.Fields("sqty1").Value * (-1)

                    If TQty_P2 = 0 Then
                        Tqty3 = Tlqty3 + VAR_Rs.Fields("sqty1").Value
                        TQty_P2 = 1
                    Else
                        tmpgqty3 = Tqty3 + VAR_Rs.Fields("sqty1").Value
                        Tqty3 = tmpgqty3
                    End If

                    If Tqty3 < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tqty3 * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tqty3), 2)
                        Throwrow = Throwrow + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / VAR_Rs.Fields("tlsqty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                    ' In "All" mode the amount is valued on the main unit only: the ordered amount
                    ' over tlmqty1, times the signed main pending Tqty1. For example, 500 / 10 * 7
                    ' gives 350.00.
                    Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / (VAR_Rs.Fields("tlmqty1").Value)) * Tqty1, 2)  'Amount
                    ' Tamt_Br2 is made negative only after the amount cell is written, and it is
                    ' recomputed from tlamt on the next adjustment row. The sign change therefore
                    ' reaches only the footer sum below; in the example, the footer gains -350.
                    If Tamt_Br2 > 0 Then
                        Tamt_Br2 = Tamt_Br2 * -1
                    Else
                        Tamt_Br2 = Tamt_Br2
                    End If
                    If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                    Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl((Tamt_Br2 / VAR_Rs.Fields("tlmqty1").Value) * Tqty1), 2)
                    Throwrow = Throwrow + 1
                    End If

                Else
                    ' On a single-unit adjustment line, the steps are the same as for the main
                    ' unit above, using qty1, tlqty1 and Tqty.
                    Throw_Array(Throwrow) = VAR_Rs.Fields("unit").Value
                    Throwrow = Throwrow + 1
                    Throw_Array(Throwrow) = ""
                    Throwrow = Throwrow + 1
                    If VAR_Rs.Fields("qty1").Value < 0 Then
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("qty1").Value * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency(VAR_Rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl(VAR_Rs.Fields("qty1").Value), 2)
                        Throwrow = Throwrow + 1
                    End If

                    If IsDBNull(VAR_Rs.Fields("tlqty1").Value) Then
                        Tlqty = 0
                    Else
                        Tlqty = VAR_Rs.Fields("tlqty1").Value
                    End If
                    ' Here the negated quantity goes into a local variable instead of back into
                    ' the recordset field; the effect on Tqty is the same.
                    Dim tmpqty As Double
                    tmpqty = 0
                    tmpqty = VAR_Rs.Fields("qty1").Value * (-1)

                    ' Seeding and carrying work as in the main-unit branch; for example, tlqty1 8
                    ' and qty1 5 give a Tqty of 3.
                    If TQty_P = 0 Then
                        Tqty = Tlqty + tmpqty
                        TQty_P = 1
                    Else
                        tmpgqty = Tqty + tmpqty
                        Tqty = tmpgqty
                    End If

                    If Tqty < 0 Then
                        ' Only the shown pending is made positive. Tqty keeps its sign for the
                        ' next adjustment row and the amount.
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tqty * -1), 2)
                        Throwrow = Throwrow + 1
                    Else
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tqty), 2)
                        Throwrow = Throwrow + 1
                    End If

                    If ReportFilters.Item(7) = "Y" Then
                        ' Price is the ordered amount per ordered unit, and the amount is that
                        ' rate times the signed pending Tqty; for example, 400 / 8 * 3 gives
                        ' 150.00.
                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / VAR_Rs.Fields("tlqty1").Value), 2)
                        Throwrow = Throwrow + 1

                        Throw_Array(Throwrow) = ReplaceNumericWithCurrency((Tamt_Br2 / VAR_Rs.Fields("tlqty1").Value) * Tqty, 2)  'Amount
                        ' Only the footer addition below uses the negative Tamt_Br2, which is read
                        ' afresh from tlamt on the next adjustment row.
                        If Tamt_Br2 > 0 Then
                            Tamt_Br2 = Tamt_Br2 * -1
                        Else
                            Tamt_Br2 = Tamt_Br2
                        End If
                        If Len(Trim(Throw_Total_Footer(Throwrow))) = 0 Then Throw_Total_Footer(Throwrow) = 0
                        Throw_Total_Footer(Throwrow) = ReplaceNumericWithCurrency(Throw_Total_Footer(Throwrow) + CDbl((Tamt_Br2 / VAR_Rs.Fields("tlqty1").Value) * Tqty), 2)
                        Throwrow = Throwrow + 1
                    End If
                End If

                Throwitems = New ListViewItem(Throw_Array)
                Throwitems.Tag = VAR_Rs.Fields("vchcode").Value & ";" & VAR_Rs.Fields("series").Value & ";" & VAR_Rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(Throwitems)
            End If

            ' Moves to the next row, and the Do While test ends the loop at EOF.
            VAR_Rs.MoveNext()
        Loop
' This point is reached after the loop, after an abort, or directly from the refresh skip at the
' top. The list display settings are applied in every case.
Jump1:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' tmpentercnt and reportAbort are set to True on every path out of the method, the refresh
        ' skip included.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden and pending window messages are processed so the finished list paints
        ' before control returns.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
