' Fills a details-view ListView with pending sale-challan lines for one account and one item. The
' item's parameter configuration is read first and decides the column set: optional
' material-centre, parameter, price and amount columns sit around a fixed core. One large SQL text
' is then built from the positional entries of ReportFilters and run through QueryExecutor. Each
' result row becomes one ListViewItem whose cells follow the same column order, while quantity and
' amount totals build up in Throw_Total_Footer at the matching column index. Every path that does
' not throw ends at exitpoint, which raises the shared AppGlobals flags and hides the progress
' bar.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 "Y" for material-centre columns, 2 the
    ''' name matched against party name/alias and resolved as a material-centre code, 3 series name
    ''' or "--All Series--", 4 and 5 the date range, 6 a master1 column spliced into the item-name
    ''' subselect, 7 item name, 8 "Y" for price/amount, 9 the refcode, 10 to 14 the five parameter
    ''' filters. Parameters are ByRef, so the caller sees changes to ReportReload, the footer array
    ''' and the labels.
    ''' </summary>
    Public Sub loadSaleChallanItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of result rows read so far, used only to drive the progress bar.
        Dim ReportRowNo As Integer
        ' Reload guard: when the refresh box is ticked and a previous call has already set
        ' ReportReload, the method builds nothing and only runs the same shutdown steps as
        ' exitpoint. A later call with the box ticked keeps returning here until the caller sets
        ' ReportReload back to False.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo exitpoint
        End If
        ' Marks the report as loaded so the guard above catches the next refresh call.
        ReportReload = True
        LableHading.Text = "Pending Sale Challan Report - Details with Parameters"
        ' Both rows and columns are cleared because the column set is rebuilt from the parameter
        ' configuration on every load.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Clears the header and footer labels and the footer totals array before any new totals
        ' are added to it.
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim ds As ADODB.Recordset
        Dim dd As ADODB.Recordset
        Dim ColIndex As Object
        Dim udtMasterParameter As MasterConfig.udtMasterItemGrp
        ' Nested lookups: the item name in ReportFilters(7) is turned into a master code, then
        ' into a parameter-group code, and that group's settings are loaded. Its
        ' ParameterConfigType chooses both the parameterconfig query below and the group code used
        ' to resolve parameter filter names.
        udtMasterParameter = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(7), 6, 0)))
        Dim Qry As String
        ' Type 0 reads the parameterconfig row stored under group code -1; any other type reads
        ' the row stored under the parent group of the selected item's master1 record.
        If udtMasterParameter.ParameterConfigType = 0 Then
            Qry = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            Qry = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")"
        End If
        dd = New ADODB.Recordset
        ' dd holds the parameter configuration, giving the parameter count and the p1 to p5
        ' captions. It stays open for the whole report, because the row loop below reads
        ' numberofparameter from it again.
        dd = QueryExecutor.RunSqlQueryReturn(Qry, 1)
        ' The report is built once per configuration row. When no row is found the loop body never
        ' runs, so the list keeps no columns and headers 2 to 5 stay cleared, even though the
        ' heading text is already set.
        Do While Not dd.EOF
            ' The first five columns are fixed and always take cell indices 0 to 4 in
            ' Tmp_List_Item.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' The material-centre column is optional and, when present, takes index 5 and shifts
            ' every later column one place to the right.
            If ReportFilters(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' Adds one caption per configured parameter, up to five, each showing its p-caption in
            ' brackets; a numberofparameter outside 1 to 5 adds no parameter column.
            If dd.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & dd.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf dd.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & dd.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & dd.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf dd.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & dd.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & dd.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & dd.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf dd.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & dd.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & dd.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & dd.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & dd.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf dd.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & dd.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & dd.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & dd.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & dd.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & dd.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' The two quantity columns are filled from a single qty1 value: a non-negative qty1
            ' goes under "Challan Qty." and a negative one goes, sign removed, under "Adj. Qty.".
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' Price and Amount appear only when ReportFilters(8) is "Y"; only the Amount column
            ' receives a footer total.
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim Tmp_List_Item() As String = Nothing
            ' ReDim takes an upper bound, so the array gets one slot more than there are columns.
            ' For example, 5 fixed + material centre + 2 parameters + 3 quantity/unit + 2 price
            ' columns = 13 columns give 14 slots, indices 0 to 13.
            ReDim Tmp_List_Item(MastList.Columns.Count)
            Dim Tmp_WhereCondition As String
            Dim Tmp_QryCondition As String
            Dim TmpParaCode As Integer
            Dim TmpParGrpCode As Long
            Dim Tmp_List_Item_Cnt As Integer
            Dim List_Item As ListViewItem
            ' Both counters restart for each configuration row. Tmp_WhereCondition is later
            ' appended to by both halves of the union without being reset in between.
            Tmp_List_Item_Cnt = 0
            Tmp_WhereCondition = ""
            ' Two near-identical query shapes follow. The "Y" branch adds the mccode and mcname
            ' columns and restricts every sum by material centre; the other branch leaves material
            ' centre out altogether.
            If ReportFilters(1) = "Y" Then
                ' First half of the union: a derived table over vchitemref, with correlated
                ' subselects for series, party name and material-centre name. The item-name
                ' subselect selects whatever master1 column ReportFilters(6) names, so that entry
                ' must be a valid column name.
                Tmp_QryCondition = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' In this half opqty is a constant 0. qty1 sums Mainqty over method-1 lines with
                ' vchtype 11 that share this row's refcode, item and all five parameter values and
                ' carry the party, material-centre and item codes resolved from the filters.
                Tmp_QryCondition = Tmp_QryCondition & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                ' Both date bounds are inclusive, and every subselect repeats the same range, so
                ' quantities outside the report period never count.
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " )as qty1,"
                ' The unit is the name of the master1 record whose code equals the v1 value on the
                ' item's own master1 record.
                Tmp_QryCondition = Tmp_QryCondition & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt sums the amount field over exactly the same line set as qty1, so price = amt
                ' / qty1 later gives an average rate for those lines.
                Tmp_QryCondition = Tmp_QryCondition & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as amt "
                ' The outer rows are method-1 lines of the single reference given in
                ' ReportFilters(9). CLng throws before any SQL runs if that entry is not numeric.
                Tmp_QryCondition = Tmp_QryCondition & "  from vchitemref where method=1 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                Tmp_QryCondition = Tmp_QryCondition & " and dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                ' The party restriction matches master1 name or alias against ReportFilters(2),
                ' doubling apostrophes so the literal stays intact. The mccode restriction
                ' resolves the same ReportFilters(2) entry.
                Tmp_QryCondition = Tmp_QryCondition & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                ' Parameter filters resolve each non-empty name with group code -1 when the
                ' configuration type is 0, and with the item's own parameter group otherwise.
                If udtMasterParameter.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ' A returned code of 0 means no parameter record was matched, so the
                        ' column is compared with the typed text itself. Any other code is
                        ' compared with the marker prefix followed by the code; a name resolving
                        ' to 42 gives " and para1 = '@#@#@#42'".
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If TmpParaCode = 0 Then
                            ' The raw text goes into the SQL literal unchanged; apostrophes are
                            ' not doubled on this path.
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' The same resolution is applied to parameter 2 with index 2; each of the five
                    ' filters is independent, so any combination of them can be set.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 filter, resolved with index 3 and the shared group code -1.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 filter, resolved with index 4.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 filter, resolved with index 5.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                Else
                    ' Recomputes the parameter-group code of the selected item, the same value
                    ' that chose the configuration at the top, and passes it to every name lookup
                    ' below.
                    TmpParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(7), 6, 0))
                    ' Parameter 1 filter within the item's group; the code-0 fallback to raw text
                    ' works the same way as in the type-0 path.
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 filter within the item's group.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 filter within the item's group.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 filter within the item's group.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 filter within the item's group.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                End If
                ' A specific series limits rows to vouchers whose tran1 series code matches the
                ' resolved name; the "--All Series--" entry adds no restriction, so the else
                ' branch leaves the text unchanged.
                If ReportFilters(3) <> "--All Series--" Then
                    Tmp_QryCondition = Tmp_QryCondition & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                Else
                    Tmp_QryCondition = Tmp_QryCondition
                End If
                ' The order of the SQL text is: base WHERE, series clause, parameter clauses, then
                ' GROUP BY. Grouping on every plain column folds vchitemref lines that agree on
                ' voucher, date, item, party, reference, material centre and all five parameters
                ' into one row.
                Tmp_QryCondition = Tmp_QryCondition & Tmp_WhereCondition & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                ' UNION ALL keeps both halves whole with no duplicate removal; both select lists
                ' have the same columns in the same order: base columns, series, pname, Iname,
                ' mcname, opqty, qty1, unit, amt.
                Tmp_QryCondition = Tmp_QryCondition & " union all "

                ' Second half: the same derived-table shape over method-2 lines, so each row lines
                ' up column by column with the first half.
                Tmp_QryCondition = Tmp_QryCondition & " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' Here opqty carries the method-1 Mainqty total, the same sum the first half shows
                ' as qty1, so the price step can divide by it.
                Tmp_QryCondition = Tmp_QryCondition & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " )as opqty,"
                ' qty1 in this half sums method-2 Mainqty within the same voucher only (ip.vchcode
                ' matches), with no vchtype 11 restriction. Its sign decides which quantity column
                ' the row fills.
                Tmp_QryCondition = Tmp_QryCondition & "(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as qty1,"
                Tmp_QryCondition = Tmp_QryCondition & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt again totals method-1 amounts, so prices on method-2 rows are worked out
                ' from method-1 figures.
                Tmp_QryCondition = Tmp_QryCondition & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as amt "
                ' Outer rows of this half are method-2 lines of the same reference, date range,
                ' party and material centre as the first half.
                Tmp_QryCondition = Tmp_QryCondition & "  from vchitemref where method=2 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                Tmp_QryCondition = Tmp_QryCondition & " and dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""

                ' Tmp_WhereCondition still holds the first half's clauses, so each set filter
                ' reaches this half twice. For example, " and para1 = 'X' and para1 = 'X'";
                ' repeating an ANDed test leaves the selection the same.
                If udtMasterParameter.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause for the second half, resolved the same way as before.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause for the second half.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause for the second half.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause for the second half.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                Else
                    ' Same parameter-group code as the first half, looked up again for the second.
                    TmpParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(7), 6, 0))
                    ' Parameter 1 clause within the item's group, second half.
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause within the item's group, second half.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause within the item's group, second half.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause within the item's group, second half.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause within the item's group, second half.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                End If
                ' The series restriction is repeated so the method-2 half covers the same
                ' vouchers.
                If ReportFilters(3) <> "--All Series--" Then
                    Tmp_QryCondition = Tmp_QryCondition & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                Else
                    Tmp_QryCondition = Tmp_QryCondition
                End If
                ' The ORDER BY follows the last derived table and so sorts the whole union: by
                ' date, then voucher number, then refcode. Method-1 and method-2 rows of one
                ' voucher therefore sit together.
                Tmp_QryCondition = Tmp_QryCondition & Tmp_WhereCondition & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"

            Else
                ' Without material centres the select list drops mccode and mcname, and neither
                ' GROUP BY nor any subselect mentions mccode, so totals cover every material
                ' centre.
                Tmp_QryCondition = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                ' Same first-half quantity rule as the material-centre branch: opqty 0, and qty1
                ' is the method-1 vchtype-11 Mainqty sum for the matching reference, item and
                ' parameters.
                Tmp_QryCondition = Tmp_QryCondition & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " )as qty1,"
                ' Unit name lookup, identical to the material-centre branch.
                Tmp_QryCondition = Tmp_QryCondition & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' Method-1 amount total, matching qty1's line set, used later for the price.
                Tmp_QryCondition = Tmp_QryCondition & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as amt "
                ' Method-1 lines of the chosen reference within the inclusive date range.
                Tmp_QryCondition = Tmp_QryCondition & "  from vchitemref where method=1 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                Tmp_QryCondition = Tmp_QryCondition & " and dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                ' Only the party restriction applies here; no material-centre condition follows.
                Tmp_QryCondition = Tmp_QryCondition & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
                ' Parameter clauses for the first half, type-0 path.
                If udtMasterParameter.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause, type-0 path.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause, type-0 path.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause, type-0 path.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause, type-0 path.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                Else
                    ' Item's parameter group for the grouped path of the first half.
                    TmpParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(7), 6, 0))
                    ' Parameter 1 clause within the item's group.
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause within the item's group.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause within the item's group.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause within the item's group.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause within the item's group.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                End If
                ' Series restriction for the first half without material centres.
                If ReportFilters(3) <> "--All Series--" Then
                    Tmp_QryCondition = Tmp_QryCondition & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                Else
                    Tmp_QryCondition = Tmp_QryCondition
                End If
                ' GROUP BY omits mccode because this select list has no mccode column.
                Tmp_QryCondition = Tmp_QryCondition & Tmp_WhereCondition & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                ' Joins the method-1 half and the method-2 half as before.
                Tmp_QryCondition = Tmp_QryCondition & " union all "

                ' Second half without material centres; the column order still matches the first
                ' half.
                Tmp_QryCondition = Tmp_QryCondition & " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                ' opqty holds the method-1 Mainqty total for this reference, item and parameter
                ' set.
                Tmp_QryCondition = Tmp_QryCondition & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " )as opqty,"
                ' qty1 holds the method-2 Mainqty total within this voucher.
                Tmp_QryCondition = Tmp_QryCondition & "(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as qty1,"
                Tmp_QryCondition = Tmp_QryCondition & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt is again the method-1 amount total.
                Tmp_QryCondition = Tmp_QryCondition & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                Tmp_QryCondition = Tmp_QryCondition & " and ip.dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                Tmp_QryCondition = Tmp_QryCondition & " ) as amt "
                ' Method-2 lines of the same reference and date range.
                Tmp_QryCondition = Tmp_QryCondition & "  from vchitemref where method=2 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                Tmp_QryCondition = Tmp_QryCondition & " and dated>=" & SqlDateString(CDate(ReportFilters(4)), 0, False) & " and dated<=" & SqlDateString(CDate(ReportFilters(5)), 0, False)
                ' Party restriction only, as in the first half of this branch.
                Tmp_QryCondition = Tmp_QryCondition & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
                ' The parameter clauses are appended again to the uncleared condition text, so
                ' each one appears twice in this half.
                If udtMasterParameter.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause, second half, type-0 path.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause, second half, type-0 path.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause, second half, type-0 path.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause, second half, type-0 path.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                Else
                    ' Item's parameter group, second half.
                    TmpParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(7), 6, 0))
                    ' Parameter 1 clause within the group, second half.
                    If ReportFilters(10) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para1 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 2 clause within the group, second half.
                    If ReportFilters(11) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para2 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 3 clause within the group, second half.
                    If ReportFilters(12) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para3 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 4 clause within the group, second half.
                    If ReportFilters(13) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para4 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                    ' Parameter 5 clause within the group, second half.
                    If ReportFilters(14) <> "" Then
                        TmpParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, TmpParGrpCode)
                        If TmpParaCode = 0 Then
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            Tmp_WhereCondition = Tmp_WhereCondition & " and para5 = '@#@#@#" & TmpParaCode & "'"
                        End If
                    End If
                End If
                ' Series restriction for the second half without material centres.
                If ReportFilters(3) <> "--All Series--" Then
                    Tmp_QryCondition = Tmp_QryCondition & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                Else
                    Tmp_QryCondition = Tmp_QryCondition
                End If
                ' The final ORDER BY sorts the combined rows by date, voucher number and refcode.
                Tmp_QryCondition = Tmp_QryCondition & Tmp_WhereCondition & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
            End If
            ' Labels and footer totals are cleared again here, after the SQL is built and before
            ' any row adds to the totals.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters(7)
            ' Header 4 passes the raw parameter filter texts through MasterParameterCode2Name;
            ' empty filters are passed through as they are.
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ""
            ' The company date setting picks DisplayDate2 or a fixed dd-MM-yyyy layout; the same
            ' choice is repeated for each row's date cell below.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType Then
                Lbl_Header5.Text = "From : " & DisplayDate2(CDate(ReportFilters(4))) & " To : " & DisplayDate2(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            ds = New ADODB.Recordset
            ' The result set ds drives every list row; each row's sums are already worked out in
            ' SQL, so the loop only formats and totals.
            ds = QueryExecutor.RunSqlQueryReturn(Tmp_QryCondition, 1)
            ReportRowNo = 1
            ' One ListViewItem per result row, in the ORDER BY sequence.
            Do While Not ds.EOF
                ' Checked once per row, so an abort leaves the rows already added in the list and
                ' jumps straight to exitpoint.
                If AppGlobals.reportAbort = True Then GoTo exitpoint
                ' Percent done uses the count before it is incremented, so the first row already
                ' shows progress. With 3 rows the values are 33.3, 66.7 and 100, converted to
                ' whole numbers on assignment.
                PrgressBar.Value = (ReportRowNo / ds.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1
                ' Blanks every column slot so no value carries over from the previous row; the
                ' extra slot past the last column is not touched.
                For ColIndex = 0 To MastList.Columns.Count - 1
                    Tmp_List_Item(ColIndex) = ""
                Next
                ' Cell 0 is the date, formatted the same way as the header dates.
                If AppGlobals.Comp_CompanyDateType = CompanyDateType Then
                    Tmp_List_Item(0) = DisplayDate2(ds.Fields("dated").Value)
                Else
                    Tmp_List_Item(0) = Format(ds.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ' Cells 1 to 3 hold the trimmed voucher number, the short name for the voucher
                ' type code, and the party name.
                Tmp_List_Item(1) = Trim(ds.Fields("vchno").Value)
                Tmp_List_Item(2) = MasterData.Vchtype2ShortName(ds.Fields("vchtype").Value)
                Tmp_List_Item(3) = ds.Fields("pname").Value
                ' From the item cell onward the index is a running counter, because the optional
                ' material-centre and parameter columns shift every later position.
                Tmp_List_Item_Cnt = 4
                Tmp_List_Item(Tmp_List_Item_Cnt) = ds.Fields("Iname").Value
                Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                If ReportFilters(1) = "Y" Then
                    ' A null material-centre name shows as an empty cell, so the column still
                    ' stays aligned.
                    If IsDBNull(ds.Fields("mcname").Value) = True Then
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ""
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    Else
                        Tmp_List_Item(Tmp_List_Item_Cnt) = CStr(ds.Fields("mcname").Value)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    End If
                End If
                ' The parameter count comes from the same dd row that created the parameter
                ' columns, so the cells match the headers; the values are read from para1, para2
                ' and so on of the result row.
                For ParaNo As Integer = 1 To dd.Fields("numberofparameter").Value
                    Tmp_List_Item(Tmp_List_Item_Cnt) = ds.Fields("para" & ParaNo).Value
                    Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                Next
                ' A null qty1 leaves both quantity cells blank and adds nothing to either total.
                If IsDBNull(ds.Fields("qty1").Value) = False Then
                    ' Non-negative qty1 fills "Challan Qty." For example, 12.5 puts 12.5 in that
                    ' column and adds 12.5 to its footer slot, and the "Adj. Qty." cell is left
                    ' blank.
                    If ds.Fields("qty1").Value >= 0 Then
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("qty1").Value, 2)
                        ' An empty footer slot is set to 0 first so CDbl has a number to add to;
                        ' every total uses this same step.
                        If Len(Trim(Throw_Total_Footer(Tmp_List_Item_Cnt))) = 0 Then Throw_Total_Footer(Tmp_List_Item_Cnt) = 0
                        ' Footer totals are kept as strings in the slot that matches the column
                        ' index and are passed through ground with 2 after each addition.
                        Throw_Total_Footer(Tmp_List_Item_Cnt) = ground(CDbl(Throw_Total_Footer(Tmp_List_Item_Cnt)) + CDbl(ds.Fields("qty1").Value), 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    Else
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ""
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    End If
                    ' Negative qty1 fills "Adj. Qty." with the sign removed: -4 shows as 4 and
                    ' adds 4 to that column's footer, while the challan cell before it was left
                    ' blank.
                    If ds.Fields("qty1").Value < 0 Then
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Tmp_List_Item_Cnt))) = 0 Then Throw_Total_Footer(Tmp_List_Item_Cnt) = 0
                        Throw_Total_Footer(Tmp_List_Item_Cnt) = ground(CDbl(Throw_Total_Footer(Tmp_List_Item_Cnt)) + CDbl(ds.Fields("qty1").Value * -1), 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    Else
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ""
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    End If
                Else
                    ' Both quantity cells are consumed so the unit cell still falls in the right
                    ' column.
                    Tmp_List_Item(Tmp_List_Item_Cnt) = CStr("")
                    Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    Tmp_List_Item(Tmp_List_Item_Cnt) = ""
                    Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                End If
                ' The unit cell directly follows the two quantity cells.
                Tmp_List_Item(Tmp_List_Item_Cnt) = ds.Fields("unit").Value
                Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1

                ' Price and Amount are filled only when their columns were added, keeping cells
                ' and headers in step.
                If ReportFilters(8) = "Y" Then
                    If ds.Fields("qty1").Value < 0 Then
                        ' For a negative qty1 the rate comes from the method-1 totals: amt 1500
                        ' with opqty 30 gives a price of 50. With qty1 = -4 the amount is 50 × 4 =
                        ' 200, and 200 is added to the Amount footer.
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("amt").Value / ds.Fields("opqty").Value, 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("amt").Value / ds.Fields("opqty").Value * (ds.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Tmp_List_Item_Cnt))) = 0 Then Throw_Total_Footer(Tmp_List_Item_Cnt) = 0
                        Throw_Total_Footer(Tmp_List_Item_Cnt) = ground(CDbl(Throw_Total_Footer(Tmp_List_Item_Cnt)) + CDbl(ds.Fields("amt").Value / ds.Fields("opqty").Value * (ds.Fields("qty1").Value * -1)), 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    Else
                        ' For a non-negative qty1 the rate is amt / qty1, so amt 1500 over qty1 30
                        ' gives 50. The amount cell shows amt itself, 1500, and that is added to
                        ' the footer; the price column is never totalled.
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("amt").Value / ds.Fields("qty1").Value, 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                        Tmp_List_Item(Tmp_List_Item_Cnt) = ground(ds.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Tmp_List_Item_Cnt))) = 0 Then Throw_Total_Footer(Tmp_List_Item_Cnt) = 0
                        Throw_Total_Footer(Tmp_List_Item_Cnt) = ground(CDbl(Throw_Total_Footer(Tmp_List_Item_Cnt)) + CDbl(ds.Fields("amt").Value), 2)
                        Tmp_List_Item_Cnt = Tmp_List_Item_Cnt + 1
                    End If
                End If
                ' The first slot becomes the item text and the remaining slots become its
                ' subitems, in column order.
                List_Item = New ListViewItem(Tmp_List_Item)
                ' The tag packs voucher code, series code and voucher type as semicolon-separated
                ' text with a trailing semicolon, for example "1203;5;9;".
                List_Item.Tag = ds.Fields("Vchcode").Value & ";" & ds.Fields("series").Value & ";" & ds.Fields("vchtype").Value & ";"
                MastList.Items.Add(List_Item)
                ' Advances ds; the loop ends at EOF.
                ds.MoveNext()
            Loop
            ' Moves to the next configuration row; each further row repeats the column setup,
            ' query and fill.
            dd.MoveNext()
        Loop
' Common exit for normal completion, abort and the reload guard. It raises both AppGlobals flags,
' hides the progress bar and lets pending UI messages run so the final state repaints. The method
' never sets reportAbort to False itself, so the row loop only reads rows when something else has
' cleared that flag before the call.
exitpoint:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
