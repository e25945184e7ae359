' Builds the pending sale challan report with item parameters into a ListView, reading filter
' values from ReportFilters by position and turning them into one SQL query over vchitemref. The
' item's group configuration picks the parameterconfig rows. Each row read from them adds the
' column set, with P1 to P5 captions, then runs the report query and fills the list, and the
' recordset rsp stays open until that outer loop ends. Each data row splits its quantity by sign
' into the Challan or Adjustment column, adds to per-column totals in Throw_Total_Footer, and tags
' the list item with voucher code, series and type. ReportReload makes a second call with
' RefreshReport checked stop a load instead of starting one, and every path that returns normally
' passes exitproc, which raises the shared flags and hides the progress bar. QuoteItemNameColumn
' bracket-quotes the chosen item name column for the SQL text.
Imports System.Math
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' All arguments are ByRef. ReportReload is written back so the caller sees True once a load
    ''' starts, and Throw_Total_Footer is indexed by column position and receives running totals as
    ''' strings. Filter positions used here: 0 account name, 1 material-centre flag, 2 a name looked
    ''' up as master type 11 and as party name or alias, 3 series, 4 and 5 the date range, 6 item
    ''' name column, 7 item name, 8 price flag, 9 reference code, and 10 to 14 parameter values.
    ''' </summary>
    Public Sub loadSaleChallanParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows read from the report recordset; it is used only for the progress
        ' bar percentage.
        Dim ReportRowNo As Integer
        ' Both conditions must hold to take the stop path. With RefreshReport checked, the first
        ' call sets ReportReload and builds the report, and the next call lands here and only
        ' raises the flags. After End If the same steps run again at exitproc.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' The row loop below reads this shared flag before each record, so setting it here
            ' ends any loop that checks it afterwards.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint after the progress bar is hidden and lets it handle
            ' pending input before control returns.
            Application.DoEvents()
        Else
            ' Set before any work, so that the next call with RefreshReport checked takes the stop
            ' path above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Sale Challan Report - Details with Parameters"

            'List View Refresh
            MastList.Items.Clear()
            ' Columns are cleared as well as items because the column set depends on the parameter
            ' count and on two flags, and these can differ from one run to the next.
            MastList.Columns.Clear()
            MastList.Refresh()

            'Other Accessory Refresh
            loadLblHeadFootDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Only ParameterConfigType is read from this structure. It decides both the
            ' parameterconfig query and the group code passed to the parameter lookups.
            Dim udtparaitem As MasterConfig.udtMasterItemGrp
            ' Looks up the item named in filter 7 as master type 6, takes its parent group code,
            ' and loads that group's settings.
            udtparaitem = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0)))
            Dim paramstr As String = Nothing
            ' Type 0 reads the parameterconfig row stored under item group code -1. Any other type
            ' reads the row for the item's parent group, which a subquery on master1 finds.
            If udtparaitem.ParameterConfigType = 0 Then
                paramstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                paramstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0) & ")"
            End If


            ' rsp's current row supplies numberofparameter twice: for the column captions and
            ' later for how many para values each data row copies. It must therefore stay on that
            ' row until the inner loop ends.
            Dim rsp As New Recordset
            rsp = QueryExecutor.RunSqlQueryReturn(paramstr, 1)
            ' Each parameterconfig row returned repeats the whole build: columns are added, the
            ' query runs and its rows are appended to the same list. If no row comes back, the
            ' list stays with no columns and no items and the method goes straight to exitproc.
            Do While rsp.EOF = False

                ' Fixed leading columns. Their order fixes Drow positions 0 to 4, which are filled
                ' below.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)

                ' The Material Centre column exists only when filter 1 is exactly "Y". The same
                ' test later decides whether an mcname cell is written, which keeps the column and
                ' array positions aligned.
                If ReportFilters.Item(1) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If

                ' A numberofparameter from 1 to 5 adds that many P columns captioned with the
                ' configured names. For example, 2 with p1 Size and p2 Colour gives P1(Size) and
                ' P2(Colour). Any other value adds no P column.
                If rsp.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & rsp!p1.Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsp.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & rsp!p1.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsp!p2.Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsp.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & rsp!p1.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsp!p2.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsp!p3.Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsp.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & rsp!p1.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsp!p2.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsp!p3.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsp!p4.Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsp.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & rsp!p1.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsp!p2.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsp!p3.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsp!p4.Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsp!p5.Value & ")", 100, HorizontalAlignment.Left)
                End If

                ' Challan Qty. takes qty1 when it is zero or above, and Adj. Qty. takes the
                ' negated value when it is below zero, so a row fills at most one of the two.
                MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

                ' Price and Amount exist only when filter 8 is "Y", which matches the test in
                ' front of the price math in the row loop.
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If


                ' Details view with grid lines and full-row selection makes each ListViewItem show
                ' as one table row.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' VB array bounds are inclusive, so Drow has Columns.Count + 1 slots. With 5 fixed
                ' columns, material centre, 2 parameters, the 3 quantity and unit columns and
                ' Price and Amount, Count is 13 and Drow runs 0 to 13. The same array is refilled
                ' for each row.
                Dim Drow(MastList.Columns.Count) As String
                ' Running column index. It is set to 4 for each row and moves on once per written
                ' cell, so the optional cells shift every later value.
                Dim i As Integer = 0

                ' Declared inside the loop, so it starts empty for each parameterconfig row. It is
                ' not emptied between the two union halves, so the second half's WHERE text holds
                ' both sets of parameter clauses; they are the same equality tests, so the matched
                ' rows are unchanged.
                Dim cqstr As String = ""

                Dim qstr As String
                ' Two query shapes. With the material-centre flag, the selects add mccode and
                ' mcname, and each sum and the outer filter also match mccode; without it those
                ' parts are absent. Each shape is a UNION ALL of a method=1 half and a method=2
                ' half.
                If ReportFilters.Item(1) = "Y" Then
                    ' First half: method=1 reference rows. Party, item and material-centre names
                    ' come from master1 through correlated subqueries, and filter 6 chooses which
                    ' item name column is read after QuoteItemNameColumn brackets it.
                    qstr = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteItemNameColumn(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    ' opqty is fixed at 0 for method=1 rows. qty1 sums Mainqty of method=1,
                    ' vchtype 11 rows that share this row's refcode, item and all five para
                    ' values. It is further pinned to the account from filter 0, the master type
                    ' 11 code of filter 2 and the item from filter 7.
                    qstr &= " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                    ' Both bounds are inclusive, and pub_GetDateConditionString turns each filter
                    ' date into the SQL literal, so the sums cover only entries inside the report
                    ' period.
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " )as qty1,"
                    ' unit is the name of the master1 row whose code equals the item's v1 value.
                    qstr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ' amt sums amount under the same conditions as qty1, so amt divided by qty1
                    ' later gives an average rate for the reference.
                    qstr &= ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as amt "
                    ' CLng turns filter 9 into a Long before it is joined into the text. A value
                    ' that cannot convert raises an error before any query runs.
                    qstr &= "  from vchitemref where method=1 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                    ' The base rows are restricted to the same inclusive date range as the inner
                    ' sums.
                    qstr &= " and dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    ' The party must be a master type 2 row whose name or alias equals filter 2,
                    ' with single quotes doubled, so A'B is written as A''B inside the literal.
                    qstr &= " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""

                    '''''''''''''''''''''''''''''''''''''' for maiantaing para where condition ''''''''''''''''''''
                    If udtparaitem.ParameterConfigType = 0 Then
                        ' An empty filter adds no clause. A non-empty value is looked up as a
                        ' parameter name for position 1 with group -1. A result of 0 makes the
                        ' clause compare the typed text; any other result compares the column to
                        ' the code behind the @#@#@# prefix, so code 17 gives para1 = '@#@#@#17'.
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        ' Same pattern for position 2 with filter 11; positions 3 to 5 follow with
                        ' filters 12 to 14.
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    Else
                        ' For group-based configuration, the item's parent group code is worked
                        ' out again from filter 7 and passed to each lookup, so parameter names
                        ' resolve within that group instead of under -1.
                        Dim IGrpCode As Long = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0))
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    End If


                    ' The text "--All Series--" skips the series filter. Any other value is
                    ' resolved through MasterSeriesName2Code with 11 and restricts the rows to
                    ' vouchers whose tran1 series code matches.
                    If ReportFilters(3) <> "--All Series--" Then
                        qstr &= " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    Else : qstr &= ""
                    End If

                    ' cqstr goes after the series clause. The group by over each selected base
                    ' column then collapses repeated reference rows, and the block closes as the
                    ' derived table v.
                    qstr &= cqstr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v"

                    ' UNION ALL keeps rows that appear in both halves. Both halves must keep the
                    ' same column list and order, because the two results are combined by
                    ' position.
                    qstr &= " union all "
                    ' Second half: method=2 rows. Its select list is built in the same order as
                    ' the first half's.
                    qstr &= " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteItemNameColumn(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    ' Here opqty holds the method=1 quantity for the same reference, item and para
                    ' values. The price math later divides by it when qty1 is negative.
                    qstr &= " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    ' qty1 for a method=2 row sums Mainqty of method=2 rows of the same voucher
                    ' (vchcode), reference, item and para values. Unlike the first half, there is
                    ' no vchtype 11 restriction.
                    qstr &= " )as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as qty1,"
                    qstr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ' amt still sums method=1 amounts, so a method=2 row carries the amount of the
                    ' reference it adjusts.
                    qstr &= ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as amt "
                    ' Base rows now have method=2. The reference, date, party and material-centre
                    ' filters repeat those of the first half.
                    qstr &= "  from vchitemref where method=2 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                    qstr &= " and dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)

                    qstr &= " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""

                    '''''''''''''''''''''''''''''''''''''' for maiantaing para where condition ''''''''''''''''''''
                    If udtparaitem.ParameterConfigType = 0 Then
                        ' These clauses are appended to cqstr, which still holds the first half's
                        ' clauses from above.
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    Else
                        Dim IGrpCode As Long = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0))
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    End If

                    ' The series restriction is applied again to the second half's base rows.
                    If ReportFilters(3) <> "--All Series--" Then
                        qstr &= " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    Else : qstr &= ""
                    End If

                    ' The ORDER BY at the end sorts the whole union result by date, then voucher
                    ' number, then reference code.
                    qstr &= cqstr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"


                Else
                    ' Flag-off shape: the structure and sums are the same, but mccode and mcname
                    ' are not selected, the mccode match is absent from the sums and the filter,
                    ' and mccode leaves the group by.
                    qstr = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteItemNameColumn(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                    ' Without the material-centre flag, qty1 adds up quantities across every
                    ' material centre for the account, item and para values.
                    qstr &= " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " )as qty1,"
                    qstr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    qstr &= ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as amt "
                    qstr &= "  from vchitemref where method=1 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                    qstr &= " and dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)

                    ' The party test is the only name-based limit on the base rows in this shape;
                    ' no mccode condition follows it.
                    qstr &= " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"


                    '''''''''''''''''''''''''''''''''''''' for maiantaing para where condition ''''''''''''''''''''
                    If udtparaitem.ParameterConfigType = 0 Then
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    Else
                        Dim IGrpCode As Long = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0))
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    End If

                    If ReportFilters(3) <> "--All Series--" Then
                        qstr &= " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    Else : qstr &= ""
                    End If
                    ' The group by list has no mccode, which matches this shape's select list.
                    qstr &= cqstr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v"


                    qstr &= " union all "
                    ' Second half of the flag-off shape, with columns in the same order as its
                    ' first half.
                    qstr &= " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteItemNameColumn(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                    qstr &= " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    ' Same voucher-level method=2 sum as the flag-on shape, minus the mccode
                    ' condition.
                    qstr &= " )as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as qty1,"
                    qstr &= "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    qstr &= ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype in(" & 8 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    qstr &= " and ip.dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and ip.dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)
                    qstr &= " ) as amt "
                    ' method=2 base rows with the same reference code and date range as the first
                    ' half.
                    qstr &= "  from vchitemref where method=2 and rectype in(" & 8 & ") and refcode = " & CLng(ReportFilters(9)) & " "
                    qstr &= " and dated>=" & pub_GetDateConditionString(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & pub_GetDateConditionString(CDate(ReportFilters.Item(5)), 0, False)

                    qstr &= " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"

                    '''''''''''''''''''''''''''''''''''''' for maiantaing para where condition ''''''''''''''''''''
                    If udtparaitem.ParameterConfigType = 0 Then
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    Else
                        Dim IGrpCode As Long = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(7), 6, 0))
                        If ReportFilters.Item(10) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para1 = '" & ReportFilters.Item(10) & "'"
                            Else
                                cqstr &= " and para1 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(11) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para2 = '" & ReportFilters.Item(11) & "'"
                            Else
                                cqstr &= " and para2 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(12) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para3 = '" & ReportFilters.Item(12) & "'"
                            Else
                                cqstr &= " and para3 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(13) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para4 = '" & ReportFilters.Item(13) & "'"
                            Else
                                cqstr &= " and para4 = '@#@#@#" & b & "'"
                            End If
                        End If
                        If ReportFilters.Item(14) <> "" Then
                            Dim b As Integer = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, IGrpCode)
                            If b = 0 Then
                                cqstr &= " and para5 = '" & ReportFilters.Item(14) & "'"
                            Else
                                cqstr &= " and para5 = '@#@#@#" & b & "'"
                            End If
                        End If
                    End If

                    If ReportFilters(3) <> "--All Series--" Then
                        qstr &= " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                    Else : qstr &= ""
                    End If
                    ' Final ordering for the flag-off shape, with the same keys as the other
                    ' shape.
                    qstr &= cqstr & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
                End If

                ' The header texts below are assigned after this call, so they are the ones that
                ' appear on Header2 to Header5.
                loadLblHeadFootDetail(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
                Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(7)
                ' Filters 10 to 14 pass unchanged to MasterParameterCode2Name to produce the
                ' parameter text shown in the header.
                Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(14)) & ""
                ' The company date type decides the format: AltDateType uses pub_GetDate for both
                ' the header and the row dates, and otherwise dates print as two-digit day,
                ' two-digit month and four-digit year joined by hyphens.
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    Lbl_Header5.Text = "From : " & pub_GetDate(CDate(ReportFilters.Item(4))) & " To : " & pub_GetDate(CDate(ReportFilters.Item(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
                End If

                Dim MyRecordset As New Recordset
                ' Runs once per parameterconfig row, and the recordset is read forward until EOF.
                MyRecordset = QueryExecutor.RunSqlQueryReturn(qstr, 1)

                ' Restarts at 1 for each query run, so the progress bar begins again on every
                ' pass.
                ReportRowNo = 1
                Do While MyRecordset.EOF = False
                    ' Read before each row. When the shared flag is True, the method jumps to
                    ' exitproc and keeps the rows already added. If it is already True when the
                    ' loop starts, no row is added.
                    If AppGlobals.reportAbort = True Then
                        GoTo exitproc
                    End If
                    'Report Progress Bar
                    PrgressBar.Value = CInt(ReportRowNo / MyRecordset.RecordCount * 100)
                    ' Moves on before the cells are filled, so the next row's percentage counts
                    ' this one.
                    ReportRowNo = ReportRowNo + 1

                    ' Blanks each column slot, so a cell that the branches below skip shows empty
                    ' instead of the previous row's text.
                    For j As Object = 0 To MastList.Columns.Count - 1
                        Drow(j) = ""
                    Next
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        Drow(0) = pub_GetDate(MyRecordset.Fields.Item("dated").Value)
                    Else
                        Drow(0) = Format(MyRecordset.Fields.Item("dated").Value, "dd-MM-yyyy")
                    End If
                    ' Trim strips padding around the stored voucher number before it is shown.
                    Drow(1) = Trim(MyRecordset.Fields.Item("vchno").Value)
                    ' The numeric voucher type is shown through its short name, and the raw value
                    ' goes into the Tag.
                    Drow(2) = MasterData.Vchtype2ShortName(MyRecordset.Fields.Item("vchtype").Value)
                    Drow(3) = MyRecordset.Fields.Item("pname").Value
                    ' Position 4 is the item name. From here on i tracks the next free column.
                    i = 4
                    Drow(i) = MyRecordset.Fields.Item("Iname").Value
                    i = i + 1

                    If ReportFilters.Item(1) = "Y" Then
                        ' A null material-centre name shows as an empty cell. Both branches move i
                        ' on, so later cells stay in their columns.
                        If IsDBNull(MyRecordset.Fields.Item("mcname").Value) = True Then
                            Drow(i) = ""
                            i = i + 1
                        Else
                            Drow(i) = MyRecordset.Fields.Item("mcname").Value
                            i = i + 1
                        End If
                    End If


                    ' Copies para1 up to paraN in order, where N is the same numberofparameter
                    ' that created the P columns, so 3 copies para1, para2 and para3. Values are
                    ' shown as stored, with no code-to-name translation.
                    For ParaNo As Integer = 1 To rsp.Fields("numberofparameter").Value
                        Drow(i) = MyRecordset.Fields.Item("para" & ParaNo).Value
                        i = i + 1
                    Next
                    ' A null qty1, which SUM returns when no entries match, leaves both quantity
                    ' cells empty but still moves i on by two so Unit lands in its own column.
                    If IsDBNull(MyRecordset.Fields.Item("qty1").Value) = False Then

                        ' A qty1 of zero or above fills the Challan Qty cell through RoundDecimal
                        ' with 2. The footer total at the same column index grows by that amount,
                        ' and an empty total string is first set to 0 so that CDbl does not fail
                        ' on it.
                        If MyRecordset.Fields.Item("qty1").Value >= 0 Then
                            Drow(i) = RoundDecimal(MyRecordset.Fields.Item("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = RoundDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(MyRecordset.Fields.Item("qty1").Value), 2)
                            i = i + 1
                        Else
                            Drow(i) = ""
                            i = i + 1
                        End If
                        ' A negative qty1 is shown negated in Adj. Qty, so -4 shows as 4 there
                        ' with Challan Qty empty, and 4 is added to that column's total.
                        If MyRecordset.Fields.Item("qty1").Value < 0 Then
                            Drow(i) = RoundDecimal(MyRecordset.Fields.Item("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = RoundDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(MyRecordset.Fields.Item("qty1").Value * -1), 2)
                            i = i + 1
                        Else
                            Drow(i) = ""
                            i = i + 1
                        End If

                    Else
                        Drow(i) = ""
                        i = i + 1
                        Drow(i) = ""
                        i = i + 1
                    End If
                    ' Unit follows the two quantity cells whichever branch ran above.
                    Drow(i) = MyRecordset.Fields.Item("unit").Value
                    i = i + 1

                    ' The price math runs only when the Price and Amount columns were created, so
                    ' i never passes the last column.
                    If ReportFilters.Item(8) = "Y" Then

                        ' For negative qty1 the rate is amt/opqty, and the amount is that rate
                        ' times the adjusted quantity. With amt 500, opqty 10 and qty1 -4, price
                        ' is 50 and amount is 200.
                        If MyRecordset.Fields.Item("qty1").Value < 0 Then
                            Drow(i) = RoundDecimal(MyRecordset.Fields.Item("amt").Value / MyRecordset.Fields.Item("opqty").Value, 2)
                            i = i + 1
                            Drow(i) = RoundDecimal((MyRecordset.Fields.Item("amt").Value / MyRecordset.Fields.Item("opqty").Value) * (MyRecordset.Fields.Item("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            ' The adjusted amount, not the full amt, goes into the Amount column's
                            ' footer total.
                            Throw_Total_Footer(i) = RoundDecimal(CDbl(Throw_Total_Footer(i)) + CDbl((MyRecordset.Fields.Item("amt").Value / MyRecordset.Fields.Item("opqty").Value) * (MyRecordset.Fields.Item("qty1").Value * -1)), 2)
                            i = i + 1
                        Else
                            ' Otherwise the rate is amt/qty1 and the amount is amt itself. With
                            ' amt 300 and qty1 6, price is 50 and amount is 300.
                            Drow(i) = RoundDecimal(MyRecordset.Fields.Item("amt").Value / MyRecordset.Fields.Item("qty1").Value, 2)
                            i = i + 1
                            Drow(i) = RoundDecimal(MyRecordset.Fields.Item("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            ' Only the Amount column feeds the footer totals; the Price cells are
                            ' not summed.
                            Throw_Total_Footer(i) = RoundDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(MyRecordset.Fields.Item("amt").Value), 2)
                            i = i + 1
                        End If

                    End If

                    'Add row in listview
                    Dim lvi As New ListViewItem(Drow)
                    ' The Tag joins vchcode, series and vchtype with a semicolon after each, so
                    ' vchcode 120, series 3 and type 9 give 120;3;9;.
                    lvi.Tag = MyRecordset.Fields.Item("Vchcode").Value & ";" & MyRecordset.Fields.Item("series").Value & ";" & MyRecordset.Fields.Item("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                    ' MoveNext comes after the add, so an abort jump never skips a row that was
                    ' half written.
                    MyRecordset.MoveNext()
                Loop
                ' Moves to the next parameterconfig row once this pass's report rows have all been
                ' read.
                rsp.MoveNext()
            Loop
        End If

' Common exit for the stop path, an abort and normal completion.
exitproc:
        AppGlobals.tmpentercnt = True                   '<---This br. is for ENT/ESC Key's
        ' reportAbort is left True on every exit, so it must be set False before another load's
        ' row loop; otherwise that loop stops at its first row.
        AppGlobals.reportAbort = True
        ' Hiding the progress bar here covers every exit, including the jump out of the row loop.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns the trimmed column name in square brackets with any ] doubled, so Print Name gives
    ''' [Print Name] and a]b gives [a]]b]. The result is used as an identifier inside the item-name
    ''' subqueries.
    ''' </summary>
    Private Shared Function QuoteItemNameColumn(ByVal columnName As Object) As String
        Return "[" & Replace(Trim(CStr(columnName)), "]", "]]") & "]"
    End Function
End Class
