' Builds the detail view of a pending indent report in a ListView by composing one SQL text from a
' positional filter list, running it through QueryExecutor and turning each returned row into a
' list item. loadPendingIndentReportdet does all of the work in a fixed order: it decides whether
' to rebuild or only stop, lays out the columns and header labels, builds and runs the query, then
' walks the rows. The loop must write its cells in the same order that the columns were created.
' Running totals are kept per column index in the caller's Throw_Total_Footer array. The shared
' AppGlobals.reportAbort flag both cancels the loop and is set again on exit. QuoteColumnName
' bracket-quotes the caller-chosen name column before it is placed into the query text.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the MC name, 1 the item name and 2 the bin name,
    ''' each turned into a code through MasterData.MasterName2Code. 3 is the series name, 4 and 5
    ''' are the inclusive from and to dates, and 6 is the master1 column used for party and item
    ''' names. 7 is the unit mode, 8 is "Y" to show prices and amounts, and 9 is the reference code.
    ''' ReportReload and Throw_Total_Footer are ByRef, so the caller keeps the reload flag and the
    ''' accumulated column totals after the call.
    ''' </summary>
    Public Sub loadPendingIndentReportdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a report has already been built, nothing is rebuilt.
        ' The branch only raises the abort and entry flags so that a loop still running stops at
        ' its next row check, then falls through to the common tail at the bottom. VB's And
        ' evaluates both operands, which does no harm here because both are plain reads.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Setting the flag here is what sends the next call with the refresh box ticked into
            ' the stop-only branch above. The caller has to clear it to force a full rebuild.
            ReportReload = True
            LableHading.Text = "Pending Indent Report(In-house) - Details"
            MastList.Items.Clear()
            MastList.Columns.Clear() : MastList.Refresh()
            ' Header and footer labels, together with the footer array, are handed to
            ' BlankReportHeadings before any header text is set or any total is added. Totals
            ' below are added to whatever this leaves in Throw_Total_Footer, so this call must
            ' stay ahead of the loop.
            Call BlankReportHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call BlankReportHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Each column added from here must line up one to one with the cells the row loop
            ' writes into DcItemName, because the ListViewItem built from that array shows element
            ' n under column n. With unit mode All and prices on, the layout is: 0 Date, 1 Vch.
            ' No., 2 VchType, 3 Item Name, 4 Main Unit, 5 Ord. Qty., 6 Price, 7 Alt. Unit, 8 Ord.
            ' Qty., 9 Price, 10 Sub. Unit, 11 Ord. Qty., 12 Price, 13 Adj Main Qty, 14 Price, 15
            ' Adj Alt. Qty, 16 Price, 17 Adj Sub. Qty, 18 Price, 19 Amount.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            ' Any value other than "All" gets the single-unit layout. With prices on it is 4 Unit,
            ' 5 Ord. Qty., 6 Price, 7 Adj Qty, 8 Price, 9 Amount, which makes ten columns. With
            ' prices off it shrinks to seven, ending at 6 Adj Qty.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
            ' The adjustment columns receive quantities that came back negative, printed as
            ' positive numbers. The row loop chooses per row whether a value lands here or in the
            ' ordered columns above, and writes blanks on the other side.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Adj Main Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Alt. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj Sub. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            End If
            ' When prices are on, Amount is always the last column, and the loop writes it as the
            ' final cell of each row that has an item block.
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            Lbl_Header2.Text = "Unit : " & ReportFilters(7) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(0)
            ' The bin header is only filled when bins are enabled. Otherwise Lbl_Header3 keeps
            ' whatever the blanking calls left in it.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(2)
            End If

            ' DetMqty, DetAqty and DetSqty hold the three summed quantities in All mode, and
            ' Detqty holds the single one in the other modes. DetamtP, DetamtA and DetamtS hold
            ' the per-unit price worked out when a quantity is non-negative, and the adjustment
            ' price cells and the negative-amount path print these stored values.
            Dim DetamtP, DetamtA, DetamtS, Detqty, DetMqty, DetAqty, DetSqty As Double
            Dim DcItemName() As String = Nothing
            ' Indices 0 to 40 leave room well beyond the widest layout, which uses 20 cells (0 to
            ' 19).
            ReDim DcItemName(40)
            Dim lvItem As ListViewItem
            Dim VchCnt As Integer
            ' VchId and ItemId start at -1, so the first row prints its voucher and item cells
            ' unless a stored code is itself -1. After each listed row they are reassigned near
            ' the end of the loop.
            Dim ItemId As Long = -1
            Dim VchId As Long = -1
            Dim q As String
            ' Filter 6 names a master1 column. It is bracket-quoted and pasted into the query as
            ' the source of both the party name (pname) and the item name (Iname); for example,
            ' Alias becomes [Alias].
            Dim NameColumn As String = QuoteColumnName(CStr(ReportFilters(6)))
            Dim FBal_dbOpenRecordSet As ADODB.Recordset
            ' The query is a UNION ALL of two SELECTs whose column lists have the same count and
            ' order. A column added to one half must be added to the other at the same position,
            ' or the union fails. Every plain column selected also appears in each half's GROUP
            ' BY, and the correlated subqueries refer only to grouped columns, so new columns need
            ' adding there too.
            q = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters(7) = "All" Then
                ' Each quantity column is a correlated subquery. It sums, for the outer row's item
                ' and reference code, all method 1 rows with vchtype 31 and rectype 37 in the date
                ' range that match the filtered MC, bin and item codes. Outer rows that share item
                ' and reference code therefore show the same total, not their own line quantity.
                q = q & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as mqty1,"
                ' The item's master1 row carries unit codes in v1, v4 and v8. The inner select
                ' fetches the code and the outer one turns it into a name, giving munit here and
                ' aunit and sunit below.
                q = q & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                q = q & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as aqty1,"
                q = q & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                q = q & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as sqty1,"
                ' The last unit expression has no trailing comma, because the amount expression
                ' added after the If block starts with its own comma. Every branch ends the same
                ' way so the join stays valid.
                q = q & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then
                q = q & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                q = q & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                q = q & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' amt sums the amount field over the same correlated set the quantity sums use. The
            ' loop divides it by a quantity to get a price, or prints it directly in the Amount
            ' column.
            q = q & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as amt"
            ' The first half lists method 1 rows of vchtype 31 and rectype 37 for one reference
            ' code, narrowed to the chosen bin, MC and item. Val reads only the leading number of
            ' filter 9: "42" gives 42, "42A" gives 42, and text with no leading digits gives 0.
            q = q & "  from vchitemref where vchtype in(31) and refcode=" & Val(ReportFilters(9)) & " and method=1 and Bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & "  and mccode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and rectype = " & 37 & " "
            ' Both date bounds are inclusive. CDate throws if filter 4 or 5 cannot be read as a
            ' date, and it does so while the text is still being built, before anything reaches
            ' the database.
            q = q & " and dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & " "
            ' The series restriction is added to the first half only, through tran1's series code.
            ' The second half is not narrowed by series.
            If ReportFilters(3) = "--All Series--" Then
                q = q & ""
            Else : q = q & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 12) & ")  "
            End If
            ' Rows of the same voucher line key collapse into one. The subqueries supply the
            ' quantities and amount, so no aggregate over the outer rows is needed.
            q = q & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            q = q & " union all "
            ' The second half has the same column list as the first but lists method 2 rows, so
            ' adjustments against the same reference code appear beside the method 1 lines.
            q = q & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters(7) = "All" Then
                ' The method 2 sums match the first half's except that they drop the vchtype 31
                ' restriction, so method 2 rows of any non-zero vchtype for the same item and
                ' reference code are counted.
                q = q & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as mqty1,"
                q = q & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                q = q & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as aqty1,"
                q = q & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                q = q & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as sqty1,"
                q = q & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then
                q = q & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                q = q & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2  and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                q = q & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ) as qty1,"
                q = q & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' amt in this half still sums method 1 rows of vchtype 31 for the outer row's item and
            ' reference code. A method 2 row therefore carries the same amount as a first-half row
            ' for that item and reference code.
            q = q & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 37 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & MasterData.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 and ip.dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & ") as amt"
            ' The second half's own filter covers method, reference code, item, rectype and dates.
            ' It does not narrow by vchtype, bin, MC or series.
            q = q & "  from vchitemref where method=2 and refcode=" & Val(ReportFilters(9)) & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and rectype = " & 37 & " "
            q = q & " and dated>=" & ConvDateValue(CDate(ReportFilters(4)), 0, False) & " and dated<=" & ConvDateValue(CDate(ReportFilters(5)), 0, False) & " "
            q = q & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode"
            FBal_dbOpenRecordSet = New ADODB.Recordset
            ' The loop below reads fields by alias (mqty1, aqty1, sqty1, munit, aunit, sunit or
            ' qty1 and unit, plus amt, Iname, vchcode, refcode, itemcode, partycode, series,
            ' dated, vchno and vchtype). These names are a contract between the query text and the
            ' loop.
            FBal_dbOpenRecordSet = QueryExecutor.RunSqlQueryReturn(q, 1)

            Dim fgBal As Integer
            ' fgBal counts the row being processed, starting at 1, so the first row already moves
            ' the bar and the last row reaches 100.
            fgBal = 1
            ' The per-row working values are reset once per call, not once per row, so the first
            ' row starts from zero.
            DetamtP = 0
            DetamtA = 0
            DetamtS = 0
            Detqty = 0
            DetMqty = 0
            DetAqty = 0
            DetSqty = 0
            With FBal_dbOpenRecordSet
                Do While Not .EOF
                    ' The abort flag is checked before each row. If it is already True when the
                    ' loop starts, nothing is listed, and the tail at the bottom sets it True on
                    ' every exit.
                    If AppGlobals.reportAbort = True Then Exit Do
                    ' CInt rounds to the nearest integer, with halves going to the even one. With
                    ' three records the bar shows 33 (1/3 is 33.33), then 67 (66.67), then 100.
                    PrgressBar.Value = CInt(fgBal / .RecordCount * 100)
                    fgBal = fgBal + 1
                    ' Only cells 0 to 15 are blanked here. Every listed path writes its cells in
                    ' order from index 0.
                    DcItemName(0) = "" : DcItemName(1) = "" : DcItemName(2) = "" : DcItemName(3) = "" : DcItemName(4) = "" : DcItemName(5) = "" : DcItemName(6) = "" : DcItemName(7) = "" : DcItemName(8) = "" : DcItemName(9) = "" : DcItemName(10) = "" : DcItemName(11) = "" : DcItemName(12) = "" : DcItemName(13) = "" : DcItemName(14) = "" : DcItemName(15) = ""
                    ' -1 means the row is listed; the checks below set it to 0 to skip the row.
                    Dim Qtychk As Long = -1
                    If ReportFilters(7) = "All" Then
                        If IsDBNull(.Fields("mqty1").Value) = False Then DetMqty = .Fields("mqty1").Value
                        If IsDBNull(.Fields("aqty1").Value) = False Then DetAqty = .Fields("aqty1").Value
                        If IsDBNull(.Fields("sqty1").Value) = False Then DetSqty = .Fields("sqty1").Value
                        ' In All mode a row is skipped when any of the three totals is zero. For
                        ' example, main 10, alt 0 and sub 40 is skipped, while 10, 2 and 40 is
                        ' listed. This also ensures the divisions by these quantities further down
                        ' never divide by zero.
                        If DetMqty = 0 Or DetAqty = 0 Or DetSqty = 0 Then Qtychk = 0
                    Else
                        If IsDBNull(.Fields("qty1").Value) = False Then Detqty = .Fields("qty1").Value
                        If Detqty = 0 Then Qtychk = 0
                    End If
                    ' VchCnt is both the cell index into DcItemName and the slot index into
                    ' Throw_Total_Footer. Each written cell advances it by one, so every branch
                    ' must advance it the same number of times as the columns it stands for.
                    VchCnt = 0
                    If Qtychk <> 0 Then
                        ' Voucher cells (date, number, type) are printed only when the stored
                        ' VchId differs from this row's vchcode. Otherwise the Else branch below
                        ' writes three blanks so that the item cells still start at index 3.
                        If VchId <> .Fields("vchcode").Value Then
                            ' Companies whose date type is SQL_Financial get their date text from
                            ' DatetoString. All others get a fixed day-month-year pattern such as
                            ' 05-03-2024.
                            If AppGlobals.Comp_CompanyDateType = SQL_Financial Then
                                DcItemName(VchCnt) = DatetoString(.Fields("dated").Value)
                            Else
                                DcItemName(VchCnt) = Format(.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            VchCnt = VchCnt + 1
                            DcItemName(VchCnt) = Trim(.Fields("vchno").Value)
                            VchCnt = VchCnt + 1
                            DcItemName(VchCnt) = MasterData.Vchtype2ShortName(.Fields("vchtype").Value)
                            VchCnt = VchCnt + 1
                            ' The item name and quantity cells are written only when ItemId
                            ' differs from this row's itemcode. When they match, the row shows its
                            ' voucher cells followed by the blanks set at the top of the row.
                            If ItemId <> .Fields("itemcode").Value Then
                                DcItemName(VchCnt) = .Fields("Iname").Value
                                VchCnt = VchCnt + 1
                                If ReportFilters(7) = "All" Then
                                    ' In All mode the sign of the main quantity decides the layout
                                    ' for all three units. For example, 10, 2 and 40 fill the
                                    ' ordered columns and blank the adjustment ones, while -10, -2
                                    ' and -40 leave the ordered quantities blank and fill the
                                    ' adjustment columns with 10, 2 and 40.
                                    If DetMqty >= 0 Then
                                        If IsDBNull(DetMqty) = False Then
                                            DcItemName(VchCnt) = .Fields("munit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetMqty, 2)
                                            ' The footer slot holds text. An empty or blank slot
                                            ' is seeded with 0 first, because converting an empty
                                            ' string to a number throws.
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            ' Adding a String to a Double in VB converts the
                                            ' string to a number first. A slot holding 12.5 plus a
                                            ' quantity of 7.5 becomes 20, which is then formatted
                                            ' back to text.
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetMqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                ' The per-unit price is the amount divided by the
                                                ' quantity; for example, 250 over 10 gives 25. It is
                                                ' kept in DetamtP for the adjustment and amount
                                                ' cells, and the zero check above keeps the divisor
                                                ' non-zero.
                                                DetamtP = .Fields("amt").Value / DetMqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetMqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetAqty) = False Then
                                            DcItemName(VchCnt) = .Fields("aunit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetAqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetAqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtA = .Fields("amt").Value / DetAqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetAqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetSqty) = False Then
                                            DcItemName(VchCnt) = .Fields("sunit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetSqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetSqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtS = .Fields("amt").Value / DetSqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetSqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' For a negative main quantity the unit names are still
                                        ' printed, but the ordered quantity and price cells stay
                                        ' blank. The figures appear in the adjustment columns
                                        ' written next.
                                        DcItemName(VchCnt) = .Fields("munit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = .Fields("aunit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = .Fields("sunit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                Else
                                    ' In single-unit mode a non-negative quantity fills Unit, Ord.
                                    ' Qty. and, if prices are on, Price. The divisor is non-zero
                                    ' because zero quantities were skipped above.
                                    If Detqty >= 0 Then
                                        If IsDBNull(Detqty) = False Then
                                            DcItemName(VchCnt) = .Fields("unit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(Detqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + Detqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtP = .Fields("amt").Value / Detqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / Detqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' A negative single-unit quantity keeps the unit name but
                                        ' leaves the ordered quantity and price blank, moving the
                                        ' figure to Adj Qty.
                                        DcItemName(VchCnt) = .Fields("unit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                                ' This block writes the adjustment columns. It takes the absolute
                                ' value of a negative quantity and blanks the cells when the
                                ' quantities were non-negative, so the cell count stays fixed
                                ' either way.
                                If ReportFilters(7) = "All" Then
                                    If DetMqty < 0 Then
                                        If IsDBNull(DetMqty) = False Then
                                            ' Multiplying by -1 shows the adjustment as a positive
                                            ' figure: -4 becomes 4, and 4 is added to that
                                            ' column's footer total.
                                            DcItemName(VchCnt) = FormatDecimal(DetMqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetMqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                ' The adjustment price cell prints the stored
                                                ' per-unit price rather than dividing again.
                                                DcItemName(VchCnt) = FormatDecimal(DetamtP, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetAqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(DetAqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetAqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtA, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetSqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(DetSqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetSqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtS, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        ' When main is non-negative, all six adjustment cells
                                        ' (three with prices off) are written as blanks. This
                                        ' keeps Amount at its fixed last column.
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                Else
                                    ' The single-unit adjustment mirrors the All case with one
                                    ' quantity: -4 is printed as 4 in Adj Qty, followed by the
                                    ' stored price when prices are on.
                                    If Detqty < 0 Then
                                        If IsDBNull(Detqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(Detqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + Detqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtP, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                                ' With prices on, the last cell is the Amount. A negative quantity
                                ' gets the stored price times its absolute value, while a
                                ' non-negative one prints amt as returned by the query.
                                If ReportFilters(8) = "Y" Then
                                    If ReportFilters(7) = "All" Then
                                        If DetMqty < 0 Then
                                            ' A stored price of 25 with a main quantity of -4
                                            ' gives 25 times 4, which is 100. The same figure is
                                            ' added to the Amount footer slot.
                                            DcItemName(VchCnt) = FormatDecimal(DetamtP * (DetMqty * (-1)), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetamtP * (DetMqty * (-1)), 2)
                                            VchCnt = VchCnt + 1
                                        Else
                                            ' For non-negative quantities the amount is the summed
                                            ' amt field itself. CDbl converts the field value
                                            ' before it is added to the total.
                                            DcItemName(VchCnt) = FormatDecimal((.Fields("amt").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + CDbl(.Fields("amt").Value), 2)
                                            VchCnt = VchCnt + 1
                                        End If
                                    Else
                                        If Detqty < 0 Then
                                            DcItemName(VchCnt) = FormatDecimal((DetamtP * (Detqty * (-1))), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetamtP * (Detqty * (-1)), 2)
                                        Else
                                            DcItemName(VchCnt) = FormatDecimal((.Fields("amt").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + CDbl(.Fields("amt").Value), 2)
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' When this row belongs to the voucher already shown, the date, number
                            ' and type cells are left blank so consecutive lines of one voucher
                            ' read as a group.
                            DcItemName(VchCnt) = ""
                            VchCnt = VchCnt + 1
                            DcItemName(VchCnt) = ""
                            VchCnt = VchCnt + 1
                            DcItemName(VchCnt) = ""
                            VchCnt = VchCnt + 1
                            ' This item block repeats the one above for rows with blank voucher
                            ' cells. A change to either copy must be made to both, or the two
                            ' kinds of row will put their cells under different columns.
                            If ItemId <> .Fields("itemcode").Value Then
                                DcItemName(VchCnt) = .Fields("iname").Value
                                VchCnt = VchCnt + 1
                                If ReportFilters(7) = "All" Then
                                    If DetMqty >= 0 Then
                                        If IsDBNull(DetMqty) = False Then
                                            DcItemName(VchCnt) = .Fields("munit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetMqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetMqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtP = .Fields("amt").Value / DetMqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetMqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetAqty) = False Then
                                            DcItemName(VchCnt) = .Fields("aunit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetAqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetAqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtA = .Fields("amt").Value / DetAqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetAqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetSqty) = False Then
                                            DcItemName(VchCnt) = .Fields("sunit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(DetSqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetSqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtS = .Fields("amt").Value / DetSqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / DetSqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        DcItemName(VchCnt) = .Fields("munit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = .Fields("aunit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = .Fields("sunit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                Else
                                    If Detqty >= 0 Then
                                        If IsDBNull(Detqty) = False Then
                                            DcItemName(VchCnt) = .Fields("unit").Value
                                            VchCnt = VchCnt + 1
                                            DcItemName(VchCnt) = FormatDecimal(Detqty, 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + Detqty, 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DetamtP = .Fields("amt").Value / Detqty
                                                DcItemName(VchCnt) = FormatDecimal(.Fields("amt").Value / Detqty, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        DcItemName(VchCnt) = .Fields("unit").Value
                                        VchCnt = VchCnt + 1
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(7) = "All" Then
                                    If DetMqty < 0 Then
                                        If IsDBNull(DetMqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(DetMqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetMqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtP, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetAqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(DetAqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetAqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtA, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                        If IsDBNull(DetSqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(DetSqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetSqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtS, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        Else
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = ""
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                Else
                                    If Detqty < 0 Then
                                        If IsDBNull(Detqty) = False Then
                                            DcItemName(VchCnt) = FormatDecimal(Detqty * (-1), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + Detqty * (-1), 2)
                                            VchCnt = VchCnt + 1
                                            If ReportFilters(8) = "Y" Then
                                                DcItemName(VchCnt) = FormatDecimal(DetamtP, 2)
                                                VchCnt = VchCnt + 1
                                            End If
                                        End If
                                    Else
                                        DcItemName(VchCnt) = ""
                                        VchCnt = VchCnt + 1
                                        If ReportFilters(8) = "Y" Then
                                            DcItemName(VchCnt) = ""
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                                If ReportFilters(8) = "Y" Then
                                    If ReportFilters(7) = "All" Then
                                        If DetMqty < 0 Then
                                            DcItemName(VchCnt) = FormatDecimal(DetamtP * (DetMqty * (-1)), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetamtP * (DetMqty * (-1)), 2)
                                            VchCnt = VchCnt + 1
                                        Else
                                            DcItemName(VchCnt) = FormatDecimal((.Fields("amt").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + CDbl(.Fields("amt").Value), 2)
                                            VchCnt = VchCnt + 1
                                        End If
                                    Else
                                        If Detqty < 0 Then
                                            DcItemName(VchCnt) = FormatDecimal(DetamtP * (Detqty * (-1)), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + DetamtP * (Detqty * (-1)), 2)
                                        Else
                                            DcItemName(VchCnt) = FormatDecimal((.Fields("amt").Value), 2)
                                            If Len(Trim(Throw_Total_Footer(VchCnt))) = 0 Then Throw_Total_Footer(VchCnt) = 0
                                            Throw_Total_Footer(VchCnt) = FormatDecimal(Throw_Total_Footer(VchCnt) + CDbl(.Fields("amt").Value), 2)
                                            VchCnt = VchCnt + 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' The next row's voucher check compares its vchcode against this stored
                        ' refcode, and its item check compares its itemcode against this stored
                        ' partycode.
                        VchId = .Fields("refcode").Value
                        ItemId = .Fields("partycode").Value
                        ' The array becomes the row: element 0 is the item text under Date, and
                        ' each later element is a subitem under the column with the same index.
                        lvItem = New ListViewItem(DcItemName)
                        ' The tag packs three values separated by semicolons with a trailing
                        ' separator; vchcode 1205, series 3 and vchtype 31 give 1205;3;31;.
                        lvItem.Tag = .Fields("vchcode").Value & ";" & .Fields("series").Value & ";" & .Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvItem)
                    End If
                    ' Skipped rows also reach MoveNext, so a zero-quantity row is passed over
                    ' without ending the loop.
                    .MoveNext()
                Loop
            End With
        End If
        ' Both paths end here. The view switches to details with grid lines and full-row
        ' selection, reportAbort is left True, the progress bar is hidden, and pending UI messages
        ' are processed so the list repaints.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for use in SQL text, stripping one existing pair
    ''' first so that an already-quoted name is not double-wrapped.
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal ColumnName As String) As String
        Dim nm As String = Trim(ColumnName)
        ' Leading and trailing spaces are trimmed before the check, so " [Name] " is reduced to
        ' Name. Only one outer pair is removed, and an empty string passes through unchanged.
        If nm.StartsWith("[") AndAlso nm.EndsWith("]") AndAlso nm.Length >= 2 Then nm = nm.Substring(1, nm.Length - 2)
        ' Closing brackets inside the name are doubled so they cannot end the quoted name early:
        ' a]b becomes [a]]b], and an empty input becomes [].
        Return "[" & nm.Replace("]", "]]") & "]"
    End Function

End Class
