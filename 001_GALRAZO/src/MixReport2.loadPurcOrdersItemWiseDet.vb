' Builds a pending-quantity report for one reference in a ListView. It picks a voucher-type code
' and heading from the record type in ReportFilters, lays out columns for one unit or for all
' three units (main, alternate, sub), runs one UNION ALL query through CA1.RunSqlQueryReturn, and
' turns each returned row into a list item. Method 1 rows carry the ordered quantity. Method 2
' rows carry the adjusted quantity and a pending balance that carries from row to row. Column
' totals go into the caller's Throw_Total_Footer array at the index of the list column they belong
' to, and both branches leave AppGlobals.reportAbort and AppGlobals.tmpentercnt set to True on
' exit.
Imports ADODB
Imports System.Data.SQLite
Imports System.Drawing.Color
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 the date basis ("Due" selects the due date), 6 the unit mode
    ''' ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 the
    ''' reference code, 9 the record type, 10 the MC name and 11 the bin name. ReportReload is ByRef
    ''' so the flag set below reaches the caller.
    ''' </summary>
    Sub loadPurcOrdersItemWiseDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is checked and a report is already loaded, no query runs. The flags
        ' are set, the progress bar is hidden, and control falls through to the shared tail at the
        ' end. The rows already in MastList stay as they are, because nothing clears them on this
        ' path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting the flag here means the next call made with RefreshReport checked takes the
            ' early branch above instead of rebuilding.
            ReportReload = True

            ' Both items and columns are cleared because the column set depends on the unit mode
            ' and the price flag. Columns left from an earlier layout would not match the cell
            ' arrays built below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Dim sno As Long
            Dim PartyCode As Long

            ' Filter 9, the record type, picks two things: the voucher-type value used in every
            ' vchtype filter of the query, and the master kind passed when the party name is
            ' turned into a code. For any value other than 10, 18 or 21, sno and PartyCode keep
            ' their default of 0 and the heading text is not changed.
            If ReportFilters.Item(9) = 10 Then
                LableHading.Text = "Pending Indent Details"
                sno = 31
                PartyCode = GST1.MasterName2Code(ReportFilters.Item(0), 11)
            ElseIf ReportFilters.Item(9) = 18 Or ReportFilters.Item(9) = 21 Then
                LableHading.Text = "Pending Purchase Orders - Item Wise Details"
                sno = 13
                PartyCode = GST1.MasterName2Code(ReportFilters.Item(0), 2)
            End If

            ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The six common columns take indexes 0 to 5 in every layout. Each row fill below
            ' writes those six cells first and in this order, so the column order here and the
            ' CFeedColumn order must change together.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' In "All" mode each unit gets a unit, ordered, adjusted and pending column, with a
            ' price after each when filter 7 is "Y", plus one amount column at the end. That gives
            ' 18 columns without prices and 22 with them. Any other mode gives 10 or 12 columns.
            ' The footer totals use the same indexes: index 7 is the ordered quantity in
            ' single-unit mode, and index 21 is the amount in All mode with prices.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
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
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The period text follows the company date type. With DateType_AD the filter dates go
            ' through AD2BS; otherwise they are parsed with CDate and printed as dd-MM-yyyy. The
            ' loop applies the same rule to each row's date and due date.
            If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                Lbl_Header2.Text = "From : " & AD2BS(ReportFilters.Item(3)) & " To : " & AD2BS(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' The header labels show the filter names as entered, while the query compares codes
            ' obtained from GST1.MasterName2Code for the same names.
            Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)


            Dim Mastrec As ADODB.Recordset
            Dim Mastqrystr As String

            ' CFeedColumn holds the cell texts of one row at indexes 0 to 40. The widest layout
            ' writes indexes 0 to 21, and the whole array is passed to the ListViewItem
            ' constructor.
            Dim CFeedColumn(40) As String

            Dim TempAdded As ListViewItem
            Dim ColumnCount As Integer

            Dim selItem As Long = -1
            Dim TPUqty, TUqty, TmpUqty As Double
            ' The first half of the UNION ALL returns the method 1 rows that match every filter.
            ' For each row, correlated subqueries against tran1 and master1 fetch the series code,
            ' the item name and the party name.
            Mastqrystr = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Mastqrystr &= "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' In this half each quantity and the amount are summed only over method 1 rows of
                ' the same voucher, item, MC, bin and reference code. The constant 0 columns fill
                ' the positions of the totals that only the second half computes. This keeps both
                ' halves at the same number and order of columns, which UNION ALL needs.
                Mastqrystr &= " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is read in two steps. The item's own master1 row (mastertype 6)
                ' gives a unit code in v1, v4 or v8 for the main, alternate or sub unit. That code
                ' is then looked up in master1 again for its name.
                Mastqrystr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                Mastqrystr &= " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as aqty1,0 as tlaqty1,0 as paqty1,"
                Mastqrystr &= "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Mastqrystr &= " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as sqty1,0 as tlsqty1,0 as psqty1,"
                Mastqrystr &= "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In single-unit modes the chosen quantity is aliased qty1 and its unit name unit.
                ' The row fill can then read the same field names whichever unit was picked.
                Mastqrystr &= " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as qty1,0 as tlqty1,0 as pqty1,"
                Mastqrystr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Mastqrystr &= " (select  sum(AltQty)from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as qty1,0 as tlqty1,0 as pqty1,"
                Mastqrystr &= "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                Mastqrystr &= " (select  sum(SubQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as qty1,0 as tlqty1,0 as pqty1,"
                Mastqrystr &= "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            Mastqrystr &= " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1 and ip.VchCode = VchItemRef.VchCode) as amt,0 as tlamt"


            ' Filter 5 decides whether the period applies to the due date or to the voucher date.
            ' Both bounds are inclusive and are formatted by Format_Date_MDY.
            If ReportFilters.Item(5) = "Due" Then
                Mastqrystr &= "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(" & sno & ")  and duedate>=" & Format_Date_MDY(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & Format_Date_MDY(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Mastqrystr &= "  from vchitemref where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(" & sno & ")  and dated>=" & Format_Date_MDY(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Format_Date_MDY(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If

            ' Item, MC, bin, party, reference number, reference code and record type all narrow
            ' the method 1 rows. The reference number is the only text value, and its single
            ' quotes are doubled so the value stays inside the SQL literal.
            Mastqrystr = Mastqrystr & " and itemcode = " & GST1.MasterName2Code(ReportFilters.Item(2), 6) & " and mccode = " & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & " "

            Mastqrystr = Mastqrystr & " and partycode = " & PartyCode & ""

            Mastqrystr = Mastqrystr & " and refno = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode =" & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""

            ' The group by lists every selected key column. Voucher lines that share all of these
            ' keys collapse into one output row, and the correlated subqueries supply that row's
            ' sums.
            Mastqrystr = Mastqrystr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype "

            Mastqrystr = Mastqrystr & " union all "


            ' The second half returns method 2 rows for the same record type, period and reference
            ' code. Unlike the first half, it is not narrowed by item, party, MC, bin or reference
            ' number.
            Mastqrystr = Mastqrystr & " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Mastqrystr &= "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' Here mqty1 is the negated sum of method 2 quantities in the same voucher.
                ' tlmqty1 is the method 1 total of the reference across all vouchers for the
                ' chosen item, MC and bin. pmqty1 sums every row of the reference whatever its
                ' method. The alternate and sub blocks follow the same pattern with AltQty and
                ' SubQty.
                Mastqrystr = Mastqrystr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as mqty1,"
                Mastqrystr = Mastqrystr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlmqty1,"
                Mastqrystr = Mastqrystr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as pmqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                Mastqrystr = Mastqrystr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as aqty1,"
                Mastqrystr = Mastqrystr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlaqty1,"
                Mastqrystr = Mastqrystr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as paqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Mastqrystr = Mastqrystr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as sqty1,"
                Mastqrystr = Mastqrystr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlsqty1,"
                Mastqrystr = Mastqrystr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as psqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                Mastqrystr = Mastqrystr & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as qty1,"
                Mastqrystr = Mastqrystr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                Mastqrystr = Mastqrystr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                Mastqrystr = Mastqrystr & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as qty1,"
                Mastqrystr = Mastqrystr & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                Mastqrystr = Mastqrystr & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                Mastqrystr = Mastqrystr & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2 and ip.VchCode = VchItemRef.VchCode) as qty1,"
                Mastqrystr = Mastqrystr & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlqty1,"
                Mastqrystr = Mastqrystr & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & ") as pqty1,"
                Mastqrystr = Mastqrystr & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' The amount sums in this half are not tied to a voucher. amt is the negated total of
            ' every method 2 amount of the reference. tlamt is the method 1 amount total, which
            ' the loop divides by tlqty1 or tlmqty1 to get a price.
            Mastqrystr = Mastqrystr & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters.Item(9) & "  and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=2) as amt,"
            Mastqrystr = Mastqrystr & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & sno & ")  and ip.rectype = " & ReportFilters.Item(9) & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & GST1.MasterName2Code(ReportFilters.Item(10), 11) & " and ip.bincode=" & GST1.MasterName2Code(ReportFilters.Item(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & "  and ip.method=1) as tlamt"


            If ReportFilters.Item(5) = "Due" Then
                ' The same date basis and inclusive bounds as in the first half are applied to the
                ' method 2 rows, together with the same record type.
                Mastqrystr &= "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & "  and duedate>=" & Format_Date_MDY(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & Format_Date_MDY(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                Mastqrystr &= "  from vchitemref where method=2 and rectype = " & ReportFilters.Item(9) & " and dated>=" & Format_Date_MDY(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & Format_Date_MDY(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            Mastqrystr = Mastqrystr & " and refcode =" & ReportFilters.Item(8) & ""

            ' Rows are ordered by date, then reference number, then method. A method 1 row
            ' therefore comes before the method 2 rows that share its date and reference number,
            ' and the pending balances in the loop are computed in exactly this row order.
            Mastqrystr = Mastqrystr & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' These running values exist for one call only. For each unit, a flag variable (TUqty,
            ' TMqty, TAqty, TSqty) stays 0 until the first method 2 row sets the balance, and is 1
            ' afterwards. The matching TP variable (TPUqty, TPMqty, TPqty, TPSqty) holds the
            ' balance carried to the next method 2 row.
            TPUqty = 0 : TUqty = 0 : TmpUqty = 0
            Dim QryTPqty As Double = 0
            Dim QryTmpSqty As Double = 0
            Dim QrySqty As Double = 0
            Dim TPMqty As Double = 0, TMqty As Double = 0, TmpMqty As Double = 0
            Dim QryTMqty As Double = 0
            Dim TPqty As Double = 0, TAqty As Double = 0, TmpAqty As Double = 0
            Dim QryTAqty As Double = 0
            Dim TPSqty As Double = 0, TSqty As Double = 0, TmpSqty As Double = 0
            Dim QryTSqty As Double = 0

            Mastrec = New ADODB.Recordset
            Mastrec = CA1.RunSqlQueryReturn(Mastqrystr, 1)
            ' This local counter is separate from AppGlobals.tmpentercnt. It starts at 1, so the
            ' first row already advances the bar.
            Dim tmpentercnt As Long
            tmpentercnt = 1

            While Mastrec.EOF = False


                ' AppGlobals.reportAbort is set True again at the end of this method, so it has to be
                ' cleared before the next load. Otherwise this check ends the loop on the
                ' first row and the list shows only its headers.
                If AppGlobals.reportAbort = True Then Exit While
                ' The bar shows the share of rows reached so far: with a RecordCount of 4 it reads
                ' 25, 50, 75 and 100.
                PrgressBar.Value = (tmpentercnt / (Mastrec.RecordCount) * 100)
                tmpentercnt = tmpentercnt + 1

                ' Every cell the widest layout can write is cleared before each row. A cell a row
                ' leaves blank therefore never keeps text from the row before.
                CFeedColumn(0) = ""
                CFeedColumn(1) = ""
                CFeedColumn(2) = ""
                CFeedColumn(3) = ""
                CFeedColumn(4) = ""
                CFeedColumn(5) = ""
                CFeedColumn(6) = ""
                CFeedColumn(7) = ""
                CFeedColumn(8) = ""
                CFeedColumn(9) = ""
                CFeedColumn(10) = ""
                CFeedColumn(11) = ""
                CFeedColumn(12) = ""
                CFeedColumn(13) = ""
                CFeedColumn(14) = ""
                CFeedColumn(15) = ""
                CFeedColumn(16) = ""
                CFeedColumn(17) = ""
                CFeedColumn(18) = ""
                CFeedColumn(19) = ""
                CFeedColumn(20) = ""
                CFeedColumn(21) = ""
                CFeedColumn(22) = ""
                CFeedColumn(23) = ""
                CFeedColumn(24) = ""
                CFeedColumn(25) = ""
                CFeedColumn(26) = ""
                CFeedColumn(27) = ""
                CFeedColumn(28) = ""
                CFeedColumn(29) = ""
                CFeedColumn(30) = ""
                CFeedColumn(31) = ""
                CFeedColumn(32) = ""
                CFeedColumn(33) = ""
                CFeedColumn(34) = ""
                CFeedColumn(35) = ""
                CFeedColumn(36) = ""
                CFeedColumn(37) = ""

                ColumnCount = 0

                ' Method 1 rows are the ordered lines. They fill the ordered quantity and leave
                ' the adjusted and pending cells empty, so their quantities add only to the
                ' ordered-quantity totals.
                If Mastrec.Fields("method").Value = 1 Then
                    ' QrySqty becomes the absolute value of amt, or 0 when the sum is NULL. It is
                    ' both the row's amount and the numerator of each price below.
                    If IsDBNull(Mastrec.Fields("amt").Value) Then QrySqty = 0 Else If Mastrec.Fields("amt").Value < 0 Then QrySqty = Mastrec.Fields("amt").Value * -1 Else QrySqty = Mastrec.Fields("amt").Value

                    CFeedColumn(ColumnCount) = Mastrec.Fields("refno").Value
                    ColumnCount += 1

                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        CFeedColumn(ColumnCount) = AD2BS(Mastrec.Fields("dated").Value)
                    Else
                        CFeedColumn(ColumnCount) = Format(Mastrec.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColumnCount += 1
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        CFeedColumn(ColumnCount) = AD2BS(Mastrec.Fields("duedate").Value)
                    Else
                        CFeedColumn(ColumnCount) = Format(Mastrec.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    ColumnCount += 1
                    CFeedColumn(ColumnCount) = Trim(Mastrec.Fields("vchno").Value)
                    ColumnCount += 1
                    CFeedColumn(ColumnCount) = GST1.Vchtype2ShortName(Mastrec.Fields("vchtype").Value)
                    ColumnCount += 1
                    CFeedColumn(ColumnCount) = Mastrec.Fields("pname").Value
                    ColumnCount += 1

                    If ReportFilters.Item(6) = "All" Then
                        CFeedColumn(ColumnCount) = Mastrec.Fields("munit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("mqty1").Value, 2)
                        ' The footer entry at the same index collects the column total. A blank
                        ' entry starts at 0, and the sum is written back as a 2-decimal string, so
                        ' Throw_Total_Footer holds text both before and after each addition.
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("mqty1").Value), 2)
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the row amount divided by that unit's ordered quantity:
                            ' an amount of 5000 over 100 main units shows 50.00.
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty / Mastrec.Fields("mqty1").Value, 2)
                            ColumnCount += 1
                        End If
                        ' The alternate and sub blocks repeat this pattern at the next indexes. A
                        ' price cell appears only when filter 7 is "Y", so the index of every
                        ' later cell depends on that flag.
                        CFeedColumn(ColumnCount) = Mastrec.Fields("aunit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("aqty1").Value), 2)
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty / Mastrec.Fields("aqty1").Value, 2)
                            ColumnCount += 1
                        End If
                        CFeedColumn(ColumnCount) = Mastrec.Fields("sunit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("sqty1").Value), 2)
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty / Mastrec.Fields("sqty1").Value, 2)
                            ColumnCount += 1
                            ' Among the price-related cells only the amount is totalled; the
                            ' prices never reach the footer.
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(Throw_Total_Footer(ColumnCount) + QrySqty, 2)
                            ColumnCount += 1
                        End If
                    Else
                        ' In single-unit mode the same layout uses qty1: unit at index 6, ordered
                        ' quantity at 7, empty cells at 8 and 9, then price and amount at 10 and
                        ' 11 when prices are on.
                        CFeedColumn(ColumnCount) = Mastrec.Fields("unit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                        Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("qty1").Value), 2)
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty / Mastrec.Fields("qty1").Value, 2)
                            ColumnCount += 1
                            CFeedColumn(ColumnCount) = Format_Number(QrySqty, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(Throw_Total_Footer(ColumnCount) + QrySqty, 2)
                            ColumnCount += 1
                        End If
                    End If

                    TempAdded = New ListViewItem(CFeedColumn)
                    ' The tag holds the voucher code, series and voucher type as
                    ' semicolon-separated text with a trailing semicolon, for any code that reads
                    ' the selected item.
                    TempAdded.Tag = Mastrec.Fields("vchcode").Value & ";" & Mastrec.Fields("series").Value & ";" & Mastrec.Fields("vchtype").Value & ";"
                    MastList.Items.Add(TempAdded)
                Else '* method
                    ' Method 2 rows are adjustments. QryTmpSqty takes the absolute value of tlamt,
                    ' the method 1 amount total of the reference, or 0 when it is NULL. Prices on
                    ' these rows therefore come from the ordered value, not from the row's own
                    ' amount.
                    If IsDBNull(Mastrec.Fields("tlamt").Value) Then QryTmpSqty = 0 Else If Mastrec.Fields("tlamt").Value < 0 Then QryTmpSqty = Mastrec.Fields("tlamt").Value * -1 Else QryTmpSqty = Mastrec.Fields("tlamt").Value

                    CFeedColumn(ColumnCount) = Mastrec.Fields("refno").Value
                    ColumnCount += 1
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        CFeedColumn(ColumnCount) = AD2BS(Mastrec.Fields("dated").Value)
                    Else
                        CFeedColumn(ColumnCount) = Format(Mastrec.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColumnCount += 1
                    If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                        CFeedColumn(ColumnCount) = AD2BS(Mastrec.Fields("duedate").Value)
                    Else
                        CFeedColumn(ColumnCount) = Format(Mastrec.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    ColumnCount += 1

                    CFeedColumn(ColumnCount) = Trim(Mastrec.Fields("vchno").Value)
                    ColumnCount += 1
                    CFeedColumn(ColumnCount) = GST1.Vchtype2ShortName(Mastrec.Fields("vchtype").Value)
                    ColumnCount += 1
                    CFeedColumn(ColumnCount) = Mastrec.Fields("pname").Value
                    ColumnCount += 1
                    If ReportFilters.Item(6) = "All" Then
                        CFeedColumn(ColumnCount) = Mastrec.Fields("munit").Value
                        ColumnCount += 1
                        ' The ordered cell is left empty on adjustment rows. The adjusted quantity
                        ' is shown and totalled as a positive number, whatever sign the query
                        ' produced.
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If Mastrec.Fields("mqty1").Value < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("mqty1").Value * -1), 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("mqty1").Value), 2)
                            ColumnCount += 1
                        End If


                        ' The main-unit pending balance works like this. The first method 2 row
                        ' starts from the ordered total tlmqty1 and subtracts its own signed
                        ' mqty1, and each later method 2 row subtracts from the carried balance.
                        ' With tlmqty1 = 100 and mqty1 values of 30 and then 20, the balances are
                        ' 70 and then 50. One balance is shared by all method 2 rows of this load,
                        ' whatever their reference number or voucher.
                        If IsDBNull(Mastrec.Fields("tlmqty1").Value) Then QryTMqty = 0 Else QryTMqty = Mastrec.Fields("tlmqty1").Value
                        If TMqty = 0 Then
                            TPMqty = QryTMqty - Mastrec.Fields("mqty1").Value
                            TMqty = 1
                        Else
                            TmpMqty = TPMqty - Mastrec.Fields("mqty1").Value
                            TPMqty = TmpMqty
                        End If
                        ' Only the size of the balance is shown in the cell. The signed value is
                        ' what carries to the next row and what feeds the amount below.
                        If TPMqty < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(TPMqty * -1, 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(TPMqty, 2)
                            ColumnCount += 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            ' The unit price is the ordered amount over the ordered total, for
                            ' example 5000 / 100 = 50.00.
                            CFeedColumn(ColumnCount) = Format_Number(QryTmpSqty / Mastrec.Fields("tlmqty1").Value, 2)
                            ColumnCount += 1
                        End If

                        CFeedColumn(ColumnCount) = Mastrec.Fields("aunit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If Mastrec.Fields("aqty1").Value < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("aqty1").Value * -1), 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("aqty1").Value), 2)
                            ColumnCount += 1
                        End If

                        ' The alternate unit repeats the main-unit logic with its own flag and
                        ' balance variables, so the three balances move independently of one
                        ' another.
                        If IsDBNull(Mastrec.Fields("tlaqty1").Value) Then QryTAqty = 0 Else QryTAqty = Mastrec.Fields("tlaqty1").Value
                        If TAqty = 0 Then
                            TPqty = QryTAqty - Mastrec.Fields("aqty1").Value
                            TAqty = 1
                        Else
                            TmpAqty = TPqty - Mastrec.Fields("aqty1").Value
                            TPqty = TmpAqty
                        End If
                        If TPqty < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(TPqty * -1, 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(TPqty, 2)
                            ColumnCount += 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QryTmpSqty / Mastrec.Fields("tlaqty1").Value, 2)
                            ColumnCount += 1
                        End If

                        CFeedColumn(ColumnCount) = Mastrec.Fields("sunit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If Mastrec.Fields("sqty1").Value < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("sqty1").Value * -1), 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("sqty1").Value), 2)
                            ColumnCount += 1
                        End If

                        ' The sub unit keeps its own balance in the same way, seeded from tlsqty1
                        ' on the first method 2 row.
                        If IsDBNull(Mastrec.Fields("tlsqty1").Value) Then QryTSqty = 0 Else QryTSqty = Mastrec.Fields("tlsqty1").Value
                        If TSqty = 0 Then
                            TPSqty = QryTSqty - Mastrec.Fields("sqty1").Value
                            TSqty = 1
                        Else
                            TmpSqty = TPSqty - Mastrec.Fields("sqty1").Value
                            TPSqty = TmpSqty
                        End If
                        If TPSqty < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(TPSqty * -1, 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(TPSqty, 2)
                            ColumnCount += 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QryTmpSqty / Mastrec.Fields("tlsqty1").Value, 2)
                            ColumnCount += 1
                        End If

                        'Main
                        If ReportFilters.Item(7) = "Y" Then
                            ' With prices on, All mode has a single amount column. Its value is
                            ' the main-unit price times the signed main pending balance: 5000 /
                            ' 100 * 70 gives 3500.00.
                            CFeedColumn(ColumnCount) = Format_Number((QryTmpSqty / Mastrec.Fields("tlmqty1").Value) * TPMqty, 2)
                            ' QryTmpSqty is made negative after the cell is written. The footer
                            ' therefore receives the row amount with a minus sign (minus 3500 in
                            ' the example), while the cell shows it as positive. QryTmpSqty is set
                            ' again from tlamt at the start of each method 2 row, so the sign
                            ' change does not carry over.
                            If QryTmpSqty > 0 Then
                                QryTmpSqty = QryTmpSqty * -1
                            Else
                                QryTmpSqty = QryTmpSqty
                            End If

                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl((QryTmpSqty / Mastrec.Fields("tlmqty1").Value) * TPMqty), 2)
                            ColumnCount += 1
                        End If
                    Else
                        ' Single-unit adjustment rows use the same cells as in All mode, with one
                        ' unit: unit at 6, empty ordered cell at 7, adjusted at 8, pending at 9,
                        ' then price and amount.
                        CFeedColumn(ColumnCount) = Mastrec.Fields("unit").Value
                        ColumnCount += 1
                        CFeedColumn(ColumnCount) = ""
                        ColumnCount += 1
                        If Mastrec.Fields("qty1").Value < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("qty1").Value * -1), 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(Mastrec.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl(Mastrec.Fields("qty1").Value), 2)
                            ColumnCount += 1
                        End If
                        ' The single-unit pending balance is seeded from tlqty1 on the first
                        ' method 2 row and then carried, exactly as for the main unit above. With
                        ' tlqty1 = 40 and qty1 values of 10 and then 5, the cells show 30 and then
                        ' 25.
                        If IsDBNull(Mastrec.Fields("tlqty1").Value) Then QryTPqty = 0 Else QryTPqty = Mastrec.Fields("tlqty1").Value
                        If TUqty = 0 Then
                            TPUqty = QryTPqty - Mastrec.Fields("qty1").Value
                            TUqty = 1
                        Else
                            TmpUqty = TPUqty - Mastrec.Fields("qty1").Value
                            TPUqty = TmpUqty
                        End If

                        If TPUqty < 0 Then
                            CFeedColumn(ColumnCount) = Format_Number(TPUqty * -1, 2)
                            ColumnCount += 1
                        Else
                            CFeedColumn(ColumnCount) = Format_Number(TPUqty, 2)
                            ColumnCount += 1
                        End If


                        ' Price and amount follow the All-mode rule. The price is tlamt over
                        ' tlqty1, and the amount is that price times the signed pending balance.
                        ' The footer receives the amount negated, so adjustment rows lower the
                        ' amount total.
                        If ReportFilters.Item(7) = "Y" Then
                            CFeedColumn(ColumnCount) = Format_Number(QryTmpSqty / Mastrec.Fields("tlqty1").Value, 2)
                            ColumnCount += 1
                            CFeedColumn(ColumnCount) = Format_Number((QryTmpSqty / Mastrec.Fields("tlqty1").Value) * TPUqty, 2)
                            If QryTmpSqty > 0 Then
                                QryTmpSqty = QryTmpSqty * -1
                            Else
                                QryTmpSqty = QryTmpSqty
                            End If
                            If Len(Trim(Throw_Total_Footer(ColumnCount))) = 0 Then Throw_Total_Footer(ColumnCount) = 0
                            Throw_Total_Footer(ColumnCount) = Format_Number(CDbl(Throw_Total_Footer(ColumnCount)) + CDbl((QryTmpSqty / Mastrec.Fields("tlqty1").Value) * TPUqty), 2)
                            ColumnCount += 1
                        End If

                    End If


                    TempAdded = New ListViewItem(CFeedColumn)
                    ' The same tag layout as for method 1 rows, so code reading the tag handles
                    ' both kinds of row alike.
                    TempAdded.Tag = Mastrec.Fields("vchcode").Value & ";" & Mastrec.Fields("series").Value & ";" & Mastrec.Fields("vchtype").Value & ";"
                    MastList.Items.Add(TempAdded)
                End If

                ' The record pointer moves only at the end of the body, so the abort check at the
                ' top runs before each further row is read.
                Mastrec.MoveNext()
            End While
        End If

        ' This tail runs on both branches. The list is always set to detail view with grid lines
        ' and full-row selection, even when no query ran.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both global flags are set to True and the progress bar is hidden on every exit. DoEvents
        ' lets the form handle pending messages before control returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
