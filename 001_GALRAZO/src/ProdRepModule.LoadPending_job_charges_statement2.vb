' Fills a ListView with a two-part statement of pending job charges for one voucher number and
' date range, and builds running column totals for the footer. The method clears and rebuilds the
' list columns from filter 3 (the Main, Alternate or Sub quantity set) and filter 4 (whether to
' show a Charges column), then writes the date-range header. It runs two SQL queries through
' QueryExecutor against VchItemRef: the first set of rows is added in the default colour and the
' second in red. Both loops share one row buffer and one column cursor, so footer totals in
' Throw_Total_Footer stay aligned with the list columns. The globals reportAbort and tmpentercnt,
' together with the ReportReload flag, decide whether a call builds the report or only ends the
' current one.
Imports System.Data.SQLite
Imports GALRAZO.ClsMain.temptables
Imports ADODB

Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the voucher
    ''' number, 3 is the quantity mode ("Main", "Alternate" or "Sub") and 4 is "Y" to add the
    ''' Charges column. Throw_Total_Footer is indexed by list column, so its slot n holds the
    ''' running total for column n.
    ''' </summary>
    Sub LoadPending_job_charges_statement2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows as they are read so the progress bar can show how far through the current
        ' recordset the loop is.
        Dim REcCount As Long
        ' When the refresh box is ticked and a load has already flagged ReportReload, the call
        ' builds nothing. It only marks the report as finished and hides the progress bar. Any
        ' other combination falls through to a full rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden progress bar and the flag
            ' changes take effect before control returns.
            Application.DoEvents()
        Else
            ' Setting the flag here means the next call made with the refresh box ticked takes the
            ' short branch above instead of rebuilding.
            ReportReload = True
            Dim LvItem As ListViewItem
            Dim ourRs As ADODB.Recordset
            LableHading.Text = "Pending Job Charges Statement(OUT)"
            ' Items and columns are both cleared, because the column set depends on filters 3 and
            ' 4 and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any rows are added, and receives the same Throw_Total_Footer array that
            ' the loops below add into.
            LoadReportHeaderfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns are fixed at list indexes 0 to 4. The loops rely on this,
            ' because their cursor reaches 5 after the item name.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Party Name", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
            ' Only one of these three blocks matches a given filter value, and each adds exactly
            ' four columns (quantity, pending, cleared, unit). With "Main", these are list indexes
            ' 5 to 8. If filter 3 holds any other value, none is added and the loops skip the
            ' quantity cells too, so Charges or Ref No. moves to index 5.
            If ReportFilters(3) = "Main" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(3) = "Alternate" Then
                MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(3) = "Sub" Then
                MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Right)
            End If
            ' The optional Charges column sits after the quantity block, so its index is 9 when a
            ' quantity mode is set and 5 when none is.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Charges", 100, HorizontalAlignment.Right)
            End If
            ' Ref No. is always last. With "Main" and charges on, the list has 11 columns (indexes
            ' 0 to 10), well inside the 41-slot row buffer.
            MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Center)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            AddTitleStringArrayToList("Pending_job_charges_statement2", MastList)
            ' The header shows the range through ADToBSDate when the company date type equals
            ' adbs. Otherwise both filter dates are parsed with CDate and shown as dd-MM-yyyy.
            If Comp_CompanyDateType = adbs Then
                Lbl_Header5.Text = "Date From : " & ADToBSDate(ReportFilters(0)) & " To : " & ADToBSDate(ReportFilters(1))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' pend_datestring becomes " and ip.duedate>=<from>  and ip.duedate<=<to>", with each
            ' bound produced by get_datestring. It is pasted into every correlated subquery, so
            ' the summed quantities and amounts count only reference rows whose due date falls
            ' inside the report range.
            Dim datestringPO As String = " and ip.duedate>="
            Dim vchdatestringPO1 As String = get_datestring(CDate(ReportFilters(0)), 0, False)
            Dim datestringPO2 As String = "  and ip.duedate<="
            Dim vchdatestringPO3 As String = get_datestring(CDate(ReportFilters(1)), 0, False)
            Dim pend_datestring As String = datestringPO & vchdatestringPO1 & datestringPO2 & vchdatestringPO3 & ""
            Dim datestring1 As String = " and v.duedate>="
            Dim vchdatestring1 As String = get_datestring(CDate(ReportFilters(0)), 0, False)
            Dim datestring2 As String = "  and v.duedate<="
            Dim vchdatestring2 As String = get_datestring(CDate(ReportFilters(1)), 0, False)
            Dim seq_datestring As String = datestring1 & vchdatestring1 & datestring2 & vchdatestring2 & ""
            ' Parsing the filter with CDec and printing it with the invariant culture keeps the
            ' number free of locale separators inside the SQL text, so a filter of 12 is emitted
            ' as 12. CDec throws if filter 2 is not numeric.
            Dim vchnoFilter As String = CDec(ReportFilters(2)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim SQLQuery As String
            Dim ColumnsData(40) As String
            Dim colindex As Integer
            ' The base rows are VchItemRef entries with method 1, vchtype 4 and rectype 29 for the
            ' chosen voucher number. For each one, correlated subqueries fetch the series code
            ' from tran1 and the party name from master1. The item name is found through the tran2
            ' line whose srno matches itemsrno. Quantity sums are taken over all rectype 29,
            ' vchtype 4 rows sharing the same refcode. Unit names come from the item's v1, v4 or
            ' v8 field in master1 (mastertype 6).
            SQLQuery = "   Select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,rectype,itemsrno,duedate,refcode," & _
          "  (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1," & _
          " (select name from master1 as m where m.code=VchItemRef.partycode) as partyname," & _
          "  (select name from master1 as m where m.code in" & _
          "  (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname," & _
           " (select sum(mainqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode and ip.vchtype=4 " & pend_datestring & " ) as mainqty," & _
          " (select sum(mainqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode and ip.vchtype=4 " & pend_datestring & "  ) as M_Pqty," & _
          " (select sum(mainqty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 " & pend_datestring & " ) as M_clqty," & _
         " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit," & _
         " (select sum(Altqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4  " & pend_datestring & ") as Altqty," & _
          " (select sum(Altqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4  " & pend_datestring & ") as A_Pqty," & _
          " (select sum(Altqty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode and ip.vchtype=4 " & pend_datestring & ") as A_clqty," & _
         " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit," & _
         " (select sum(SubQty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 " & pend_datestring & " ) as SubQty," & _
          " (select sum(SubQty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 " & pend_datestring & " ) as S_Pqty," & _
          " (select sum(SubQty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 " & pend_datestring & ") as S_clqty," & _
         " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit," & _
         " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode " & pend_datestring & ") as opamt ," & _
         " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 and ip.method=1 " & pend_datestring & " ) as amt ," & _
          " (select sum(MarkupPrice) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.method=1  and ip.method=1 " & pend_datestring & ") as clamt   "
            ' This WHERE clause belongs to the inner select. It restricts the base rows by voucher
            ' date, while the subquery sums are restricted by due date through pend_datestring.
            SQLQuery = SQLQuery & "  from VchItemRef where method=1 and vchtype in(4) and rectype in(29) and vchno=" & vchnoFilter & ""
            SQLQuery = SQLQuery & " and dated >= " & get_datestring(CDate(ReportFilters(0)), 0, False) & " and dated <= " & get_datestring(CDate(ReportFilters(1)), 0, False) & " "
            ' The inner select is wrapped as v only so the whole result, computed columns
            ' included, can be ordered by voucher date.
            SQLQuery = SQLQuery & "  ) as v order by dated"
            ourRs = New ADODB.Recordset
            ourRs = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            REcCount = 1
            ' An empty result skips the loop, and the method goes straight on to the second query.
            Do While Not ourRs.EOF
                ' reportAbort is checked before each row. When it is true, the recordset is closed
                ' and the method returns at once: rows already added stay in the list, and the
                ' progress bar is left visible.
                If reportAbort = True Then
                    ourRs.Close()
                    Exit Sub
                End If
                ' REcCount starts at 1, so the first row already shows a share. With 4 records the
                ' bar reads 25, 50, 75 and then 100 on the last row.
                PrgressBar.Value = (REcCount / ourRs.RecordCount) * 100
                REcCount = REcCount + 1
                ' The same buffer is reused for every row, so the first 16 slots are blanked to
                ' stop one row's values leaking into the next. That covers the at most 11 columns
                ' this report fills.
                ColumnsData(0) = ""
                ColumnsData(1) = ""
                ColumnsData(2) = ""
                ColumnsData(3) = ""
                ColumnsData(4) = ""
                ColumnsData(5) = ""
                ColumnsData(6) = ""
                ColumnsData(7) = ""
                ColumnsData(8) = ""
                ColumnsData(9) = ""
                ColumnsData(10) = ""
                ColumnsData(11) = ""
                ColumnsData(12) = ""
                ColumnsData(13) = ""
                ColumnsData(14) = ""
                ColumnsData(15) = ""
                ' colindex is the single cursor for both the cell being written and the matching
                ' footer total. Every branch below must advance it exactly once per column added
                ' in the header section.
                colindex = 0
                ' A null date leaves the first cell blank instead of failing in the date
                ' conversion.
                If IsDBNull(ourRs.Fields("Dated").Value) = False Then
                    If Comp_CompanyDateType = adbs Then
                        ColumnsData(colindex) = ADToBSDate(ourRs.Fields("Dated").Value)
                    Else
                        ColumnsData(colindex) = Format(ourRs.Fields("Dated").Value, "dd-MM-yyyy")
                    End If
                End If

                colindex = colindex + 1
                ' Trim removes padding from the stored voucher number before display.
                ColumnsData(colindex) = Trim(ourRs.Fields("vchno").Value)
                colindex = colindex + 1
                ' The numeric vchtype is turned into its short label by
                ' VoucherTypes.Vchtype2ShortName.
                ColumnsData(colindex) = VoucherTypes.Vchtype2ShortName(ourRs.Fields("vchtype").Value)
                colindex = colindex + 1
                ColumnsData(colindex) = ourRs.Fields("Partyname").Value
                colindex = colindex + 1
                ' The item name cell stays blank when no matching tran2 or master1 row exists.
                If Not IsDBNull(ourRs.Fields("itemname").Value) Then ColumnsData(colindex) = ourRs.Fields("itemname").Value


                colindex = colindex + 1
                ' For these base rows, only the first quantity cell takes a value. The pending and
                ' cleared cells below are written as 0 and add nothing to their totals, so those
                ' columns only move for rows from the second query.
                If ReportFilters(3) = "Main" Then
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("mainqty").Value), 0, ourRs.Fields("mainqty").Value), 2)
                    ' A footer slot that is still blank is first set to 0, so CDbl on the next
                    ' line never sees an empty string.
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    ' The running total is re-read with CDbl, the row's value is added (0 when the
                    ' field is null), and the result is formatted through FormatDecimals with two
                    ' places. For example, a blank slot plus 12.5 gives 12.50, and a following row
                    ' of 3 gives 15.50.
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("mainqty").Value), 0, ourRs.Fields("mainqty").Value)), 2)

                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then
                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)

                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then
                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)

                    ' The unit cell has no footer total. The cursor then moves past it, leaving
                    ' colindex at 9 for the optional Charges column or Ref No.
                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("M_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("M_unit").Value
                    colindex = colindex + 1
                End If
                ' This follows the same layout and cursor steps as the Main block, reading Altqty
                ' and A_unit.
                If ReportFilters(3) = "Alternate" Then
                    ColumnsData(COLIndex) = FormatDecimals(If(IsDBNull(ourRs.Fields("Altqty").Value), 0, ourRs.Fields("Altqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("Altqty").Value), 0, ourRs.Fields("Altqty").Value)), 2)
                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then
                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)
                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then
                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)
                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("A_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("A_unit").Value
                    colindex = colindex + 1
                End If
                ' This follows the same layout again, reading SubQty and S_unit. Pending and
                ' cleared are still fixed at zero for these rows.
                If ReportFilters(3) = "Sub" Then
                    ColumnsData(COLIndex) = FormatDecimals(If(IsDBNull(ourRs.Fields("SubQty").Value), 0, ourRs.Fields("SubQty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("SubQty").Value), 0, ourRs.Fields("SubQty").Value)), 2)
                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)

                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then

                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)
                    colindex = colindex + 1
                    ColumnsData(COLIndex) = FormatDecimals(0, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then

                        Throw_Total_Footer(colindex) = 0
                    End If
                    Throw_Total_Footer(colindex) = FormatDecimals(Throw_Total_Footer(colindex) + 0, 2)

                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("S_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("S_unit").Value
                    colindex = colindex + 1
                End If
                ' MarkupPrice is added to the footer without a null guard, unlike the quantity
                ' fields.
                If ReportFilters(4) = "Y" Then
                    ColumnsData(COLIndex) = FormatDecimals(ourRs.Fields("MarkupPrice").Value, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(ourRs.Fields("MarkupPrice").Value), 2)

                    colindex = colindex + 1
                End If
                ' Ref No. is written at whatever index the cursor has reached, which always
                ' matches the last header column added above.
                ColumnsData(COLIndex) = ourRs.Fields("refno").Value
                colindex = colindex + 1

                ' The item is built from the whole 41-slot buffer. The columns shown are the ones
                ' whose headers were added.
                LvItem = New ListViewItem(ColumnsData)
                ' The tag holds vchcode, vchtype and seriescode1 joined with semicolons plus a
                ' trailing one, for example "123;4;7;", so the row can be tied back to its source
                ' voucher.
                LvItem.Tag = ourRs.Fields("vchcode").Value & ";" & ourRs.Fields("vchtype").Value & ";" & ourRs.Fields("seriescode1").Value & ";"
                MastList.Items.Add(LvItem)
                ourRs.MoveNext()
            Loop
            'second query
            SQLQuery = "   Select * from(select dated,vchno, refno,MarkupPrice,vchcode,vchtype,rectype,itemsrno,duedate," & _
          "  (select seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode ) as seriescode1," & _
          "  (select name from master1 as m where m.code=VchItemRef.partycode) as partyname," & _
          "   (select name from master1 as m where m.code in" & _
          "   (select mastercode1 from tran2 as t where t.trantype=1 and t.srno=vchitemref.itemsrno and t.vchcode=vchitemref.vchcode)) as itemname," & _
            "    (select sum(mainqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode and ip.vchtype=4 and ip.method=1  " & pend_datestring & "   ) as mainqty," & _
           "   (select sum(mainqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.method in(1,2)  " & pend_datestring & "  ) as M_Pqty, " & _
           "   (select sum(mainqty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2  " & pend_datestring & "  ) as M_clqty,  " & _
          "  (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as M_unit," & _
           "   (select sum(Altqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4   and ip.method=1 " & pend_datestring & " ) as Altqty," & _
           "   (select sum(Altqty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode   and ip.method in(1,2)  " & pend_datestring & " ) as A_Pqty," & _
           "  (select sum(Altqty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode and ip.vchtype=2 and ip.method=2 " & pend_datestring & " ) as A_clqty, " & _
           "  (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as A_unit," & _
           "   (select sum(SubQty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=4 and ip.method=1  " & pend_datestring & "  ) as SubQty, " & _
           "   (select sum(SubQty) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode   and ip.method in(1,2) " & pend_datestring & "  ) as S_Pqty, " & _
           "  (select sum(SubQty) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2 " & pend_datestring & " ) as S_clqty, " & _
          "  (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6 )) as S_unit," & _
          "  (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode " & pend_datestring & ") as opamt ," & _
          "  (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.vchtype=2 and ip.method=2 " & pend_datestring & " ) as amt ," & _
           "  (select sum(MarkupPrice) from vchitemref as ip where  ip.rectype = 29  and ip.refcode= vchitemref.refcode  and ip.method=2  and ip.method=2 " & pend_datestring & ") as clamt   "
            ' The second query keeps the same column list but takes base rows with method 2 and
            ' vchtype 2. Here mainqty sums vchtype 4, method 1 rows; the pending quantity sums
            ' methods 1 and 2 together; and the cleared quantity sums vchtype 2, method 2 rows.
            ' For example, method 1 rows summing 10 and method 2 rows summing -4 give a pending of
            ' 6 and a cleared of -4.
            SQLQuery = SQLQuery & "   from VchItemRef where method=2 and vchtype in(2) and rectype in(29)  and vchno=" & vchnoFilter & " "
            ' Base rows are again limited by voucher date, while the summed columns stay limited
            ' by due date.
            SQLQuery = SQLQuery & " and dated >= " & get_datestring(CDate(ReportFilters(0)), 0, False) & " and dated <= " & get_datestring(CDate(ReportFilters(1)), 0, False) & " "
            SQLQuery = SQLQuery & "  ) as v order by dated"
            ' The first recordset is closed before the variable is pointed at the second query's
            ' result.
            ourRs.Close()
            ourRs = New ADODB.Recordset

            ourRs = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            ' The counter restarts so the progress bar runs from the start again for the second
            ' recordset.
            REcCount = 1
            ' The same per-row steps as the first loop follow, except that the pending and cleared
            ' cells now carry real values and the rows are coloured.
            Do While Not ourRs.EOF
                If reportAbort = True Then
                    ourRs.Close()
                    Exit Sub
                End If
                ' For example, 2 records here set the bar to 50 and then 100.
                PrgressBar.Value = (REcCount / ourRs.RecordCount) * 100
                REcCount = REcCount + 1
                ' The buffer is blanked again, because the last row of the first loop left its
                ' values in it.
                ColumnsData(0) = ""
                ColumnsData(1) = ""
                ColumnsData(2) = ""
                ColumnsData(3) = ""
                ColumnsData(4) = ""
                ColumnsData(5) = ""
                ColumnsData(6) = ""
                ColumnsData(7) = ""
                ColumnsData(8) = ""
                ColumnsData(9) = ""
                ColumnsData(10) = ""
                ColumnsData(11) = ""
                ColumnsData(12) = ""
                ColumnsData(13) = ""
                ColumnsData(14) = ""
                ColumnsData(15) = ""
                colindex = 0

                ' Unlike the first loop, the date is converted without a null check.
                If Comp_CompanyDateType = adbs Then
                    ColumnsData(colindex) = ADToBSDate(ourRs.Fields("Dated").Value)
                Else
                    ColumnsData(colindex) = Format(ourRs.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                colindex = colindex + 1
                ColumnsData(colindex) = Trim(ourRs.Fields("vchno").Value)
                colindex = colindex + 1
                ColumnsData(colindex) = VoucherTypes.Vchtype2ShortName(ourRs.Fields("vchtype").Value)
                colindex = colindex + 1
                ColumnsData(colindex) = ourRs.Fields("Partyname").Value
                colindex = colindex + 1
                ' The cursor reaches 5 after the item cell, exactly as in the first loop, so the
                ' quantity block lines up with the same headers.
                If Not IsDBNull(ourRs.Fields("itemname").Value) Then ColumnsData(colindex) = ourRs.Fields("itemname").Value
                colindex = colindex + 1

                ' In this loop all three Main quantity cells are taken from the query: quantity,
                ' pending and cleared, each with its own footer total.
                If ReportFilters(3) = "Main" Then
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("mainqty").Value), 0, ourRs.Fields("mainqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("mainqty").Value), 0, ourRs.Fields("mainqty").Value)), 2)
                    'pending
                    colindex = colindex + 1
                    ' The pending quantity is shown as summed and is added to the pending total at
                    ' index 6 when the mode is Main.
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("M_Pqty").Value), 0, ourRs.Fields("M_Pqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("M_Pqty").Value), 0, ourRs.Fields("M_Pqty").Value)), 2)
                    'clear
                    colindex = colindex + 1
                    ' The cleared sum is multiplied by -1 before display and before it is added to
                    ' the total. A stored -4 therefore shows as 4.00, and the cleared footer grows
                    ' by 4.
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("M_clqty").Value), 0, ourRs.Fields("M_clqty").Value) * -1, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("M_clqty").Value), 0, ourRs.Fields("M_clqty").Value) * -1), 2)
                    ' The unit cell is filled only when the lookup returns a name. The cursor
                    ' still advances, so later columns keep their places.
                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("M_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("M_unit").Value
                    colindex = colindex + 1
                End If
                ' Alternate mode mirrors the Main block, using Altqty, A_Pqty, the sign-flipped
                ' A_clqty and A_unit.
                If ReportFilters(3) = "Alternate" Then

                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("Altqty").Value), 0, ourRs.Fields("Altqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("Altqty").Value), 0, ourRs.Fields("Altqty").Value)), 2)

                    colindex = colindex + 1
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("A_Pqty").Value), 0, ourRs.Fields("A_Pqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("A_Pqty").Value), 0, ourRs.Fields("A_Pqty").Value)), 2)
                    'clear
                    colindex = colindex + 1
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("A_clqty").Value), 0, ourRs.Fields("A_clqty").Value) * -1, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("A_clqty").Value), 0, ourRs.Fields("A_clqty").Value) * -1), 2)
                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("A_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("A_unit").Value
                    colindex = colindex + 1
                End If

                ' Sub mode mirrors the Main block, using SubQty, S_Pqty, the sign-flipped S_clqty
                ' and S_unit.
                If ReportFilters(3) = "Sub" Then
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("SubQty").Value), 0, ourRs.Fields("SubQty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("SubQty").Value), 0, ourRs.Fields("SubQty").Value)), 2)

                    colindex = colindex + 1
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("S_Pqty").Value), 0, ourRs.Fields("S_Pqty").Value), 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("S_Pqty").Value), 0, ourRs.Fields("S_Pqty").Value)), 2)
                    'clear
                    colindex = colindex + 1
                    ColumnsData(colindex) = FormatDecimals(If(IsDBNull(ourRs.Fields("S_clqty").Value), 0, ourRs.Fields("S_clqty").Value) * -1, 2)
                    If Len(Trim(Throw_Total_Footer(colindex))) = 0 Then Throw_Total_Footer(colindex) = 0
                    Throw_Total_Footer(colindex) = FormatDecimals(CDbl(Throw_Total_Footer(colindex)) + CDbl(If(IsDBNull(ourRs.Fields("S_clqty").Value), 0, ourRs.Fields("S_clqty").Value) * -1), 2)

                    ColIndex = ColIndex + 1
                    If Not IsDBNull(ourRs.Fields("S_unit").Value) Then ColumnsData(ColIndex) = ourRs.Fields("S_unit").Value
                    colindex = colindex + 1


                End If
                ' The Charges column adds this row's MarkupPrice into the same footer slot the
                ' first loop used, so the footer shows one combined total for both row sets.
                If ReportFilters(4) = "Y" Then
                    ColumnsData(COLIndex) = FormatDecimals(ourRs.Fields("MarkupPrice").Value, 2)
                    If Len(Trim(Throw_Total_Footer(COLIndex))) = 0 Then

                        Throw_Total_Footer(COLIndex) = 0
                    End If
                    Throw_Total_Footer(COLIndex) = FormatDecimals(CDbl(Throw_Total_Footer(COLIndex)) + CDbl(ourRs.Fields("MarkupPrice").Value), 2)

                    colindex = colindex + 1
                End If
                ' Ref No. again lands in the last header column, whichever optional columns were
                ' added.
                ColumnsData(COLIndex) = ourRs.Fields("refno").Value
                colindex = colindex + 1

                LvItem = New ListViewItem(ColumnsData)
                ' The tag uses the same semicolon format as the first loop's rows, so both sets
                ' can be resolved the same way.
                LvItem.Tag = ourRs.Fields("vchcode").Value & ";" & ourRs.Fields("vchtype").Value & ";" & ourRs.Fields("seriescode1").Value & ";"
                ' Red marks rows that came from the second query, so they can be told apart from
                ' the first set in the combined list.
                LvItem.ForeColor = System.Drawing.Color.Red
                MastList.Items.Add(LvItem)
                ourRs.MoveNext()
            Loop
            ' This is reached only when neither loop was aborted. Closing here releases the second
            ' recordset.
            ourRs.Close()
            ' The flags are set exactly as in the short branch at the top of the method, so a
            ' finished build and a refresh call leave the same state behind.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' The form processes pending messages so the hidden progress bar and the new list
            ' contents are drawn before the method returns.
            Application.DoEvents()
        End If
    End Sub

End Class
