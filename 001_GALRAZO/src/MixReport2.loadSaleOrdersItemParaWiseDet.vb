' Builds a pending-order detail report for one reference into a ListView, and a single call either
' cancels a running load or rebuilds the grid from the database. On the build path it picks the
' voucher type and party kind from the record type filter, lays out columns for one unit or for
' all three units, and writes a summary of the filters into the header labels. One UNION ALL query
' returns the original order rows (method 1) together with their adjustment rows (method 2),
' sorted by date and voucher. The loop turns each row into a list item, carries a running pending
' balance from one adjustment row to the next, and adds each numeric cell into the slot of
' Throw_Total_Footer with the same index, so the totals line up with the columns. On every exit
' the flags tmpentercnt and reportAbort are set and the progress bar is hidden.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the date range, 5 the date basis ("Due" filters on due date, anything else on entry date), 6
    ''' the unit mode ("All", "Main", "Alternate" or "Sub"), 7 "Y" to show price and amount, 8
    ''' reference code, 9 record type, 10 MC name, 11 bin name, and 12 to 16 the five parameter
    ''' codes. ReportReload and Throw_Total_Footer are written back to the caller.
    ''' </summary>
    Public Sub loadSaleOrdersItemParaWiseDet(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' RsTmp holds the query result, and the loop below walks it forward once.
        Dim RsTmp As ADODB.Recordset
        ' BlankItem is the cell buffer for the current row and is reused for every row. ic is the
        ' index of the next cell to write.
        Dim BlankItem(0 To 40) As String, VchType As Long, pname As Long
        Dim AllItem As ListViewItem, ic As Integer
        ' PndMqty, PndAqty, PndSqty and PndQty serve only as first-row flags: they are 0 until the
        ' first adjustment row is seen, then 1. TlyPndMqty, TlyPndAqty, TlyPndSqty and TdyPndQty
        ' hold the running pending balance carried from one adjustment row to the next.
        Dim TlySqty As Double, PndSqty As Double
        Dim TlyAqty As Double, PndAqty As Double
        Dim TlyMqty As Double, PndMqty As Double
        ' tlyAmount is the order value used on adjustment rows. tl_Amount below is the value shown
        ' on order rows.
        Dim tlyAmount As Double
        Dim prevPndMqty As Double, prevPndAqty As Double, prevPndSqty As Double
        Dim tl_Amount As Double
        ' These hold the current row's summed adjustment quantity with the query's negation
        ' undone.
        Dim tlyMqtyVal As Double, tlyAqtyVal As Double, tlySqtyVal As Double
        Dim TlyPndMqty As Double, TlyPndAqty As Double, TlyPndSqty As Double
        Dim TlyQty As Double, PndQty As Double, TdyPndQty As Double, prevPndQty As Double
        ' When the refresh box is ticked and a previous load has already set ReportReload, the
        ' call only raises the abort flags and hides the bar instead of rebuilding. DoEvents lets
        ' the form repaint at once.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting ReportReload here means the next call with RefreshReport ticked takes the
            ' abort branch above.
            ReportReload = True
            ' Nothing for a Long is 0. If the record type matches neither group below, both values
            ' stay 0, the query filters on voucher type 0 and party code 0, and the heading keeps
            ' its previous text.
            Dim nvchtype As Long = Nothing
            Dim npartycode As Long = Nothing
            ' Record types 37, 38 and 39 report against indents, using voucher type 31 and looking
            ' up the party with master type 11. Record types 3 and 5 report against sale orders,
            ' using voucher type 12 and master type 2.
            If ReportFilters(9) = 37 Or ReportFilters(9) = 39 Or ReportFilters(9) = 38 Then
                LableHading.Text = "Pending Indent Details"
                nvchtype = 31
                npartycode = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 11, 0)
            ElseIf ReportFilters(9) = 3 Or ReportFilters(9) = 5 Then
                LableHading.Text = "Pending Sale Orders Details"
                nvchtype = 12
                npartycode = AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0)
            End If
            ' Items and columns are cleared together because the column set changes with the unit
            ' mode and the price flag, and old rows would not match the new layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The footer totals array is passed in along with the labels. The loop below adds to
            ' whatever each slot holds and treats a blank slot as 0, so the totals start from zero
            ' only if the slots are blank after this call.
            AppGlobals.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            AppGlobals.ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns (reference, date, voucher number, type, party) are shared by
            ' every layout and take cells 0 to 4.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode the main, alternate and sub units each get unit, ordered, adjusted and
            ' pending columns, plus one price column per unit when prices are on, and one trailing
            ' amount column. With prices on this gives 21 columns (cells 0 to 20); without prices
            ' it gives 17.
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
                ' Any other mode shows one unit block (unit, ordered, adjusted, pending), followed
                ' by price and amount when prices are on, for 9 or 11 columns in all.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The dates arrive as filter values and are converted with CDate. The header follows
            ' the company's configured date style.
            If AppGlobals.Comp_CompanyDateType = AppGlobals.EngDateType Then
                Lbl_Header2.Text = "Date From : " & Date2Str(ReportFilters(3)) & " To : " & Date2Str(ReportFilters(4))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' The parameter codes are turned into names for display only. The query below compares
            ' the raw codes.
            If AppGlobals.InventorySettings.EnableBin Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            '''' Query Processing
            Dim p As Long = -1, q As String, r As String
            ' q is a date-range clause on the ip alias. It is appended to every total subquery so
            ' the sums cover only rows inside the report period, using due date or entry date to
            ' match the outer filter.
            If ReportFilters(5) = "Due" Then
                q = " and ip.duedate>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                q = " and ip.dated>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The outer select wraps the UNION ALL so the combined rows can be sorted by a single
            ' ORDER BY.
            r = " select * from  ( "
            ' series, Iname and pname are correlated on the current row's voucher, item and party
            ' codes.
            r = r & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            r = r & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' These totals are filtered only by the report filters (voucher type, record type,
                ' reference code, method 1 and the date range), not by the outer row, so every
                ' order row receives the same sum. The zero placeholders keep the column list
                ' identical to the second branch's list, which UNION ALL requires.
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master whose code is stored in the item's v1 column. The
                ' alternate and sub units use v4 and v8 in the same way.
                r = r & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                r = r & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                r = r & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as qty1,0 as tlqty1,0 as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as qty1,0 as tlqty1,0 as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as qty1,0 as tlqty1,0 as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the total value of all matching method 1 rows, and the loop divides it by the
            ' ordered quantity to get a price. For example, an amt of 500 over an mqty1 of 100
            ' gives a price of 5.
            r = r & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as amt,0 as tlamt"
            ' The outer rows use the same date basis and range as the subqueries.
            If ReportFilters(5) = "Due" Then
                r = r & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & nvchtype & ") and " & " duedate>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                r = r & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(" & nvchtype & ") and " & " dated>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC and bin names are converted to codes with master types 6, 11 and 130. The
            ' first branch is also limited to the selected party, reference number and parameters.
            r = r & " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            r = r & " and partycode = " & npartycode & ""
            ' Single quotes in the text filters are doubled so each value stays inside its SQL
            ' literal, and appending "" turns a Nothing filter value into an empty string.
            r = r & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & " and para1='" & Replace(ReportFilters(12) & "", "'", "''") & "' and para2='" & Replace(ReportFilters(13) & "", "'", "''") & "' and para3='" & Replace(ReportFilters(14) & "", "'", "''") & "' and para4='" & Replace(ReportFilters(15) & "", "'", "''") & "' and para5='" & Replace(ReportFilters(16) & "", "'", "''") & "' "
            ' Grouping on every key column collapses identical rows into one report line. vchtype
            ' is grouped so the loop can show its short name.
            r = r & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype "
            r = r & " union all "
            ' The second branch returns adjustment rows (method 2) for the same reference code and
            ' record type. It has none of the item, party, bin, MC, reference number or parameter
            ' conditions of the first branch.
            r = r & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            r = r & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Adjustment totals are summed over every voucher type and then negated. tlmqty1
                ' repeats the order total from the first branch, so each adjustment row carries
                ' both figures.
                r = r & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as mqty1,"
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlmqty1,"
                ' pmqty1 sums every method for the reference, with no voucher type filter.
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as pmqty1,"
                r = r & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                r = r & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as aqty1,"
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlaqty1,"
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as paqty1,"
                r = r & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                r = r & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as sqty1,"
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlsqty1,"
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as psqty1,"
                r = r & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                r = r & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as qty1,"
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlqty1,"
                r = r & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                r = r & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as qty1,"
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlqty1,"
                r = r & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                r = r & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as qty1,"
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlqty1,"
                r = r & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & q & ") as pqty1,"
                r = r & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' On adjustment rows, amt is the negated adjustment value and tlamt is the total order
            ' value. The loop uses tlamt to put a value on the pending quantity.
            r = r & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & q & ") as amt,"
            r = r & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & nvchtype & ")  and ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=1 " & q & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                r = r & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and " & " duedate>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                r = r & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & SqlFormatter.DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The combined rows are ordered by date, voucher, item serial and serial. The running
            ' pending balance below is accumulated in exactly this order.
            r = r & " and refcode =" & ReportFilters(8) & ""
            r = r & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype )  as VSS order by dated,vchcode,itemsrno,srno,refcode"
            ' Every running balance and first-row flag is zeroed before the loop. The flags are
            ' tested against 0, so a leftover value would skip the opening balance.
            TdyPndQty = Nothing
            PndQty = Nothing
            prevPndQty = Nothing
            TlyQty = Nothing
            tlyAmount = Nothing
            tl_Amount = Nothing
            TlyPndMqty = Nothing
            PndMqty = Nothing
            prevPndMqty = Nothing
            TlyMqty = Nothing
            TlyPndAqty = Nothing
            PndAqty = Nothing
            prevPndAqty = Nothing
            TlyAqty = Nothing
            TlyPndSqty = Nothing
            PndSqty = Nothing
            prevPndSqty = Nothing
            TlySqty = Nothing
            RsTmp = New ADODB.Recordset
            ' The query is run through the shared executor, and its result replaces the empty
            ' recordset created on the line above.
            RsTmp = AppGlobals.QueryExecutor.RunSqlQueryReturn(r, 1)
            ' The counter starts at 1, so with 4 records the bar shows 25, 50, 75 and then 100.
            AppGlobals.ProgressCounter = 1
            ' An empty result leaves the list with column headers only and does not touch the
            ' footer array.
            While Not RsTmp.EOF
                ' Nothing in this method sets reportAbort back to False, and it is set to True on
                ' every exit. It must therefore be cleared before a call, or the loop leaves on
                ' its first pass.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (AppGlobals.ProgressCounter / RsTmp.RecordCount) * 100
                AppGlobals.ProgressCounter = AppGlobals.ProgressCounter + 1
                ' The cell buffer is shared across rows, so its cells are blanked first. This
                ' keeps values from the previous row out of the cells that this row does not
                ' write.
                BlankItem(0) = ""
                BlankItem(1) = ""
                BlankItem(2) = ""
                BlankItem(3) = ""
                BlankItem(4) = ""
                BlankItem(5) = ""
                BlankItem(6) = ""
                BlankItem(7) = ""
                BlankItem(8) = ""
                BlankItem(9) = ""
                BlankItem(10) = ""
                BlankItem(11) = ""
                BlankItem(12) = ""
                BlankItem(13) = ""
                BlankItem(14) = ""
                BlankItem(15) = ""
                BlankItem(16) = ""
                BlankItem(17) = ""
                BlankItem(18) = ""
                BlankItem(19) = ""
                BlankItem(20) = ""
                BlankItem(21) = ""
                BlankItem(22) = ""
                BlankItem(23) = ""
                BlankItem(24) = ""
                BlankItem(25) = ""
                BlankItem(12) = ""
                BlankItem(27) = ""
                BlankItem(28) = ""
                BlankItem(29) = ""
                BlankItem(30) = ""
                BlankItem(31) = ""
                BlankItem(32) = ""
                BlankItem(33) = ""
                BlankItem(34) = ""
                BlankItem(35) = ""
                BlankItem(36) = ""
                BlankItem(37) = ""
                ' ic restarts at 0 for each row and moves on after every cell. Cell positions and
                ' footer slots therefore follow the same branch choices as the column layout.
                ic = 0
                ' Method 1 rows are the orders themselves: they show ordered quantities and leave
                ' the adjusted and pending cells blank. Every other method is handled as an
                ' adjustment.
                If RsTmp.Fields("method").Value = 1 Then
                    ' A missing amount becomes 0 and a negative amount is made positive, so price
                    ' and amount are shown as magnitudes.
                    If IsDBNull(RsTmp.Fields("amt").Value) Then
                        tl_Amount = Nothing
                    Else
                        If RsTmp.Fields("amt").Value < 0 Then
                            tl_Amount = RsTmp.Fields("amt").Value * (-1)
                        Else
                            tl_Amount = RsTmp.Fields("amt").Value
                        End If
                    End If
                    BlankItem(ic) = RsTmp.Fields("refno").Value : ic = ic + 1
                    If AppGlobals.Comp_CompanyDateType = AppGlobals.EngDateType Then
                        BlankItem(ic) = Date2Str(RsTmp.Fields("dated").Value)
                    Else
                        BlankItem(ic) = Format(RsTmp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ic = ic + 1
                    ' A negative voucher code makes the reference number stand in as the voucher
                    ' number.
                    If RsTmp.Fields("vchcode").Value < 0 Then
                        BlankItem(ic) = Trim(RsTmp.Fields("refno").Value) : ic = ic + 1
                    Else
                        BlankItem(ic) = Trim(RsTmp.Fields("vchno").Value) : ic = ic + 1
                    End If
                    ' Vchtype2ShortName turns the numeric voucher type into the text shown in the
                    ' Type column.
                    BlankItem(ic) = AppGlobals.MasterData.Vchtype2ShortName(RsTmp.Fields("vchtype").Value) : ic = ic + 1
                    BlankItem(ic) = RsTmp.Fields("pname").Value : ic = ic + 1
                    If ReportFilters(6) = "All" Then
                        BlankItem(ic) = RsTmp.Fields("munit").Value : ic = ic + 1
                        ' The ordered quantity is written, and the same value is added into the
                        ' footer slot with the same index. The running total is stored as
                        ' formatted text and read back with CDbl on the next row.
                        BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("mqty1").Value, 2)
                        ' A blank footer slot counts as 0. For example, slot 6 holds 100 after one
                        ' order row with an mqty1 of 100, and 200 after a second such row.
                        If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                        Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("mqty1").Value), 2) : ic = ic + 1
                        ' For order rows, the adjusted and pending cells stay blank.
                        BlankItem(ic) = "" : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If ReportFilters(7) = "Y" Then
                            ' The main unit price is the order amount divided by the ordered main
                            ' quantity. The alternate and sub prices below divide the same amount
                            ' by their own quantities.
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount / RsTmp.Fields("mqty1").Value, 2) : ic = ic + 1
                        End If
                        BlankItem(ic) = RsTmp.Fields("aunit").Value : ic = ic + 1
                        BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                        Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("aqty1").Value), 2) : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount / RsTmp.Fields("aqty1").Value, 2) : ic = ic + 1
                        End If
                        BlankItem(ic) = RsTmp.Fields("sunit").Value : ic = ic + 1
                        BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                        Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("sqty1").Value), 2) : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount / RsTmp.Fields("sqty1").Value, 2) : ic = ic + 1
                            ' The amount cell shows the whole order value and adds it to the
                            ' footer amount slot. Adjustment rows later subtract from that slot.
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + tl_Amount, 2) : ic = ic + 1
                        End If
                    Else
                        ' In single-unit modes the query aliases the chosen unit's columns as
                        ' unit, qty1 and tlqty1, so this one block serves Main, Alternate and Sub.
                        BlankItem(ic) = RsTmp.Fields("unit").Value : ic = ic + 1
                        BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                        Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("qty1").Value), 2) : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount / RsTmp.Fields("qty1").Value, 2) : ic = ic + 1
                            BlankItem(ic) = NumberToWords.FormatNum(tl_Amount, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + tl_Amount, 2) : ic = ic + 1
                        End If
                    End If
                    AllItem = New ListViewItem(BlankItem)
                    ' The tag packs the voucher code, series and voucher type, separated by
                    ' semicolons and ending with a trailing semicolon.
                    AllItem.Tag = RsTmp.Fields("vchcode").Value & ";" & RsTmp.Fields("series").Value & ";" & RsTmp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(AllItem)
                Else
                    ' Adjustment rows use tlamt, the order value. It is made positive, or set to 0
                    ' when it is missing.
                    If IsDBNull(RsTmp.Fields("tlamt").Value) Then
                        tlyAmount = Nothing
                    Else
                        If RsTmp.Fields("tlamt").Value < 0 Then
                            tlyAmount = RsTmp.Fields("tlamt").Value * (-1)
                        Else
                            tlyAmount = RsTmp.Fields("tlamt").Value
                        End If
                    End If
                    BlankItem(ic) = RsTmp.Fields("refno").Value : ic = ic + 1
                    If AppGlobals.Comp_CompanyDateType = AppGlobals.EngDateType Then
                        BlankItem(ic) = Date2Str(RsTmp.Fields("dated").Value)
                    Else
                        BlankItem(ic) = Format(RsTmp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ic = ic + 1
                    If RsTmp.Fields("vchcode").Value < 0 Then
                        BlankItem(ic) = Trim(RsTmp.Fields("refno").Value) : ic = ic + 1
                    Else
                        BlankItem(ic) = Trim(RsTmp.Fields("vchno").Value) : ic = ic + 1
                    End If
                    BlankItem(ic) = AppGlobals.MasterData.Vchtype2ShortName(RsTmp.Fields("vchtype").Value) : ic = ic + 1
                    BlankItem(ic) = RsTmp.Fields("pname").Value : ic = ic + 1
                    If ReportFilters(6) = "All" Then
                        BlankItem(ic) = RsTmp.Fields("munit").Value : ic = ic + 1
                        ' The ordered cell stays blank. The adjusted cell shows the magnitude of
                        ' mqty1 and adds that magnitude to its footer slot.
                        BlankItem(ic) = "" : ic = ic + 1
                        If RsTmp.Fields("mqty1").Value < 0 Then
                            BlankItem(ic) = NumberToWords.FormatNum((RsTmp.Fields("mqty1").Value) * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl((RsTmp.Fields("mqty1").Value) * -1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("mqty1").Value), 2) : ic = ic + 1
                        End If
                        ' tlmqty1 is the total ordered main quantity for the reference. A missing
                        ' total is treated as 0.
                        If IsDBNull(RsTmp.Fields("tlmqty1").Value) Then
                            TlyMqty = Nothing
                        Else
                            TlyMqty = RsTmp.Fields("tlmqty1").Value
                        End If
                        tlyMqtyVal = Nothing
                        tlyMqtyVal = RsTmp.Fields("mqty1").Value * (-1)
                        ' The first adjustment row opens the balance as the order total plus the
                        ' adjustment. Each later row adds the adjustment again to the carried
                        ' balance. For example, an order total of 100 and an adjustment of -30
                        ' give 70 on the first row and 40 on the second, because every row carries
                        ' the same reference-wide sums.
                        If PndMqty = Nothing Then
                            TlyPndMqty = TlyMqty + tlyMqtyVal
                            PndMqty = 1
                        Else
                            prevPndMqty = TlyPndMqty + tlyMqtyVal
                            TlyPndMqty = prevPndMqty
                        End If
                        ' The pending cell shows a magnitude. The signed main balance is kept both
                        ' for the next row and for the amount at the end of this row.
                        If TlyPndMqty < 0 Then
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndMqty * (-1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndMqty, 2) : ic = ic + 1
                        End If
                        ' The price is the order value over the total ordered main quantity, which
                        ' is the same rate the order rows show.
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlmqty1").Value, 2) : ic = ic + 1
                        End If
                        BlankItem(ic) = RsTmp.Fields("aunit").Value : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If RsTmp.Fields("aqty1").Value < 0 Then
                            BlankItem(ic) = NumberToWords.FormatNum((RsTmp.Fields("aqty1").Value) * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl((RsTmp.Fields("aqty1").Value) * -1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("aqty1").Value), 2) : ic = ic + 1
                        End If
                        If IsDBNull(RsTmp.Fields("tlaqty1").Value) Then
                            TlyAqty = Nothing
                        Else
                            TlyAqty = RsTmp.Fields("tlaqty1").Value
                        End If
                        tlyAqtyVal = Nothing
                        tlyAqtyVal = RsTmp.Fields("aqty1").Value * (-1)
                        If PndAqty = Nothing Then
                            TlyPndAqty = TlyAqty + tlyAqtyVal
                            PndAqty = 1
                        Else
                            prevPndAqty = TlyPndAqty + tlyAqtyVal
                            TlyPndAqty = prevPndAqty
                        End If
                        ' A negative alternate balance is stored back as its absolute value, so
                        ' the next row continues from the positive figure.
                        If TlyPndAqty < 0 Then
                            TlyPndAqty = TlyPndAqty * (-1)
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndAqty * (-1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndAqty, 2) : ic = ic + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlaqty1").Value, 2) : ic = ic + 1
                        End If
                        BlankItem(ic) = RsTmp.Fields("sunit").Value : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If RsTmp.Fields("sqty1").Value < 0 Then
                            BlankItem(ic) = NumberToWords.FormatNum((RsTmp.Fields("sqty1").Value) * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl((RsTmp.Fields("sqty1").Value) * -1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("sqty1").Value), 2) : ic = ic + 1
                        End If
                        If IsDBNull(RsTmp.Fields("tlsqty1").Value) Then
                            TlySqty = Nothing
                        Else
                            TlySqty = RsTmp.Fields("tlsqty1").Value
                        End If
                        tlySqtyVal = Nothing
                        tlySqtyVal = RsTmp.Fields("sqty1").Value * (-1)
                        If PndSqty = Nothing Then
                            TlyPndSqty = TlySqty + tlySqtyVal
                            PndSqty = 1
                        Else
                            prevPndSqty = TlyPndSqty + tlySqtyVal
                            TlyPndSqty = prevPndSqty
                        End If
                        ' As with the alternate unit, a negative sub balance is stored back as a
                        ' positive value before it is shown.
                        If TlyPndSqty < 0 Then
                            TlyPndSqty = TlyPndSqty * (-1)
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndSqty, 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(TlyPndSqty, 2) : ic = ic + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlsqty1").Value, 2) : ic = ic + 1
                        End If
                        ' The amount is the pending main quantity valued at the order rate. For
                        ' example, a value of 500 over 100 ordered with 70 pending gives 350.
                        BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlmqty1").Value * TlyPndMqty, 2)
                        ' tlyAmount is forced to zero or below before the footer update. The
                        ' pending value of each adjustment row is therefore subtracted from the
                        ' amount that the order rows added; in the example above, 350 is
                        ' subtracted.
                        If tlyAmount > 0 Then
                            tlyAmount = tlyAmount * (-1)
                        Else
                            tlyAmount = tlyAmount
                        End If
                        If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                        Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(tlyAmount / RsTmp.Fields("tlmqty1").Value * TlyPndMqty), 2) : ic = ic + 1
                    Else
                        ' Single-unit adjustment rows follow the same pattern, using qty1, tlqty1
                        ' and TdyPndQty.
                        BlankItem(ic) = RsTmp.Fields("unit").Value : ic = ic + 1
                        BlankItem(ic) = "" : ic = ic + 1
                        If RsTmp.Fields("qty1").Value < 0 Then
                            BlankItem(ic) = NumberToWords.FormatNum((RsTmp.Fields("qty1").Value) * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl((RsTmp.Fields("qty1").Value) * -1), 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(RsTmp.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(RsTmp.Fields("qty1").Value), 2) : ic = ic + 1
                        End If
                        If IsDBNull(RsTmp.Fields("tlqty1").Value) Then
                            TlyQty = Nothing
                        Else
                            TlyQty = RsTmp.Fields("tlqty1").Value
                        End If
                        ' The negation is written into the current recordset field and read back
                        ' on the following lines. From here on, qty1 is the summed adjustment with
                        ' the query's sign undone.
                        RsTmp.Fields("qty1").Value = RsTmp.Fields("qty1").Value * (-1)
                        ' As in All mode, the first adjustment row opens from the order total, and
                        ' each later row adds the same adjustment again to the carried balance.
                        If PndQty = Nothing Then
                            TdyPndQty = TlyQty + RsTmp.Fields("qty1").Value
                            PndQty = 1
                        Else
                            prevPndQty = TdyPndQty + RsTmp.Fields("qty1").Value
                            TdyPndQty = prevPndQty
                        End If
                        ' A negative balance is stored back as positive, so the next row continues
                        ' from its magnitude.
                        If TdyPndQty < 0 Then
                            TdyPndQty = TdyPndQty * (-1)
                            BlankItem(ic) = NumberToWords.FormatNum(TdyPndQty, 2) : ic = ic + 1
                        Else
                            BlankItem(ic) = NumberToWords.FormatNum(TdyPndQty, 2) : ic = ic + 1
                        End If
                        ' With prices on, the price is the order value over the ordered quantity,
                        ' and the amount is the pending quantity at that rate. As in All mode, the
                        ' footer is reduced by that pending value.
                        If ReportFilters(7) = "Y" Then
                            BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlqty1").Value, 2) : ic = ic + 1
                            BlankItem(ic) = NumberToWords.FormatNum(tlyAmount / RsTmp.Fields("tlqty1").Value * TdyPndQty, 2)
                            If tlyAmount > 0 Then
                                tlyAmount = tlyAmount * (-1)
                            Else
                                tlyAmount = tlyAmount
                            End If
                            If Len(Trim(Throw_Total_Footer(ic))) = 0 Then Throw_Total_Footer(ic) = 0
                            Throw_Total_Footer(ic) = NumberToWords.FormatNum(CDbl(Throw_Total_Footer(ic)) + CDbl(tlyAmount / RsTmp.Fields("tlqty1").Value * TdyPndQty), 2) : ic = ic + 1
                        End If
                    End If
                    AllItem = New ListViewItem(BlankItem)
                    AllItem.Tag = RsTmp.Fields("vchcode").Value & ";" & RsTmp.Fields("series").Value & ";" & RsTmp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(AllItem)
                End If
                ' Without this step the loop would keep reading the same row and never reach EOF.
                RsTmp.MoveNext()
            End While
        End If
        ' This runs on both branches, so the list always ends in details view with grid lines and
        ' full-row selection.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        ' Both flags end True on every path, including after a full load, and the bar is hidden.
        ' DoEvents lets pending window messages run before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
