' Builds a group closing-stock report into a ListView, one level below a chosen group. It reads
' the filters, sets up the columns and the header labels, then looks up the chosen group's master
' row. For each child row whose mastertype is 5, it adds one green summary row. For each child row
' whose mastertype is 6, it adds one row per item name, totalled from separate SQL queries that
' are combined with UNION ALL. Each row's Tag holds a semicolon-joined key for drill-down. The
' shared AppGlobals flags and the ReportReload/RefreshReport pair decide whether the call builds
' the report or only stops a running one.
Partial Public Class MixReport
    Public Sub loadGroupClsstk1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                             ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                             ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                             ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                             ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                             ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const dbtype As String = CompanyDateTypeAD
        Dim rowpos As Long

        ' When both the refresh box is checked and a report is already marked as loaded, the call
        ' only raises the skip and abort flags and hides the progress bar; otherwise it marks the
        ' report loaded and rebuilds it from scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True 'To Skip the Action Process
            AppGlobals.reportAbort = True 'To Abort the Running Report Or stop Processing Process
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Group Closing Stock"
            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()
            ' Labels are filled before the header texts below are set, so those assignments
            ' overwrite whatever this call put in Lbl_Header4 and Lbl_Header5.
            call_FillLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, _
                            Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Group/Item", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
            ' The Amount column exists only when ReportFilters(7) is "Y"; arr(4) is still filled
            ' every time, but without the column that subitem is never displayed.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Range_Selection("GroupClsstk1", MastList)
            Lbl_Header4.Text = "Group : - " & ReportFilters(1)
            ' When the company date type equals the dbtype constant, the date is formatted by
            ' FormatCompanyDate; otherwise ReportFilters(0) must parse with CDate and is shown as
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = dbtype Then
                Lbl_Header5.Text = "Report Date As On : " & FormatCompanyDate(ReportFilters(0))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format$(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If

            ' Single quotes are doubled so the name can sit inside the quoted SQL literals below,
            ' e.g. O'Neil becomes O''Neil; it is compared against both name and alias.
            Dim filterName As String = Replace(CStr(ReportFilters(4) & ""), "'", "''")

            ' Seven slots are declared, but only indexes 0 to 4 are filled; the rest stay Nothing
            ' and become empty subitems.
            Dim arr(6) As String
            Dim mt1name As Double
            Dim incvallistitem As ListViewItem
            Dim sql As String = ""
            ' The outer query picks the master row whose code matches the group name in
            ' ReportFilters(1); its children are read in the inner loop.
            sql = "select code , name from master1 where mastertype in (5,6) and code=" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 5, 0) & " order by name"
            Dim Master1Rs As New ADODB.Recordset
            Master1Rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            rowpos = 1
            Do While Not Master1Rs.EOF
                ' The abort flag is only checked once per outer row, and this branch never clears
                ' it, so it must be False on entry or the loop ends before adding any row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' Progress is rowpos as a percentage of the outer record count, e.g. rowpos 2 of 4
                ' gives 50.
                PrgressBar.Value = (rowpos / (Master1Rs.RecordCount) * 100)
                rowpos = rowpos + 1
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                Dim qty1 As Double = 0
                Dim amt1 As Double = 0
                Dim uname As String
                sql = "select code, name, mastertype from master1 where mastertype in (5,6) and parentgrp=" & Master1Rs.Fields("code").Value & " order by name"
                Dim group As New ADODB.Recordset
                group = QueryExecutor.RunSqlQueryReturn(sql, 1)
                rowpos = 1
                Do While Not group.EOF
                    If group.Fields("mastertype").Value = 5 Then
                        ' Both quantity and amount are summed in two parts joined by UNION ALL:
                        ' the opening rows from masteropnitem (v1, v4) and the tran2 rows (v1,
                        ' v19). The outer select then adds those two part-sums into one qty and
                        ' amount.
                        sql = "select sum(v) as qty,sum(amt) as amount from(select sum(v1) as v,sum(v4) as amt from masteropnitem where mastercode1 in(select code from master1 where parentgrp in (" & q(group.Fields("name").Value) & "-1))"
                        If ReportFilters(3) = "ALL" Then
                        Else
                            sql = sql & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "'))"
                        End If
                        sql = sql & " union all"
                        sql = sql & " select sum(v1) as v ,sum(v19) as amt from tran2 where mastercode1 in(select code from master1 where parentgrp in (" & q(group.Fields("name").Value) & "-1) "
                        ' Only the tran2 part is limited to dates on or before the report date;
                        ' the opening rows are counted regardless of date.
                        sql = sql & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                        sql = sql & " )"
                        If ReportFilters(3) = "ALL" Then
                            sql = sql & ") as m"
                        Else
                            ' When a filter name is given, the same mastercode2 restriction is
                            ' added to the tran2 part, just before the derived table is closed and
                            ' aliased as m.
                            sql = sql & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "'))) as m"
                        End If
                        Dim itemrs As New ADODB.Recordset
                        itemrs = QueryExecutor.RunSqlQueryReturn(sql, 1)
                        rowpos = 1
                        ' The aggregate returns a single row, and a SUM over no rows gives NULL,
                        ' so each NULL is turned into 0. The else branch covers an empty result
                        ' the same way.
                        If itemrs.RecordCount > 0 Then
                            Do While Not itemrs.EOF
                                If IsDBNull(itemrs.Fields("qty").Value) = True Then
                                    qty1 = 0
                                Else
                                    qty1 = itemrs.Fields("qty").Value
                                End If
                                If IsDBNull(itemrs.Fields("amount").Value) = True Then
                                    amt1 = 0
                                Else
                                    amt1 = itemrs.Fields("amount").Value
                                End If
                                uname = "unit"
                                itemrs.MoveNext()
                            Loop
                        Else
                            qty1 = 0
                            amt1 = 0
                            uname = "unit"
                        End If
                        ' The name is written only when this row's code differs from the previous
                        ' summary row's code; mt1name starts at 0, so the first summary row always
                        ' shows its name.
                        If mt1name <> group.Fields("code").Value Then
                            arr(0) = group.Fields("name").Value
                        Else
                            arr(0) = ""
                        End If
                        mt1name = group.Fields("code").Value
                        arr(1) = "Units"
                        arr(2) = round(qty1, 2)
                        arr(3) = uname
                        arr(4) = round(amt1, 2)
                        incvallistitem = New ListViewItem((arr))
                        incvallistitem.ForeColor = Color.Green
                        ' The Tag joins the report key, date, group name and filters 2 to 7 in a
                        ' fixed semicolon order; whatever splits it must use the same positions.
                        incvallistitem.Tag = "GroupClsstk;" & ReportFilters(0) & ";" & group.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" 'Item
                        MastList.Items.Add(incvallistitem)
                    Else
                        Dim isql As String
                        ' The two forms differ only in the extra v45<>4 condition, which drops
                        ' items with that value when ReportFilters(2) is not "N".
                        If ReportFilters(2) = "N" Then
                            isql = "select parentgrp,code"
                            isql = isql & " ,(select name from master1 as v where v.code in(select mastercode1 from masteropnitem as m where m.mastercode1=master1.code)) as Iname"
                            isql = isql & " ,(select name from master1 as v where v.code in(select v1 from master1 as a where a.code=master1.code)) as unit"
                            ' The child code is reused as the key, so this returns that one row
                            ' only if it is itself mastertype 6; its unit column feeds arr(3)
                            ' below.
                            isql = isql & " FROM master1 WHERE code in (" & group.Fields("code").Value & ") and mastertype=6"
                            isql = isql & "  group by parentgrp,code"

                        Else
                            isql = "select parentgrp,code"
                            isql = isql & " ,(select name from master1 as v where v.code in(select mastercode1 from masteropnitem as m where m.mastercode1=master1.code)) as Iname"
                            isql = isql & " ,(select name from master1 as v where v.code in(select v1 from master1 as a where a.code=master1.code)) as unit"
                            isql = isql & " FROM master1 WHERE code in (" & group.Fields("code").Value & ") and mastertype=6 and v45<>4"
                            isql = isql & "  group by parentgrp,code"
                        End If

                        Dim isrs As New ADODB.Recordset
                        isrs = QueryExecutor.RunSqlQueryReturn(isql, 1)
                        rowpos = 1
                        Dim sql2 As String
                        Do While Not isrs.EOF
                            ' With "N", stock is opening plus tran2 v1/v19. Otherwise a third
                            ' source is added, and tran2 contributes v145/v151 instead.
                            If ReportFilters(2) = "N" Then
                                ' Each part selects the item's name as Iname, so grouping the
                                ' combined rows by Iname gives one total row per item name.
                                sql2 = "select sum(v) as qty,sum(amt) as amount,Iname from(select sum(v1) as v,sum(v4) as amt,(select name from master1 where master1.code=" & isrs.Fields("code").Value & ")as Iname from masteropnitem where mastercode1 in(select code from master1 where code=" & isrs.Fields("code").Value & ")"
                                If ReportFilters(3) = "ALL" Then
                                Else
                                    sql2 = sql2 & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "'))"
                                End If
                                sql2 = sql2 & " union all"
                                sql2 = sql2 & " select sum(v1) as v ,sum(v19) as amt,(select name from master1 where master1.code=" & isrs.Fields("code").Value & ")as Iname from tran2 where mastercode1 in(select code from master1 where code=" & isrs.Fields("code").Value & ""
                                If ReportFilters(3) = "ALL" Then
                                    sql2 = sql2 & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                                    sql2 = sql2 & " )) as m group by Iname"
                                Else
                                    sql2 = sql2 & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "')) "
                                    sql2 = sql2 & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                                    sql2 = sql2 & " )) as m group by Iname"
                                End If
                            Else
                                sql2 = "select sum(v) as qty,sum(amt) as amount,Iname from(select sum(v1) as v,sum(v4) as amt,(select name from master1 where master1.code=" & isrs.Fields("code").Value & ")as Iname from masteropnitem where mastercode1 in(select code from master1 where code=" & isrs.Fields("code").Value & ")"
                                If ReportFilters(3) = "ALL" Then
                                Else
                                    sql2 = sql2 & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "'))"
                                End If
                                sql2 = sql2 & " union all"
                                ' The date limit and the filter-name test are both applied to this
                                ' tran2 part. Here the name test is appended after the closing
                                ' parenthesis of the IN subquery, which still puts it in the same
                                ' WHERE clause.
                                sql2 = sql2 & " select sum(v145) as v ,sum(v151) as amt,(select name from master1 where master1.code=" & isrs.Fields("code").Value & ")as Iname from tran2 where mastercode1 in(select code from master1 where code=" & isrs.Fields("code").Value & " "
                                sql2 = sql2 & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                                sql2 = sql2 & " )"
                                If ReportFilters(3) = "ALL" Then
                                Else
                                    sql2 = sql2 & " and  mastercode2 in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "'))"
                                End If
                                sql2 = sql2 & " union all"
                                ' The third source is masterbundle: it is matched on griditemcode,
                                ' summed over mainqty and GrdTag_GrdAmount, and filtered by mccode
                                ' instead of mastercode2.
                                sql2 = sql2 & " select sum(mainqty) as v ,sum(GrdTag_GrdAmount) as amt,(select name from master1 where master1.code=" & isrs.Fields("code").Value & ")as Iname from masterbundle where griditemcode in(select code from master1 where code=" & isrs.Fields("code").Value & ""
                                If ReportFilters(3) = "ALL" Then
                                    sql2 = sql2 & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                                Else
                                    sql2 = sql2 & " and  mccode in (select code from master1 where mastertype=11 and (name='" & filterName & "' or alias='" & filterName & "')) "
                                    sql2 = sql2 & " and dated<= " & CDateFld(CDate(ReportFilters(0)), 0, False) & ""
                                End If
                                sql2 = sql2 & "))as v group by iname"
                            End If

                            Dim itemrs1 As New ADODB.Recordset
                            itemrs1 = QueryExecutor.RunSqlQueryReturn(sql2, 1)
                            rowpos = 1
                            Do While Not itemrs1.EOF
                                arr(0) = itemrs1.Fields("Iname").Value
                                arr(1) = "Item"
                                ' NULL sums become 0 before rounding to two decimals. For example,
                                ' a qty of 12.345 is shown as 12.35 under standard rounding; the 2
                                ' below would apply to amount in the same way.
                                arr(2) = round(IIf(IsDBNull(itemrs1.Fields("qty").Value), 0, itemrs1.Fields("qty").Value), 2)
                                ' The unit comes from the item's master row (its main unit, v1), not from the
                                ' quantity query.
                                arr(3) = isrs.Fields("unit").Value
                                arr(4) = round(IIf(IsDBNull(itemrs1.Fields("amount").Value), 0, itemrs1.Fields("amount").Value), 2)
                                incvallistitem = New ListViewItem((arr))
                                ' Item rows keep the default colour, unlike the green summary
                                ' rows. Their Tag holds a StockLedgerItemWise key made of the item
                                ' name, fixed values and the date, with ReportFilters(7) and
                                ' ReportFilters(2) near the end.
                                incvallistitem.Tag = "StockLedgerItemWise;" & itemrs1.Fields("Iname").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & ReportFilters(0) & ";" & "Name" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(2) & ";" 'Item
                                MastList.Items.Add(incvallistitem)
                                itemrs1.MoveNext()
                            Loop
                            isrs.MoveNext()
                        Loop
                    End If
                    group.MoveNext()
                Loop
                Master1Rs.MoveNext()
            Loop
        End If
        ' This runs after both branches and after an early Exit Do, so the progress bar is always
        ' hidden and both flags are left True when the call returns.
        AppGlobals.tmpentercnt = True 'To Skip the Action Process
        AppGlobals.reportAbort = True 'To Abort the Running Report Or stop Processing Process
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
