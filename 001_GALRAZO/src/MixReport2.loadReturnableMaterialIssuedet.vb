' Fills a ListView with a detailed report of pending returnable material for one party, item and
' reference code. The rows come from a two-part UNION ALL query over vchitemref: the first part
' reads method=1 rows and the second reads method=2 rows. Rows are written into fixed column
' slots. Quantity and amount columns are totalled into Throw_Total_Footer at the same slot index,
' so header columns, row cells and footer totals must stay aligned. A call made while
' RefreshReport is checked and ReportReload is already True does not build anything; it sets
' AppGlobals.reportAbort, which the row loop checks on every record and which ends any fill still
' running.
Partial Public Class MixReport2

    Public Sub loadReturnableMaterialIssuedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Both flags set means a build has already been started, so this call only asks the
        ' running loop to stop and hides the progress bar.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else

            ' ReportReload is passed ByRef, so setting it here makes the next call with
            ' RefreshReport checked take the stop branch above.
            ReportReload = True
            LableHading.Text = "Pending RGP (Party Wise)- details "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Clears the header and footer labels and the running totals in Throw_Total_Footer
            ' before the loop adds to them.
            clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These eight columns occupy indexes 0–7. In each row, the cells written into Arr and
            ' the totals kept in Throw_Total_Footer use these same positions.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            ' ReportFilters(7) = "Y" adds Price and Amount as columns 8 and 9. The row code writes
            ' those slots only under the same test, so the two checks must change together.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            Dim Arr(40) As String
            Dim Lst As ListViewItem
            Dim I As Integer
            ' These hold the voucher and reference codes of the previous row. Starting both at -1
            ' makes the first row print its date and voucher cells, unless that row's codes are
            ' also both -1.
            Dim Vchcode As Long = -1
            Dim Vchtype As Long = -1
            Dim refcode As Long = -1
            Dim sSQL As String
            Dim MRs As ADODB.Recordset
            Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            Dim tSql As String
            ' Val reads the leading number of the filter text and CStr turns it back into text, so
            ' "12abc" becomes "12" and non-numeric text becomes "0".
            Dim RefFilter As String = CStr(Val(ReportFilters(8)))
            ' This is the first half of the union: method=1 rows with vchtype 11, each with its
            ' machine name, party name, item name and series looked up by scalar subquery.
            sSQL = "select * from(select dated,itemsrno,srno,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters(2) = "ALL" Then
                ' qty1 is the summed Mainqty over every matching method=1 row for this party, item
                ' and reference, not the row's own quantity. Every row in this half therefore
                ' carries the same qty1 and amt, while opqty is fixed at 0.
                sSQL = sSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as qty1, 0 as opqty,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                sSQL = sSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as amt"
            Else
                ' When ReportFilters(2) is not "ALL", each aggregate is also limited to the mccode
                ' named in ReportFilters(4), looked up as master type 11.
                sSQL = sSQL & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as qty1, 0 as opqty,"
                sSQL = sSQL & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                sSQL = sSQL & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as amt"
            End If
            ' The outer filter restricts rows to the same reference, item and party, and to the
            ' date range from ReportFilters(5) to ReportFilters(6).
            tSql = sSQL & "  from vchitemref where vchtype in(11) and method=1 and refcode=" & RefFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  "
            tSql = tSql & "  and dated>=" & FindDateClauseNew(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & FindDateClauseNew(CDate(ReportFilters(6)), 0, False) & ""
            If ReportFilters(2) = "ALL" Then
            Else
                tSql = tSql & " and mccode =" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
            End If
            ' Grouping on these columns collapses rows that repeat every listed value into one
            ' line per voucher, item line and reference.
            tSql = tSql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,partycode) as v"
            ' UNION ALL matches columns by position, and the names come from the first half. So
            ' adjdated is read as "dated", adjvchcode as "vchcode", adjseries as "series" and
            ' recqty1 as "qty1", and the loop handles both halves the same way.
            tSql = tSql & " union all "
            ' For method=2 rows, the date, voucher number, code and type come from the method=2
            ' row with the same reference and item. The series is looked up in tran1 using that
            ' voucher's type and code.
            tSql = tSql & "select * from(select (select dated from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode) as adjdated,itemsrno,srno,(select vchno from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchno,(select vchcode from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchcode,(select vchtype from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where  t.vchtype in(select vchtype from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode) and t.vchcode in(select vchcode from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode)) as adjseries,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters(2) = "ALL" Then
                ' recqty1 sums method=2 Mainqty and takes the qty1 position. opqty sums method=1
                ' Mainqty and is only used as the divisor for rows whose qty1 is negative.
                tSql = tSql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefFilter & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefFilter & ")as opqty,"
                tSql = tSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt here still sums method=1 amounts, so on these rows amt / opqty gives the
                ' average method=1 rate.
                tSql = tSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as amt"
            Else
                tSql = tSql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefFilter & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefFilter & ")as opqty,"
                tSql = tSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                tSql = tSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1) as amt"
            End If

            tSql = tSql & "  from vchitemref where method=2 and refcode=" & RefFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
            tSql = tSql & "  and dated>=" & FindDateClauseNew(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & FindDateClauseNew(CDate(ReportFilters(6)), 0, False) & ""
            If ReportFilters(2) = "ALL" Then
            Else
                tSql = tSql & " and mccode =" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
            End If
            ' The ORDER BY applies to the whole union, so rows from both halves are interleaved by
            ' date, voucher code and item serials.
            tSql = tSql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,partycode) as v order by dated,vchcode,itemsrno,srno,refcode"
            MRs = New ADODB.Recordset
            MRs = QueryExecutor.RunSqlQueryReturn(tSql, 1)
            Dim ReportRowCounter As Integer
            ReportRowCounter = 1

            Do While (Not MRs.EOF)
                ' Checked before each record, so a stop request ends the fill early while keeping
                ' the rows already added.
                If (AppGlobals.reportAbort = True) Then
                    Exit Do
                End If
                ' Progress is the share of rows processed. For example, row 5 of 20 gives 25; the
                ' counter starts at 1, so the first row already shows progress.
                PrgressBar.Value = (ReportRowCounter / MRs.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                ' Slots 0–15 are cleared so that values left over from the previous row never
                ' appear in columns this row leaves empty.
                Arr(0) = ""
                Arr(1) = ""
                Arr(2) = ""
                Arr(3) = ""
                Arr(4) = ""
                Arr(5) = ""
                Arr(6) = ""
                Arr(7) = ""
                Arr(8) = ""
                Arr(9) = ""
                Arr(10) = ""
                Arr(11) = ""
                Arr(12) = ""
                Arr(13) = ""
                Arr(14) = ""
                Arr(15) = ""
                I = 0
                If (Vchcode <> MRs.Fields("vchcode").Value) Or (refcode <> MRs.Fields("refcode").Value) Then
                    ' Companies with the special date type use DiplayDate; all others use the
                    ' fixed day-month-year pattern.
                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        Arr(I) = DiplayDate(CDate(MRs.Fields("dated").Value))
                    Else
                        Arr(I) = Format(MRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    I = I + 1


                    If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                        Arr(I) = DiplayDate(CDate(MRs.Fields("duedate").Value))
                    Else
                        Arr(I) = Format(MRs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If


                    I = I + 1

                    ' A negative voucher code shows the reference number instead of the voucher
                    ' number.
                    If MRs.Fields("vchcode").Value < 0 Then
                        Arr(I) = Trim(MRs.Fields("refno").Value)
                        I = I + 1
                    Else
                        Arr(I) = Trim(MRs.Fields("vchno").Value)
                        I = I + 1
                    End If

                    Arr(I) = MasterData.Vchtype2ShortName(MRs.Fields("vchtype").Value)
                    I = I + 1
                Else
                    Arr(I) = ""
                    I = I + 1

                    Arr(I) = ""
                    I = I + 1

                    Arr(I) = ""
                    I = I + 1

                    Arr(I) = ""
                    I = I + 1

                End If
                ' Stored after the cells are built, so the comparison above always looks at the
                ' row before this one.
                Vchcode = MRs.Fields("vchcode").Value
                refcode = MRs.Fields("refcode").Value

                Arr(I) = MRs.Fields("Iname").Value
                I = I + 1

                ' When qty1 is null, only the item name is filled. The unit, quantity and price
                ' cells stay blank and nothing is added to the totals.
                If (Not IsDBNull(MRs.Fields("qty1").Value)) Then
                    Arr(I) = MRs.Fields("unit").Value
                    I = I + 1

                    ' A positive qty1 goes to Ord. Qty (slot 6) and a negative one goes as its
                    ' absolute value to Adj. Qty (slot 7); zero leaves both blank. For example,
                    ' qty1 = -3.5 gives "" and "3.50", and adds 3.5 to Throw_Total_Footer(7).
                    If MRs.Fields("qty1").Value > 0 Then
                        Arr(I) = FormatDecimals(MRs.Fields("qty1").Value, 2)
                        ' An empty total is seeded with 0 first. Totals are stored as formatted
                        ' text and turned back into numbers by CDbl on the next add.
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FormatDecimals(CDbl(Throw_Total_Footer(I)) + CDbl(MRs.Fields("qty1").Value), 2)
                        I = I + 1
                    Else
                        Arr(I) = ""
                        I = I + 1
                    End If
                    If MRs.Fields("qty1").Value < 0 Then
                        Arr(I) = FormatDecimals(MRs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FormatDecimals(CDbl(Throw_Total_Footer(I)) + CDbl(MRs.Fields("qty1").Value * -1), 2)
                        I = I + 1
                    Else
                        Arr(I) = ""
                        I = I + 1
                    End If

                    ' For a negative qty1, price = amt / opqty and amount = price × |qty1|; for
                    ' example, amt 500, opqty 10 and qty1 -4 give 50.00 and 200.00. Otherwise
                    ' price = amt / qty1 and amount = amt. Only the amount slot is totalled.
                    If ReportFilters(7) = "Y" Then
                        If MRs.Fields("qty1").Value < 0 Then
                            Arr(I) = FormatDecimals(MRs.Fields("amt").Value / MRs.Fields("opqty").Value, 2)
                            I = I + 1
                            Arr(I) = FormatDecimals((MRs.Fields("amt").Value / MRs.Fields("opqty").Value) * (MRs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimals(CDbl(Throw_Total_Footer(I)) + CDbl((MRs.Fields("amt").Value / MRs.Fields("opqty").Value) * (MRs.Fields("qty1").Value * -1)), 2)
                            I = I + 1
                        Else
                            Arr(I) = FormatDecimals(MRs.Fields("amt").Value / MRs.Fields("qty1").Value, 2)
                            I = I + 1
                            Arr(I) = FormatDecimals(MRs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimals(CDbl(Throw_Total_Footer(I)) + CDbl(MRs.Fields("amt").Value), 2)
                            I = I + 1
                        End If

                    End If
                End If


                ' The Tag joins the row's voucher code, series and voucher type with semicolons.
                ' On second-half rows these are the method=2 voucher's values, taken from the
                ' union positions.
                Lst = New ListViewItem(Arr)
                Lst.Tag = MRs.Fields("vchcode").Value & ";" & MRs.Fields("series").Value & ";" & MRs.Fields("vchtype").Value & ";"
                MastList.Items.Add(Lst)
                MRs.MoveNext()
            Loop

        End If
        ' The view settings are applied on both paths, including the stop path, so the list is
        ' always shown in details mode with grid lines.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths end by leaving reportAbort True and hiding the progress bar. DoEvents lets
        ' the form repaint before the method returns.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

 End Class
