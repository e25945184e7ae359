' Builds the "Job Work In" report in a ListView from ADODB recordsets, one row per voucher item
' line, and keeps running column totals in the footer array. A call made while a run is already
' recorded (refresh box ticked and ReportReload True) only raises AppGlobals.reportAbort, which
' the row loops check before each record. ReportFilters drives the whole run: index 0 picks the
' item scope, 1 to 5 give group or item name, series and date range, 7 adds Price and Amount
' columns, 8 widens the voucher selection, and 9 chooses between a plain listing of tran2 lines
' and a listing from itemparameterdetails with one column per configured item parameter. Within a
' voucher, only the first row shows date, number, type and party. Every path ends at ReportDone,
' which sets both global flags and hides the progress bar.
Imports GALRAZO.CommonModule
Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' The labels, list, progress bar and footer array are filled in place. Throw_Total_Footer is
    ''' indexed by ListView column, so a total sits at the same index as its column.
    ''' SelectedMaster(1) is pasted into SQL text as it stands. ReportReload is written back to the
    ''' caller.
    ''' </summary>
    Sub loadJobworkin(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                  ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                  ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                  ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Row counter for the progress bar. It is a local Integer and is separate from
        ' AppGlobals.tmpentercnt, which ReportDone sets to True.
        Dim tmpentercnt As Integer
        ' Invoice.ParameterDetails decides whether the parameter branch builds anything at all.
        ' Invoice.udtInvParameterDet.NumberofParameter sets the parameter column count for the ALL
        ' and SELECTED scopes.
        Dim Invoice As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = InventorySettings
        Dim masConfig As GALRAZO.MasterConfig = MasterSettings
        Dim objMastService As GALRAZO.MasterService = MasterData

        ' This call becomes a cancel: it only raises reportAbort for the row loops to see, then
        ' falls through to ReportDone without touching the list.
        If (RefreshReport.Checked) And (ReportReload = True) Then
            ''cancel report runnning
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
        ' ReportReload is set here and never cleared in this method. Once a report has been built,
        ' a later call with the refresh box ticked cancels instead of building, until the caller
        ' resets the flag.
        ReportReload = True
        LableHading.Text = "Job Work In"

        ' Columns are cleared as well as items because the layout differs between the two
        ' branches, between Price/Amount on and off, and with the parameter count.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The footer array goes to reportheaderSetup before any total is added. The row loops need
        ' each footer slot they touch to be either blank or numeric text, because they pass it to
        ' CDbl.
        Call reportheaderSetup(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' "N" selects the plain listing of tran2 item lines. Any other value selects the parameter
        ' listing from itemparameterdetails.
        If ReportFilters(9) = "N" Then
            '''''''''''''''''''' report without parmeter


            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

            ' Price and Amount headings appear only for "Y". The unit price is still computed for
            ' every row and written to slot 7.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call SetColumnSetup("jobworkout", MastList)

            ' A VB array is declared by its upper bound, so str has Columns.Count + 1 slots, e.g.
            ' 9 columns give str(0) to str(9). With 7 columns (no Price/Amount), the unit price
            ' lands in str(7), the slot past the last column.
            Dim str(MastList.Columns.Count) As String
            Dim cnt As Integer = 0
            ' v145 is read as the quantity under the alias v1 and v151 as the line amount. The
            ' parameter query uses the same aliases, so both row builders read the same field
            ' names. The party comes from the voucher header's v1 in tran1, and the unit name from
            ' the line's v4.
            Dim strqry As String = "select dated,vchcode,vchtype,vchno,mastercode1,v145 as v1,v151,srno,seriescode,"
            strqry &= "(select Name from master1 where code=tran2.mastercode1) as Iname,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as AccountName,"
            strqry &= "(select name from master1 as m where m.code=tran2.v4) as unit from tran2"
            ' Only lines whose vchtype is 11, 4 or 12 are taken, and only when their voucher
            ' header in tran1 passes the matissrectype/type test that follows.
            strqry &= " where vchtype in(11,4,12) and "
            ' "Y" also admits headers with matissrectype 18 besides 10. Both sides require type 11
            ' or 0; the two OR terms on the "Y" side together equal matissrectype in (10,18) and
            ' type in (11,0).
            If ReportFilters(8) = "Y" Then
                strqry &= (" vchcode in(select vchcode from tran1 as t where (t.matissrectype in(10,18) and t.type=11) or (t.matissrectype in(10,18) and t.type=0))  ")
            Else
                strqry &= (" vchcode in(select vchcode from tran1 as t where t.matissrectype in(10) and t.type in(11,0))  ")
            End If

            ' Item scope: ONE keeps the item named in ReportFilters(2); GROUP keeps items whose
            ' parentgrp is the group named in ReportFilters(1); SELECTED keeps the codes in
            ' SelectedMaster(1); CATEGORY keeps items linked in mastercategory to the category
            ' named in ReportFilters(2). ALL, or any other value, adds no item condition. Names
            ' become codes through MasterName2Code, and the codes are concatenated into the SQL
            ' text.
            If ReportFilters(0) = "ONE" Then
                strqry &= (" and mastercode1 in (" & objMastService.MasterName2Code(ReportFilters(2), 6) & ")")
            ElseIf ReportFilters(0) = "ALL" Then
                strqry &= (" ")
            ElseIf ReportFilters(0) = "GROUP" Then
                strqry &= (" and mastercode1 in (select code from master1 as m where m.parentgrp=" & objMastService.MasterName2Code(ReportFilters(1), 5) & ")")
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' The value is inserted between the brackets unchanged, so it must already be a
                ' comma-separated list of codes, such as "12,15,40".
                strqry &= (" and mastercode1 in (" & SelectedMaster(1) & ")")
            ElseIf ReportFilters(0) = "CATEGORY" Then
                strqry &= (" and mastercode1 in (select mastercode from mastercategory where catecode=" & objMastService.MasterName2Code(ReportFilters(2), 121) & " )")
            End If


            ' The literal "--All Series--" turns series filtering off. Any other text is looked up
            ' as a series name through MasterSeriesName2Code.
            If ReportFilters(3) = "--All Series--" Then
                strqry &= ("")
            Else
                strqry &= (" and seriescode = " & objMastService.MasterSeriesName2Code(ReportFilters(3), 11) & " ")
            End If
            ' Both dates are inclusive bounds on dated. They are converted with CDate, so
            ' ReportFilters(4) and ReportFilters(5) must hold text that CDate accepts.
            strqry &= (" and dated >= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ")

            ' The order by dated, vchno and srno keeps the lines of one voucher next to each
            ' other, which the prev_no grouping below depends on. The GROUP BY over the selected
            ' base columns folds rows that match in all of them into one.
            strqry &= (" group by dated,vchcode,vchtype,vchno,mastercode1,v145,v151,srno,seriescode,v4 order by dated,vchno,srno")

            Call reportheaderSetup(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The header line repeats the item scope chosen above, using the same ReportFilters
            ' entries.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Item Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            ' The company date type decides the display format. EngDateType goes through
            ' ConvDateValue; anything else uses the fixed dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = EngDateType Then
                Lbl_Header5.Text = "From : " & ConvDateValue(CDate(ReportFilters(4))) & " To : " & ConvDateValue(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            ' Starting at -1 makes the first record always print its voucher columns, as long as
            ' no vchcode is -1.
            Dim prev_no As Long = -1
            Dim rc As ADODB.Recordset
            rc = New ADODB.Recordset
            rc = QueryExecutor.RunSqlQueryReturn(strqry)
            tmpentercnt = 1
            ' The abort flag is checked before each record. Exit Do still reaches rc.Close after
            ' the loop. If reportAbort is already True on entry, the loop stops at the first
            ' record.
            Do Until rc.EOF
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                ' For example, with 200 records the 50th row sets 50 / 200 * 100 = 25. The counter
                ' starts at 1, so the last row gives 100. The calculation relies on RecordCount
                ' returning the real row count.
                PrgressBar.Value = tmpentercnt / rc.RecordCount * 100
                tmpentercnt = tmpentercnt + 1
                ' str is reused for every row. Party, item and unit are left untouched when their
                ' field is DBNull, so without this reset they would show the previous row's text.
                For i As Object = 0 To MastList.Columns.Count - 1
                    str(i) = ""
                Next
                ' A change of vchcode starts a new voucher block: only this first line gets date,
                ' number, type and party, and later lines of the same voucher leave those four
                ' cells blank.
                If prev_no <> rc.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = EngDateType Then
                        str(0) = ConvDateValue(CType(rc.Fields("dated").Value, Date))
                    Else
                        str(0) = Format(rc.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    str(1) = Trim(rc.Fields("vchno").Value)
                    ' Vchtype2ShortName turns the numeric voucher type into the short text shown
                    ' in the Type column.
                    str(2) = objMastService.Vchtype2ShortName(rc.Fields("vchtype").Value)

                    If IsDBNull(rc.Fields("AccountName").Value) = False Then
                        str(3) = rc.Fields("AccountName").Value
                    End If

                    ' cnt starts at the Item Details column; from here on each cell is placed by
                    ' advancing cnt.
                    cnt = 4
                    If IsDBNull(rc.Fields("Iname").Value) = False Then
                        str(cnt) = rc.Fields("Iname").Value
                    End If
                    cnt = cnt + 1
                    ' Negative quantities are shown and totalled as positive, and the unit price
                    ' divides by that positive value. For example, v1 = -4 with v151 = 100 shows
                    ' Qty 4.00, price 25.00, and adds 4 to the footer total at index 5.
                    If rc.Fields("v1").Value < 0 Then
                        str(cnt) = FormatDecimal((rc.Fields("v1").Value * -1), 2)
                        ' A blank footer slot is seeded with 0 first, since CDbl cannot convert an
                        ' empty string. The total is stored back as text rounded to 2 decimals on
                        ' every line, e.g. "10.00" plus 2.5 becomes "12.50".
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v1").Value * -1), 2)
                        cnt = cnt + 1
                        If IsDBNull(rc.Fields("unit").Value) = False Then
                            str(cnt) = rc.Fields("unit").Value
                        End If
                        cnt = cnt + 1
                        ' Unit price is amount divided by quantity, e.g. 100 / 4 = 25.00. It is
                        ' display only and is never added to a footer total.
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value / (rc.Fields("v1").Value * -1), 2)
                        cnt = cnt + 1
                    Else
                        str(cnt) = FormatDecimal(rc.Fields("v1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v1").Value), 2)
                        cnt = cnt + 1
                        If IsDBNull(rc.Fields("unit").Value) = False Then
                            str(cnt) = rc.Fields("unit").Value
                        End If
                        cnt = cnt + 1
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value / rc.Fields("v1").Value, 2)
                        cnt = cnt + 1
                    End If
                    ' Only Amount (index 8 in this layout) gets a footer total besides Qty; Price
                    ' is not summed.
                    If ReportFilters(7) = "Y" Then
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v151").Value), 2)
                        cnt = cnt + 1
                    End If
                Else
                    ' A continuation line of the same voucher: the four voucher cells stay blank,
                    ' and item, quantity, unit, price and amount are filled exactly as on the
                    ' first line.
                    str(0) = ""
                    str(1) = ""
                    str(2) = ""
                    str(3) = ""
                    cnt = 4
                    If IsDBNull(rc.Fields("Iname").Value) = False Then
                        str(cnt) = rc.Fields("Iname").Value
                    End If
                    cnt = cnt + 1
                    ' Same negative-quantity handling as on the voucher's first line, so totals do
                    ' not depend on whether a line opens a block.
                    If rc.Fields("v1").Value < 0 Then
                        str(cnt) = FormatDecimal((rc.Fields("v1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v1").Value * -1), 2)
                        cnt = cnt + 1
                        If IsDBNull(rc.Fields("unit").Value) = False Then
                            str(cnt) = rc.Fields("unit").Value
                        End If
                        cnt = cnt + 1
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value / (rc.Fields("v1").Value * -1), 2)
                        cnt = cnt + 1
                    Else
                        str(cnt) = FormatDecimal(rc.Fields("v1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v1").Value), 2)
                        cnt = cnt + 1
                        If IsDBNull(rc.Fields("unit").Value) = False Then
                            str(cnt) = rc.Fields("unit").Value
                        End If
                        cnt = cnt + 1
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value / rc.Fields("v1").Value, 2)
                        cnt = cnt + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        str(cnt) = FormatDecimal(rc.Fields("v151").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If
                        Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rc.Fields("v151").Value), 2)
                        cnt = cnt + 1
                    End If
                End If
                ' prev_no is updated only after the row is built, so the next record is compared
                ' against this voucher.
                prev_no = rc.Fields("vchcode").Value
                Dim lvitem As System.Windows.Forms.ListViewItem
                lvitem = New System.Windows.Forms.ListViewItem(str)
                ' Tag holds vchcode, seriescode and vchtype, each followed by a semicolon, e.g.
                ' "125;3;11;".
                lvitem.Tag = rc.Fields("Vchcode").Value & ";" & rc.Fields("seriescode").Value & ";" & rc.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitem)
                rc.MoveNext()
            Loop
            ' Reached both at the end of the data and after an abort.
            rc.Close()
        Else
            '''''''''''''''''''' report with parmeter
            If ReportFilters(0) = "ONE" Then
                ' In this branch the header labels are set before any configuration or data query
                ' runs.
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Item Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            If AppGlobals.Comp_CompanyDateType = EngDateType Then
                Lbl_Header5.Text = "From : " & ConvDateValue(CDate(ReportFilters(4))) & " To : " & ConvDateValue(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            ' Loaded for ONE, GROUP and CATEGORY. The ParameterConfigType checks below read it.
            Dim bhas As MasterConfig.udtMasterItemGrp
            Dim ParameterSetupQuery As String
            Dim rc As ADODB.Recordset
            ' When ParameterDetails is False, this branch adds no columns and no rows; only the
            ' header labels above and the ReportDone cleanup take effect.
            If Invoice.ParameterDetails = True Then
                If (ReportFilters(0) = "ONE") Then
                    ' For a single item, the configuration of its parent group is loaded: item
                    ' name, then item code, then parent group code.
                    bhas = masConfig.LoadItemGrpMaster(objMastService.MasterCode2ParGrpCode(objMastService.MasterName2Code(ReportFilters(2), 6)))
                ElseIf ReportFilters(0) = "GROUP" Then
                    bhas = masConfig.LoadItemGrpMaster(objMastService.MasterName2Code(ReportFilters(1), 5))
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' A category has no group of its own: the group of its items is loaded, one
                    ' keeping its own configuration before one using the common one.
                    rc = AccountingVoucherUDT.RunParamQuery("select m.parentgrp from master1 as m, master1 as g where g.code=m.parentgrp and m.code in (select mastercode from mastercategory where catecode = ?) order by g.v21 desc", New Object() {objMastService.MasterName2Code(ReportFilters(2), 121)})
                    ' If the category has no items, bhas is left as declared and the
                    ' ParameterConfigType test below reads that value.
                    If Not rc.EOF Then bhas = masConfig.LoadItemGrpMaster(rc.Fields("parentgrp").Value)
                    rc.Close()
                End If
                ' ALL and SELECTED always use the common configuration stored under itemgrpcode
                ' -1. For the other scopes, a ParameterConfigType of 0 also selects the common
                ' row, and any other value selects the group's own row.
                If ((ReportFilters(0) = "ALL") Or (ReportFilters(0) = "SELECTED")) Then
                    ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1")
                ElseIf ReportFilters(0) = "GROUP" Then
                    If bhas.ParameterConfigType = 0 Then
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)")
                    Else
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & objMastService.MasterName2Code(ReportFilters(1), 5) & ")")

                    End If
                ElseIf ReportFilters(0) = "ONE" Then
                    If bhas.ParameterConfigType = 0 Then
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)")

                    Else
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & objMastService.MasterName2Code(ReportFilters(2), 6) & ")")
                    End If

                ElseIf ReportFilters(0) = "CATEGORY" Then
                    If bhas.ParameterConfigType = 0 Then
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)")
                    Else
                        ' The subquery returns the parent groups of every item in the category, so
                        ' this query can return one configuration row for each such group that has
                        ' one.
                        ParameterSetupQuery = ("select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & objMastService.MasterName2Code(ReportFilters(2), 121) & "))")
                    End If

                End If
                rc = New ADODB.Recordset
                rc = QueryExecutor.RunSqlQueryReturn(ParameterSetupQuery)

                ' The outer loop runs once for each configuration row. Each pass appends a full
                ' column set and runs the detail query, so the columns and the rows of a pass
                ' follow that row's parameter count.
                Do Until rc.EOF
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                    MastList.Columns.Add("Type", 80, HorizontalAlignment.Center)
                    MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                    ' Column count source: ALL and SELECTED use the inventory setting
                    ' NumberofParameter; the other scopes use numberofparameter from the current
                    ' configuration row. The heading wraps the label, e.g. a p1 of "Length" gives
                    ' "P1(Length)". Counts outside 1 to 5 add no parameter columns.
                    If ((ReportFilters(0) = "ALL") Or (ReportFilters(0) = "SELECTED")) Then
                        If Invoice.udtInvParameterDet.NumberofParameter = 1 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf Invoice.udtInvParameterDet.NumberofParameter = 2 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf Invoice.udtInvParameterDet.NumberofParameter = 3 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf Invoice.udtInvParameterDet.NumberofParameter = 4 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & rc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf Invoice.udtInvParameterDet.NumberofParameter = 5 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & rc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & rc.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                        End If
                    Else
                        If rc.Fields("numberofparameter").Value = 1 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf rc.Fields("numberofparameter").Value = 2 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf rc.Fields("numberofparameter").Value = 3 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf rc.Fields("numberofparameter").Value = 4 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & rc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        ElseIf rc.Fields("numberofparameter").Value = 5 Then
                            MastList.Columns.Add("P1(" & rc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P2(" & rc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P3(" & rc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P4(" & rc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("P5(" & rc.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                        End If
                    End If



                    ' With n parameter columns, Qty sits at index 5 + n, Unit at 6 + n, and the
                    ' optional Price and Amount at 7 + n and 8 + n.
                    MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)

                    MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)


                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If

                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    Call SetColumnSetup("jobworkout", MastList)

                    ' Declared inside the loop, so each configuration pass gets an array sized to
                    ' the columns that exist after its own headings were added.
                    Dim str(MastList.Columns.Count) As String
                    Dim cnt As Integer = 0
                    ' mainqty is aliased v1 and v5 is aliased v151, so the row code below reads
                    ' the same names as the plain branch. Here the party comes from the line's
                    ' mastercode2, and the unit is the name of the master whose code is in the
                    ' item's own v1 field.
                    Dim strqry As String = " select dated,vchcode,vchtype,vchno,itemcode,"
                    strqry &= "(select seriescode from tran1 as t where t.vchcode=itemparameterdetails.vchcode) as series,"
                    strqry &= "mainqty as v1,v5 as v151,itemsrno,para1 as p1,para2 as p2,"
                    strqry &= "para3 as p3,para4 as p4,para5 as p5,"
                    strqry &= "(select Name from master1 where code=itemparameterdetails.itemcode) as Iname,"
                    strqry &= "(select Name from master1 where code=itemparameterdetails.mastercode2)  as AccountName,"
                    strqry &= " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6)) as unit"
                    ' Same voucher type and tran1 header test as the plain listing, applied to
                    ' itemparameterdetails rows.
                    strqry &= " from itemparameterdetails where vchtype in(11,4,12) and "
                    If ReportFilters(8) = "Y" Then
                        strqry &= " vchcode in(select vchcode from tran1 as t where (t.matissrectype in(10,18) and t.type=11) or (t.matissrectype in(10,18) and t.type=0))  "
                    Else
                        strqry &= " vchcode in(select vchcode from tran1 as t where t.matissrectype in(10) and t.type in(11,0))  "
                    End If
                    ' Same item scopes as the plain listing, applied to itemcode instead of
                    ' mastercode1.
                    If ReportFilters(0) = "ONE" Then
                        strqry &= (" and itemcode in (" & objMastService.MasterName2Code(ReportFilters(2), 6) & ")")
                    ElseIf ReportFilters(0) = "ALL" Then
                        strqry &= (" ")
                    ElseIf ReportFilters(0) = "GROUP" Then
                        strqry &= (" and itemcode in (select code from master1 as m where m.parentgrp=" & objMastService.MasterName2Code(ReportFilters(1), 5) & ")")
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        strqry &= (" and itemcode in (" & SelectedMaster(1) & ")")
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        strqry &= (" and itemcode in (select mastercode from mastercategory where " _
                        & "catecode=" & objMastService.MasterName2Code(ReportFilters(2), 121) & " )")
                    End If


                    If ReportFilters(3) = "--All Series--" Then
                        strqry &= ("")
                    Else
                        strqry &= (" and seriescode = " & objMastService.MasterSeriesName2Code(ReportFilters(3), 11) & " ")
                    End If
                    strqry &= (" and dated >= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & SqlFormatter.ConvDateValue(CDate(ReportFilters(5)), 0, False) & "  ")
                    ' The order by dated, vchno and itemsrno keeps one voucher's lines adjacent
                    ' for the prev_no grouping.
                    strqry &= ("  group by dated,vchcode,vchtype,vchno,itemcode,mainqty,v5,itemsrno,mastercode2,para1,para2,para3,para4,para5 order by dated,vchno,itemsrno")
                    Call reportheaderSetup(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                    ' Reset for each configuration pass, so the first detail row of every pass
                    ' prints its voucher columns.
                    Dim prev_no As Long = -1
                    Dim rcFindUseBook As ADODB.Recordset
                    rcFindUseBook = New ADODB.Recordset
                    rcFindUseBook = QueryExecutor.RunSqlQueryReturn(strqry)
                    tmpentercnt = 1
                    Do Until rcFindUseBook.EOF
                        ' On abort both recordsets are closed here, because the jump to ReportDone
                        ' skips the Close calls after both loops.
                        If AppGlobals.reportAbort Then
                            rcFindUseBook.Close()
                            rc.Close()
                            GoTo ReportDone
                        End If
                        PrgressBar.Value = tmpentercnt / rcFindUseBook.RecordCount * 100
                        tmpentercnt = tmpentercnt + 1
                        For i As Object = 0 To MastList.Columns.Count - 1
                            str(i) = ""
                        Next
                        ' Same voucher-block rule as the plain listing: only the first line of a
                        ' vchcode fills date, number, type and party.
                        If prev_no <> rcFindUseBook.Fields("vchcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = EngDateType Then
                                str(0) = ConvDateValue(CType(rcFindUseBook.Fields("dated").Value, Date))
                            Else
                                str(0) = Format(rcFindUseBook.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            str(1) = Trim(rcFindUseBook.Fields("vchno").Value)
                            str(2) = objMastService.Vchtype2ShortName(rcFindUseBook.Fields("vchtype").Value)
                            If IsDBNull(rcFindUseBook.Fields("AccountName").Value) = False Then
                                str(3) = rcFindUseBook.Fields("AccountName").Value
                            End If
                            cnt = 4
                            If IsDBNull(rcFindUseBook.Fields("Iname").Value) = False Then
                                str(cnt) = rcFindUseBook.Fields("Iname").Value
                            End If

                            cnt = cnt + 1
                            ' Parameter cells must use the same count source as the headings built
                            ' above; otherwise quantity and the cells after it shift under the
                            ' wrong headings. With 2 parameters: P1 at 5, P2 at 6, Qty at 7, Unit
                            ' at 8, Price at 9, Amount at 10, and footer totals land at 7 and 10.
                            If ((ReportFilters(0) = "ALL") Or (ReportFilters(0) = "SELECTED")) Then
                                If Invoice.udtInvParameterDet.NumberofParameter = 1 Then
                                    ' MasterParameterCode2Name turns each stored parameter code
                                    ' into the name shown in the cell.
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 2 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 3 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 4 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 5 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1

                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p5").Value)
                                    cnt = cnt + 1

                                End If
                            Else
                                ' rc still points at the configuration row whose headings were
                                ' added for this pass, so the count matches the columns.
                                If rc.Fields("numberofparameter").Value = 1 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 2 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 3 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 4 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 5 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1

                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p5").Value)
                                    cnt = cnt + 1

                                End If
                            End If
                            ' Quantity, unit, price and amount are handled as in the plain
                            ' listing, except that cnt now starts after the parameter cells.
                            If rcFindUseBook.Fields("v1").Value < 0 Then
                                str(cnt) = FormatDecimal((rcFindUseBook.Fields("v1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v1").Value * -1), 2)
                                cnt = cnt + 1
                                If IsDBNull(rcFindUseBook.Fields("unit").Value) = False Then
                                    str(cnt) = rcFindUseBook.Fields("unit").Value
                                End If
                                cnt = cnt + 1
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value / (rcFindUseBook.Fields("v1").Value * -1), 2)
                                cnt = cnt + 1
                            Else
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v1").Value), 2)
                                cnt = cnt + 1
                                If IsDBNull(rcFindUseBook.Fields("unit").Value) = False Then
                                    str(cnt) = rcFindUseBook.Fields("unit").Value
                                End If

                                cnt = cnt + 1
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value / rcFindUseBook.Fields("v1").Value, 2)
                                cnt = cnt + 1
                            End If
                            ' Amount is totalled at its own column index, which moves with the
                            ' parameter count.
                            If ReportFilters(7) = "Y" Then
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v151").Value), 2)
                                cnt = cnt + 1
                            End If
                        Else
                            ' A continuation line of the same voucher: voucher cells stay blank,
                            ' and item and parameter cells are filled as on the first line.
                            str(0) = ""
                            str(1) = ""
                            str(2) = ""
                            str(3) = ""
                            cnt = 4
                            If IsDBNull(rcFindUseBook.Fields("Iname").Value) = False Then
                                str(cnt) = rcFindUseBook.Fields("Iname").Value
                            End If

                            cnt = cnt + 1
                            ' The count source here must also match the headings for the current
                            ' pass.
                            If ((ReportFilters(0) = "ALL") Or (ReportFilters(0) = "SELECTED")) Then


                                If Invoice.udtInvParameterDet.NumberofParameter = 1 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 2 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 3 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 4 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1
                                ElseIf Invoice.udtInvParameterDet.NumberofParameter = 5 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1

                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p5").Value)
                                    cnt = cnt + 1

                                End If
                            Else
                                If rc.Fields("numberofparameter").Value = 1 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 2 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 3 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 4 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1
                                ElseIf rc.Fields("numberofparameter").Value = 5 Then
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p1").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p2").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p3").Value)
                                    cnt = cnt + 1
                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p4").Value)
                                    cnt = cnt + 1

                                    str(cnt) = objMastService.MasterParameterCode2Name(rcFindUseBook.Fields("p5").Value)
                                    cnt = cnt + 1

                                End If
                            End If
                            ' Negative quantities are shown and totalled as positive here too.
                            If rcFindUseBook.Fields("v1").Value < 0 Then
                                str(cnt) = FormatDecimal((rcFindUseBook.Fields("v1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v1").Value * -1), 2)
                                cnt = cnt + 1
                                If IsDBNull(rcFindUseBook.Fields("unit").Value) = False Then
                                    str(cnt) = rcFindUseBook.Fields("unit").Value
                                End If
                                cnt = cnt + 1
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value / (rcFindUseBook.Fields("v1").Value * -1), 2)
                                cnt = cnt + 1
                            Else
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v1").Value), 2)
                                cnt = cnt + 1
                                If IsDBNull(rcFindUseBook.Fields("unit").Value) = False Then
                                    str(cnt) = rcFindUseBook.Fields("unit").Value
                                End If
                                cnt = cnt + 1
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value / rcFindUseBook.Fields("v1").Value, 2)
                                cnt = cnt + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                str(cnt) = FormatDecimal(rcFindUseBook.Fields("v151").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatDecimal(CDbl(Throw_Total_Footer(cnt)) + CDbl(rcFindUseBook.Fields("v151").Value), 2)
                                cnt = cnt + 1
                            End If
                        End If
                        ' Stored after the row is built, for the comparison on the next record.
                        prev_no = rcFindUseBook.Fields("vchcode").Value
                        Dim lvitem As System.Windows.Forms.ListViewItem
                        lvitem = New System.Windows.Forms.ListViewItem(str)
                        ' Tag uses the series alias from the subquery and keeps the same
                        ' "vchcode;series;vchtype;" layout as the plain listing.
                        lvitem.Tag = rcFindUseBook.Fields("Vchcode").Value & ";" & rcFindUseBook.Fields("series").Value & ";" & rcFindUseBook.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvitem)
                        rcFindUseBook.MoveNext()
                    Loop
                    ' The detail recordset is closed before moving to the next configuration row,
                    ' which starts another column set and detail query.
                    rcFindUseBook.Close()
                    rc.MoveNext()
                Loop
                ' Reached after every configuration row has been processed; an abort leaves
                ' through the jump instead.
                rc.Close()
            End If
        End If
        End If
' Reached after a completed or aborted build and after a cancel call. Both AppGlobals flags are
' set to True here and this method never clears reportAbort, so it must be reset elsewhere before
' the next build, or its loops end at their first record.
ReportDone:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden on every exit, and DoEvents lets pending window messages run so the
        ' change is painted.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


  
End Class
