' Builds a pending purchase order adjustment report in a ListView: one row per grouped order line
' that matches the filters, each followed by the adjustment rows that share its refcode. A first
' query over vchitemref for method 1 rows feeds the outer loop. For each of its rows, a second
' query for method 2 rows with the same refcode feeds the inner loop. The order row seeds running
' pending quantities and a rate, and each adjustment row reduces the quantities and revalues the
' amount. Column totals build up in Throw_Total_Footer at the same index as the column they sum.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party, 1 item, 2 MC, 3 bin, 4 vchcode, 5 and 6 from and
    ''' to dates, 7 the master1 column used for the party name, 8 unit mode, 9 the amount flag ("Y")
    ''' and 10 rectype.
    ''' </summary>
    Public Sub loadpurcorderdet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When RefreshReport is ticked and the caller's ReportReload is already True, no query
        ' runs and the list is left as it is. The closing steps at the end of the method still run
        ' after this branch.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting the ByRef flag here is what sends the caller's next refreshed call into the
            ' branch above.
            ReportReload = True
            Dim amt As Double = 0
            Dim rate As Double = 0
            Dim LastRowAmt As Double
            LableHading.Text = "Pending Purchase Order Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The columns added here fix the positions that the row-building code fills by
            ' counting up j. Any column added or removed here must be matched in both loops and in
            ' the footer indexes.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Type", 100, HorizontalAlignment.Center)
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Pen. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If
            ' The Amount column exists only when filter 9 is "Y", and the loops write an amount
            ' cell under that same test. Remarks therefore sits at index 13 or 14 in "All" mode,
            ' and at index 7 or 8 otherwise.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Unit : " & ReportFilters(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                Lbl_Header5.Text = "Date From : " & ToCustomDate(CDate(ReportFilters(5))) & " To : " & ToCustomDate(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            ' Only the header text depends on EnableBin. The bin name from filter 3 is still
            ' turned into a code and matched in the order query.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If
            Dim p(40) As String
            Dim Lvi As System.Windows.Forms.ListViewItem
            Dim j As Integer
            Dim itemcode As Long = -1
            Dim mccode As Long = -1
            Dim filt1 As String = " and ip.dated>=" & Date2Sql(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & Date2Sql(CDate(ReportFilters(6)), 0, False)
            filt1 &= Nothing
            Dim bincode As Long = -1
            Dim rsFill As ADODB.Recordset
            Dim sSql As String
            Dim puresqty, pqqty1, maqty1, paqty1, rowrate, saqty1, prqty1, msqty1, azfd As Double
            ' The party name comes from the master1 column named in filter 7, and the series code
            ' is looked up from tran1 by vchcode.
            sSql = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode," & _
                    "(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname," & _
                    "vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' Filter 8 decides which quantity sums the query returns. "All" gives main, alternate
            ' and sub quantities under separate aliases, and each single mode gives one sum named
            ' tqty1.
            If ReportFilters(8) = "All" Then
                sSql &= "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                sSql &= "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                sSql &= "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                sSql &= "sum(SubQty) as tqty1"
            End If
            sSql &= ",sum(amount) as amt"
            ' Item, party, MC and bin names are turned into codes, and every one of them is added
            ' to the query, so each acts as an exact match. The voucher and rectype also come from
            ' the filters.
            sSql &= "  from vchitemref where rectype=" & ReportFilters(10) & " and method=1 and vchcode=" & ReportFilters(4) & " and dated>=" & Date2Sql(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & Date2Sql(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 6, 0) & " and partycode=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & " and mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & " and bincode=" & MasterData.MasterName2Code(CStr(ReportFilters(3)), 130, 0) & ""
            sSql &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode" & _
                    " order by dated,vchcode,vchno,refcode"
            rsFill = New ADODB.Recordset
            rsFill = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            Dim tmpctr As Integer
            tmpctr = 1
            puresqty = 0.0
            pqqty1 = 0.0
            maqty1 = 0.0
            paqty1 = 0.0
            rowrate = 0.0
            saqty1 = 0.0
            prqty1 = 0.0
            msqty1 = 0.0
            azfd = 0.0
            ' An abort stops the fill at the next order row. Rows already added stay, and rsFill
            ' is still closed after the loop.
            While rsFill.EOF = False
                If AppGlobals.reportAbort Then Exit While
                ' tmpctr starts at 1, so the bar reaches 100 on the last order row. For example,
                ' row 3 of 12 gives 3 / 12 * 100 = 25.
                PrgressBar.Value = (tmpctr / rsFill.RecordCount) * 100
                tmpctr = tmpctr + 1
                p(0) = ""
                p(1) = ""
                p(2) = ""
                p(3) = ""
                p(4) = ""
                p(5) = ""
                p(6) = ""
                p(7) = ""
                p(8) = ""
                p(9) = ""
                p(10) = ""
                p(11) = ""
                p(12) = ""
                p(13) = ""
                p(14) = ""
                p(15) = ""
                ' j is the column cursor. Each cell is written to p(j) and then j advances, so the
                ' footer total for a cell is kept at the same index j.
                j = 0
                ' The running pending quantities and the rate are reset for each order row, so
                ' pending values never carry over from one order to the next.
                puresqty = 0.0
                pqqty1 = 0.0
                maqty1 = 0.0
                paqty1 = 0.0
                rowrate = 0.0
                If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                    p(j) = ToCustomDate(rsFill.Fields("dated").Value)
                Else
                    p(j) = Format(rsFill.Fields("dated").Value, "dd-MM-yyyy")
                End If
                j = j + 1
                p(j) = Trim(rsFill.Fields("refno").Value)
                j = j + 1
                p(j) = rsFill.Fields("pname").Value
                j = j + 1
                p(j) = Trim(rsFill.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rsFill.Fields("vchtype").Value)
                j = j + 1
                ' In "All" mode the order row fills the ordered quantities at 4, 7 and 10 and
                ' leaves the adjustment and pending cells blank. Adjustment rows later fill 5, 6,
                ' 8, 9, 11 and 12.
                If ReportFilters(8) = "All" Then
                    p(j) = FormatDecimal(rsFill.Fields("tmqty1").Value, 2.0)
                    ' A blank footer slot is taken as 0 before adding. The total is kept as text
                    ' rounded to 2 places after each addition, and is parsed back with CDbl on the
                    ' next row.
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFill.Fields("tmqty1").Value), 2.0)
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = FormatDecimal(rsFill.Fields("taqty1").Value, 2.0)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFill.Fields("taqty1").Value), 2.0)
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = FormatDecimal(rsFill.Fields("tsqty1").Value, 2.0)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFill.Fields("tsqty1").Value), 2.0)
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    amt = rsFill.Fields("amt").Value
                    pqqty1 = rsFill.Fields("tmqty1").Value
                    maqty1 = rsFill.Fields("taqty1").Value
                    paqty1 = rsFill.Fields("tsqty1").Value
                    ' The rate is the amount per main ordered quantity. In "All" mode only the
                    ' main quantity drives the amount. A zero order quantity leaves the rate at 0,
                    ' so every pending amount for that order shows 0.
                    If pqqty1 <> 0 Then rowrate = amt / pqqty1
                Else
                    p(j) = FormatDecimal(rsFill.Fields("tqty1").Value, 2.0)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFill.Fields("tqty1").Value), 2.0)
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    p(j) = ""
                    j = j + 1
                    amt = rsFill.Fields("amt").Value
                    puresqty = rsFill.Fields("tqty1").Value
                    If puresqty <> 0 Then rowrate = amt / puresqty
                End If
                ' This seeds the running amount, so the first adjustment row can swap the order's
                ' amount in the footer for its own pending amount.
                LastRowAmt = Math.Abs(amt)
                If ReportFilters(9) = "Y" Then
                    ' The amount cell and its footer total use the size of amt without its sign.
                    If amt < 0 Then
                        p(j) = FormatDecimal(amt * -1, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + (amt * -1), 2.0)
                        j = j + 1
                    Else
                        p(j) = FormatDecimal(amt, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + amt, 2.0)
                        j = j + 1
                    End If
                End If
                p(j) = ""
                j = j + 1
                Lvi = New System.Windows.Forms.ListViewItem(p)
                ' The tag is "vchcode;series;vchtype;" with a trailing semicolon.
                Lvi.Tag = rsFill.Fields("vchcode").Value & ";" & rsFill.Fields("series").Value & ";" & rsFill.Fields("vchtype").Value & ";"
                MastList.Items.Add(Lvi)
                ' The adjustment query negates its sums, so a stored sum of -4 comes back as 4. It
                ' matches only on rectype, method 2, refcode and the date range, with no item,
                ' party, MC or bin condition.
                sSql = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode," & _
                   "(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname," & _
                   "vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters(8) = "All" Then
                    sSql &= "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    sSql &= "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    sSql &= "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    sSql &= "sum(SubQty)*-1 as tqty1"
                End If
                sSql &= "  from vchitemref where rectype=" & ReportFilters(10) & " and method=2 and refcode=" & rsFill.Fields("refcode").Value & " and dated>=" & Date2Sql(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & Date2Sql(CDate(ReportFilters(6)), 0, False)
                sSql &= ""
                sSql &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode" & _
                        " order by dated,vchcode,vchno,refcode"
                ' A new recordset is opened for each order row and closed before moving to the
                ' next order.
                Dim rsFillp As New ADODB.Recordset
                rsFillp = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                While rsFillp.EOF = False
                    p(0) = ""
                    p(1) = ""
                    p(2) = ""
                    p(3) = ""
                    p(4) = ""
                    p(5) = ""
                    p(6) = ""
                    p(7) = ""
                    p(8) = ""
                    p(9) = ""
                    p(10) = ""
                    p(11) = ""
                    p(12) = ""
                    p(13) = ""
                    p(14) = ""
                    p(15) = ""
                    j = 0
                    If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                        p(j) = ToCustomDate(rsFillp.Fields("dated").Value)
                    Else
                        p(j) = Format(rsFillp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    j = j + 1
                    p(j) = Trim(rsFillp.Fields("refno").Value)
                    j = j + 1
                    p(j) = rsFillp.Fields("pname").Value
                    j = j + 1
                    p(j) = Trim(rsFillp.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rsFillp.Fields("vchtype").Value)
                    j = j + 1
                    ' In "All" mode the adjustment row leaves the ordered cells (4, 7 and 10)
                    ' blank. It writes each adjustment quantity followed by the pending quantity
                    ' left after it.
                    If ReportFilters(8) = "All" Then
                        p(j) = ""
                        j = j + 1
                        p(j) = FormatDecimal(rsFillp.Fields("tmqty1").Value, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFillp.Fields("tmqty1").Value), 2.0)
                        j = j + 1
                        ' The pending quantity keeps reducing across the adjustment rows of one
                        ' order. For example, ordered 10 with adjustments of 4 and 3 shows pending
                        ' 6 and then 3.
                        pqqty1 = pqqty1 - rsFillp.Fields("tmqty1").Value
                        p(j) = FormatDecimal(pqqty1, 2.0)
                        j = j + 1
                        p(j) = ""
                        j = j + 1
                        p(j) = FormatDecimal(rsFillp.Fields("taqty1").Value, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFillp.Fields("taqty1").Value), 2.0)
                        j = j + 1
                        maqty1 = maqty1 - rsFillp.Fields("taqty1").Value
                        p(j) = FormatDecimal(maqty1, 2.0)
                        j = j + 1
                        p(j) = ""
                        j = j + 1
                        p(j) = FormatDecimal(rsFillp.Fields("tsqty1").Value, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFillp.Fields("tsqty1").Value), 2.0)
                        j = j + 1
                        paqty1 = paqty1 - rsFillp.Fields("tsqty1").Value
                        p(j) = FormatDecimal(paqty1, 2.0)
                        j = j + 1
                        ' The amount is valued on the main pending quantity alone. Alternate and
                        ' sub pending quantities do not affect it.
                        azfd = rowrate * pqqty1
                    Else
                        p(j) = ""
                        j = j + 1
                        p(j) = FormatDecimal(rsFillp.Fields("tqty1").Value, 2.0)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + CDbl(rsFillp.Fields("tqty1").Value), 2.0)
                        j = j + 1
                        puresqty = puresqty - rsFillp.Fields("tqty1").Value
                        p(j) = FormatDecimal(puresqty, 2.0)
                        j = j + 1
                        azfd = rowrate * puresqty
                    End If
                    ' The footer adds the new pending amount and takes away the previous one held
                    ' in LastRowAmt, so each order adds only its latest pending amount to the
                    ' total. For example, order amount 1000 on quantity 10 gives a rate of 100. An
                    ' adjustment of 4 leaves 6 worth 600, so the total moves by 600 - 1000. A
                    ' further adjustment of 3 leaves 3 worth 300, so the total moves by 300 - 600,
                    ' which leaves a net of 300.
                    If ReportFilters(9) = "Y" Then
                        If azfd < 0 Then
                            p(j) = FormatDecimal(azfd * -1, 2.0)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + (azfd * -1) - LastRowAmt, 2.0)
                            LastRowAmt = azfd * -1
                            j = j + 1
                        Else
                            p(j) = FormatDecimal(azfd, 2.0)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatDecimal(CDbl(Throw_Total_Footer(j)) + (azfd) - LastRowAmt, 2.0)
                            LastRowAmt = azfd
                            j = j + 1
                        End If
                    End If
                    ' Remarks is left blank on adjustment rows as well.
                    p(j) = ""
                    j = j + 1
                    Lvi = New System.Windows.Forms.ListViewItem(p)
                    ' The tag takes the same "vchcode;series;vchtype;" form as order rows, so rows
                    ' of both kinds can be read the same way.
                    Lvi.Tag = rsFillp.Fields("vchcode").Value & ";" & rsFillp.Fields("series").Value & ";" & rsFillp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvi)
                    rsFillp.MoveNext()
                End While
                rsFillp.Close()
                rsFill.MoveNext()
            End While
            rsFill.Close()
        End If

        ' These closing steps run after both branches above. Even a call that skipped reloading
        ' resets the list view style, the abort and entry flags, and the progress bar.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        setdesig("PurcOrderdet", MastList)
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
