' Builds a stock ageing report in a ListView by splitting each item's closing quantity over up to
' five day-range slabs plus one open-ended slab, filled in slab order. For each matching item it
' reads the opening quantity and amount. It then reads the item's dated movements up to the as-on
' date and buckets net and inward quantities by age. Stock is valued store by store, and one row
' is written whose slab totals are also added into the footer array by column. The shared flags
' ReportReload, reportAbort and tmpentercnt link repeated calls. A call made while refresh is
' ticked and a load has already begun only raises the abort flag and hides the progress bar.
Imports ADODB

Partial Public Class InvRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 item mode, 1 item groups, 2 item or category name, 3 MC
    ''' mode, 4 MC groups, 5 MC name, 6 as-on date, 7 "Y" to show the amount column, 8 an SQL
    ''' expression for the shown item name, 9 the unit choice. Throw_Total_Footer is indexed by list
    ''' column, so its slots line up with the cells written for each row.
    ''' </summary>
    Public Sub LoadStockAgeingFIFOBasis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' The four detail settings only decide which drill-down Tag each row carries. The job-work
        ' setting only changes the voucher-type exclusion list used for movements.
        Dim EnableBatch As Boolean = AppGlobals.InventorySettings.EnableBatch
        Dim MRPWiseDetails As Boolean = AppGlobals.InventorySettings.MRPWiseDetails
        Dim ParameterDetails As Boolean = AppGlobals.InventorySettings.ParameterDetails
        Dim SerialNoWiseDetails As Boolean = AppGlobals.InventorySettings.SerialNoWiseDetails
        Dim udtInvJobworkOutDet As ConfigurationInfo.udtInvJobworkOut = AppGlobals.InventorySettings.udtInvJobworkOutDet
        ' A repeat call with refresh ticked does not rebuild anything. It raises reportAbort,
        ' which the item loop checks before each item, hides the progress bar, and lets the form
        ' process pending messages.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks a load as begun, so any later call with refresh ticked takes the abort branch
            ' above until the caller resets this flag.
            ReportReload = True

            Dim tmpitem As ListViewItem
            Dim MasterStr As String

            Dim qty As Double
            Dim strsql As String

            LableHading.Text = "Stock Ageing FIFO Basis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Getresizefromdefault(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim BranchName As String
            Dim BranchCode As String
            Dim PrevQty As Double = 0
            Dim ItemTotalQty As Double = 0
            Dim strArr() As String

            BranchName = ""
            ' Any branch choice other than ALL becomes a seriescode IN clause, with qrystring1
            ' told False for a single branch and True for a branch group. Any ReportBranchGroup
            ' other than ONE or GROUP leaves BranchName empty, so no branch filter is applied.
            If Not ReportBranchName = "ALL" Then

                If ReportBranchGroup = "ONE" Then
                    BranchCode = qrystring1(ReportBranchName, False)
                    BranchName = " and seriescode in (" & BranchCode & " ) "
                ElseIf ReportBranchGroup = "GROUP" Then
                    BranchCode = qrystring1(ReportBranchName, True)
                    BranchName = " and seriescode in (" & BranchCode & " ) "
                End If
            End If
            ' One row's cells are held here. The widest row uses indices 0 to 9: name, quantity,
            ' amount, unit, then six slab cells when five slabs are configured.
            ReDim strArr(15)

            ' Start and end days are stored in pairs, so slab n covers SlabVal(2n-2) to
            ' SlabVal(2n-1) inclusive. The open-ended slab starts one day after the last
            ' configured end.
            Dim SlabVal(10) As Object
            Dim vchtype As String

            ' The two strings differ only in voucher type 39, which is counted when job-work
            ' transfer quantities are enabled. Inside the subquery AND binds tighter than OR. A
            ' voucher is therefore dropped if it has a tran1 row with the listed adjrectype and
            ' vchtype pair, or any tran1 row in the listed series.
            If udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                vchtype = " vchtype not in(12,13,26,27,30,31,32,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9) or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
            Else
                vchtype = " vchtype not in(12,13,26,27,30,31,32,39,36) and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9) or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))"
            End If

            ' Column order here is the order K fills strArr below: item, closing quantity, the
            ' optional amount, unit, then the slabs. Adding or moving a column means changing both
            ' places.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Closing Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

            Getresizefromdefault(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            SlabVal(0) = StartSlab1
            SlabVal(1) = EndSlab1
            SlabVal(2) = StartSlab2
            SlabVal(3) = EndSlab2
            SlabVal(4) = StartSlab3
            SlabVal(5) = EndSlab3
            SlabVal(6) = StartSlab4
            SlabVal(7) = EndSlab4
            SlabVal(8) = StartSlab5
            SlabVal(9) = EndSlab5

            ' Adds one column per configured slab plus a final open-ended column. In VB + binds
            ' tighter than &, so EndSlab1 = 30 gives the label "(>= 31) Days". A NoOfSlab outside
            ' 1 to 5 adds no slab columns at all.
            If NoOfSlab = 1 Then
                MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(>= " & EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)

            ElseIf NoOfSlab = 2 Then
                MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(>= " & EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)

            ElseIf NoOfSlab = 3 Then
                MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(>= " & EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)

            ElseIf NoOfSlab = 4 Then
                MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(>= " & EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)

            ElseIf NoOfSlab = 5 Then
                MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(" & StartSlab5 & "-" & EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("(>= " & EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)

            End If
            Formlistviewgridlines(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call LoadListviewcolumnwidth("StockAgeingFIFOBasis", MastList)
            Getresizefromdefault(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ONE and SELECTED both show ReportFilters(2), CATEGORY shows the category name, and
            ' GROUP shows the group list from ReportFilters(1). Any other mode is labelled All
            ' Items.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1)
            Else
                Lbl_Header2.Text = "All Items"
            End If

            ' Only ONE names the MC. GROUP and SELECTED also show "All MC" here, even though the
            ' queries below do filter by them.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(5)
            Else
                Lbl_Header4.Text = "All MC"
            End If

            ' ReportFilters(6) is parsed with CDate here and again in every query built below, so
            ' it must hold a date string that CDate accepts.
            If Comp_CompanyDateType = xBs Then
                Lbl_Header5.Text = "Report Status as on : " & ConvertToBSDate(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "Report Status as on : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            ' These Y/N flags record the unit chosen in ReportFilters(9). They choose the unit
            ' name shown in each row and are passed on inside the row Tag.
            Dim VarMainUnitVal As String = "N"
            Dim VarAlternateVal As String = "N"
            Dim VarSubUnitVal As String = "N"

            ' The store condition of the transaction query below, for the opening too.
            Dim OpnMC As String = ""
            ' Built once, so that the opening quantity, the opening amount and the opening-store
            ' lookup use the same store filter as the movement query. Writing -1 after the
            ' returned list keeps the IN list valid: an empty list reads "in (-1)". ALL, or any
            ' other mode, adds no condition.
            If ReportFilters(3) = "GROUP" Then
                OpnMC = " and  mastercode2 in (select code from master1 where parentgrp in (" & filterCommaGroup(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                OpnMC = " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(3) = "SELECTED" Then
                OpnMC = " and mastercode2 in ( " & TempSelectedMC & ") "
            End If
            ' ReportFilters(8) is pasted in as raw SQL and aliased iname, which is the text shown
            ' in the first column. The plain name column is still used for ordering and for the
            ' Tag.
            MasterStr = "select name," & ReportFilters(8) & " as iname,code"

            ' Main reads opening column v1, Alternate reads v2, and any other value reads v3. The
            ' movement query below makes the same three-way choice with v145, v146 and v147, so
            ' the two choices must stay paired.
            If ReportFilters(9) = "Main" Then
                VarMainUnitVal = "Y"
                MasterStr = MasterStr & " ,(select sum(v1) from masteropnitem  where  "
                MasterStr = MasterStr & "   mastercode1=master1.code" & OpnMC & ") as qty"
            ElseIf ReportFilters(9) = "Alternate" Then
                VarAlternateVal = "Y"
                MasterStr = MasterStr & " ,(select sum(v2) from masteropnitem  where  "
                MasterStr = MasterStr & "  mastercode1=master1.code" & OpnMC & ") as qty"
            Else
                VarSubUnitVal = "Y"
                MasterStr = MasterStr & " ,(select sum(v3) from masteropnitem  where  "
                MasterStr = MasterStr & "  mastercode1=master1.code" & OpnMC & ") as qty"
            End If
            ' The opening amount always comes from v4, whatever unit is chosen. The three unit
            ' names come from the master codes held in the item's v1, v4 and v8, looked up with
            ' mastertype 8.
            MasterStr = MasterStr & " ,(select sum(v4) from masteropnitem as m3 where m3.mastercode1=master1.code" & OpnMC & ") as amt"
            MasterStr = MasterStr & " , (select name from master1 as m where m.code=master1.v1 and m.mastertype=8) as mainunit "
            MasterStr = MasterStr & " , (select name from master1 as m where m.code=master1.v4 and m.mastertype=8) as altunit "
            MasterStr = MasterStr & " , (select name from master1 as m where m.code=master1.v8 and m.mastertype=8) as subunit "
            MasterStr = MasterStr & " from master1 where "
            ' Only masters of type 6 with b18 = -1 are listed. Type 6 is also the type passed when
            ' a single item name is resolved to its code.
            MasterStr = MasterStr & "  mastertype=6 and b18=-1"

            ' ALL adds nothing, and an unrecognised mode also adds nothing, so every item is
            ' listed. SELECTED inserts TempSelectedItem directly into an IN list, so it must
            ' already hold comma-separated codes. CATEGORY resolves the name with type 121 and
            ' keeps items linked in mastercategory.
            If ReportFilters(0) = "ONE" Then
                MasterStr = MasterStr & " and code = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                MasterStr = MasterStr & " and parentgrp in (" & filterComma(ReportFilters(1)) & "-1) "

            ElseIf ReportFilters(0) = "ALL" Then
                MasterStr = MasterStr & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                MasterStr = MasterStr & " and code in (" & TempSelectedItem & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                MasterStr = MasterStr & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
            End If

            ' The computed iname expression has to appear in the GROUP BY as well. Ordering by
            ' name sets the row order of the finished report.
            MasterStr = MasterStr & " group by name,code,v1,v4,v8," & ReportFilters(8) & " order by name"
            qty = 0
            Dim rsstk As Recordset = New ADODB.Recordset
            rsstk = QueryExecutor.RunSqlQueryReturn(MasterStr, 1)
            Dim AmountValue As Double
            Dim mastercode1 As Double
            mastercode1 = -1
            ' The counter starts at 1, so after the first of four items the bar shows 25, and
            ' after the last it shows 100.
            ProgressCounter = 1
            MastList.BeginUpdate()
            While rsstk.EOF = False
                ' This method never sets reportAbort to False itself, so the loop runs only if the
                ' caller cleared the flag before the call. When it is raised, the remaining items
                ' are skipped.
                If reportAbort = True Then
                    Exit While
                End If
                PrgressBar.Value = (ProgressCounter / rsstk.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ' A1 to A6 collect the net quantity of all movements in each slab, and B1 to B6
                ' only the inward, positive quantity. Index n means slab n, and the highest index
                ' in use belongs to the open-ended slab.
                Dim A1 As Double = 0
                Dim A2 As Double = 0
                Dim A3 As Double = 0
                Dim A4 As Double = 0
                Dim A5 As Double = 0
                Dim A6 As Double = 0
                Dim B1 As Double = 0
                Dim B2 As Double = 0
                Dim B3 As Double = 0
                Dim B4 As Double = 0
                Dim B5 As Double = 0
                Dim B6 As Double = 0

                If IsDBNull(rsstk.Fields("amt").Value) = False Then
                    AmountValue = CDbl(NumberToWords.CurrencyFormat(rsstk.Fields("amt").Value, CurrencyDecimalPlace))
                Else
                    AmountValue = 0

                End If

                If IsDBNull(rsstk.Fields("qty").Value) = False Then
                    qty = ToDouble(rsstk.Fields("qty").Value, QtyDecimal)
                Else
                    qty = 0
                End If

                ' Returns one row per date and store for this item. qty is the net sum of that
                ' day's movements, and QTY1 sums only the positive ones.
                strsql = " select Dated, mastercode1,mastercode2,"
                If ReportFilters(9) = "Main" Then
                    ' The correlated QTY1 subquery repeats only the trantype, v65, item, store and
                    ' date conditions. It does not apply the voucher-type exclusion or the branch
                    ' filter of the outer query, so it can count movements that the net qty leaves
                    ' out.
                    strsql = strsql & " sum(v145) as qty,(SELECT SUM(V145) FROM  TRAN2 WHERE   trantype = 1 and v65 <> 0 and mastercode1=T2.MASTERCODE1 and mastercode2=T2.MASTERCODE2 and DATED = T2.DATED  AND  v145  > 0) AS QTY1 "
                ElseIf ReportFilters(9) = "Alternate" Then
                    strsql = strsql & " sum(v146) as qty ,(SELECT SUM(V146) FROM  TRAN2 WHERE   trantype = 1 and v65 <> 0 and mastercode1=T2.MASTERCODE1 and mastercode2=T2.MASTERCODE2 and DATED = T2.DATED AND  v146  > 0) AS QTY1 "

                Else
                    strsql = strsql & " sum(v147) as qty ,(SELECT SUM(V147) FROM  TRAN2 WHERE   trantype = 1 and v65 <> 0 and mastercode1=T2.MASTERCODE1 and mastercode2=T2.MASTERCODE2 and DATED = T2.DATED AND  v147  > 0) AS QTY1 "
                End If
                strsql = strsql & " ,sum(v151) as amt   from tran2 AS T2 "
                ' The branch filter narrows movements only. The opening quantity, the opening
                ' amount and the opening-store lookup are not limited by branch.
                strsql = strsql & " where " & vchtype & " and trantype = 1 and v65 <> 0  " & BranchName & ""
                strsql = strsql & " and mastercode1=" & rsstk.Fields("code").Value & " "
                ' Only movements up to and including the as-on date are read, so the age worked
                ' out below is never negative.
                strsql = strsql & "  and dated <= " & FormatDateField(CDate(ReportFilters(6)), 0, False) & " "

                ' This repeats the OpnMC store conditions as text; keep the two in step so opening
                ' stock and movements cover the same stores.
                If ReportFilters(3) = "ALL" Then
                    strsql = strsql & ""
                ElseIf ReportFilters(3) = "GROUP" Then

                    strsql = strsql & " and  mastercode2 in (select code from master1 where parentgrp in (" & filterCommaGroup(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    strsql = strsql & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    strsql = strsql & " and mastercode2 in ( " & TempSelectedMC & ") "

                End If

                ' Ordering by store first keeps each store's rows together. The store-change test
                ' below relies on this to value each store exactly once.
                strsql = strsql & " group by Dated, mastercode1,mastercode2 order by mastercode2,Dated"

                Dim rs As Recordset = New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(strsql, 1)
                Dim CurrentDateDiff As Integer = 0
                ' Starts at a large negative value so that the first row's store differs from it
                ' and gets valued.
                Dim movingcode As Long = -999999999999999999
                Dim ClosingValue1 As Double

                ClosingValue1 = 0
                ' Stores already valued from the movement rows; the opening-store pass later uses
                ' this list to skip them.
                Dim ValuedMC As New List(Of Long)

                While rs.EOF = False

                    ' On the first row of each store, adds that store's costing value for the item
                    ' as on the as-on date. The row's summed amt column plays no part in the
                    ' value.
                    If movingcode <> rs.Fields("mastercode2").Value Then

                        ClosingValue1 = ClosingValue1 + MasterData.ItemCostingValue(rs.Fields("mastercode1").Value, rs.Fields("mastercode2").Value,
                                                                          ReportFilters(6))
                        ValuedMC.Add(rs.Fields("mastercode2").Value)
                    End If
                    movingcode = rs.Fields("mastercode2").Value

                    ' Age in whole days from the movement date to the as-on date. For example, a
                    ' movement dated the 1st with an as-on date of the 31st of the same month is
                    ' 30 days old.
                    CurrentDateDiff = DateDiff(DateInterval.Day, CDate(rs.Fields("dated").Value), CDate(ReportFilters(6)))

                    ' Ranges are inclusive at both ends, and a row goes to the first range
                    ' containing its age. Ages past the last end day go to the open-ended slab. An
                    ' age below StartSlab1, or in a gap between ranges, is added nowhere, and so
                    ' is missing from the closing quantity too.
                    If NoOfSlab = 1 Then
                        If CurrentDateDiff >= SlabVal(0) And CurrentDateDiff <= SlabVal(1) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B1 = B1 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(1) + 1 Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A2 = A2 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B2 = B2 + rs.Fields("qty1").Value
                        End If

                    ElseIf NoOfSlab = 2 Then
                        ' With slabs 0 to 30 and 31 to 60, a row aged 45 days adds to A2 and B2,
                        ' and a row aged 75 days adds to A3 and B3.
                        If CurrentDateDiff >= SlabVal(0) And CurrentDateDiff <= SlabVal(1) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B1 = B1 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(2) And CurrentDateDiff <= SlabVal(3) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A2 = A2 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B2 = B2 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(3) + 1 Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A3 = A3 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B3 = B3 + rs.Fields("qty1").Value
                        End If

                    ElseIf NoOfSlab = 3 Then
                        ' Three bounded slabs use SlabVal 0 to 5. The open-ended slab takes
                        ' anything older than SlabVal(5).
                        If CurrentDateDiff >= SlabVal(0) And CurrentDateDiff <= SlabVal(1) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B1 = B1 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(2) And CurrentDateDiff <= SlabVal(3) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A2 = A2 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B2 = B2 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(4) And CurrentDateDiff <= SlabVal(5) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A3 = A3 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B3 = B3 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(5) + 1 Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A4 = A4 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B4 = B4 + rs.Fields("qty1").Value

                        End If

                    ElseIf NoOfSlab = 4 Then
                        ' Four bounded slabs use SlabVal 0 to 7. The open-ended slab takes
                        ' anything older than SlabVal(7).
                        If CurrentDateDiff >= SlabVal(0) And CurrentDateDiff <= SlabVal(1) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B1 = B1 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(2) And CurrentDateDiff <= SlabVal(3) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A2 = A2 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B2 = B2 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(4) And CurrentDateDiff <= SlabVal(5) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A3 = A3 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B3 = B3 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(6) And CurrentDateDiff <= SlabVal(7) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A4 = A4 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B4 = B4 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(7) + 1 Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A5 = A5 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B5 = B5 + rs.Fields("qty1").Value

                        End If

                    ElseIf NoOfSlab = 5 Then
                        ' Five bounded slabs use every SlabVal entry. The open-ended slab takes
                        ' anything older than SlabVal(9).
                        If CurrentDateDiff >= SlabVal(0) And CurrentDateDiff <= SlabVal(1) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B1 = B1 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(2) And CurrentDateDiff <= SlabVal(3) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A2 = A2 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B2 = B2 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(4) And CurrentDateDiff <= SlabVal(5) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A3 = A3 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B3 = B3 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(6) And CurrentDateDiff <= SlabVal(7) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A4 = A4 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B4 = B4 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(8) And CurrentDateDiff <= SlabVal(9) Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A5 = A5 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B5 = B5 + rs.Fields("qty1").Value

                        ElseIf CurrentDateDiff >= SlabVal(9) + 1 Then
                            If Not IsDBNull(rs.Fields("qty").Value) Then A6 = A6 + rs.Fields("qty").Value
                            If Not IsDBNull(rs.Fields("qty1").Value) Then B6 = B6 + rs.Fields("qty1").Value
                        End If

                    Else
                        ' With no valid slab count, all net quantity goes to A1 so the closing
                        ' quantity stays complete. Nothing is collected in B, and no slab cells
                        ' are written later.
                        If Not IsDBNull(rs.Fields("qty").Value) Then A1 = A1 + rs.Fields("qty").Value
                    End If

                    rs.MoveNext()
                End While
                ' A store holding an opening and no movement to the date is valued too.
                rs = AccountingVoucherUDT.RunParamQuery("select distinct mastercode2 from masteropnitem where mastercode1 = ?" & OpnMC, New Object() {rsstk.Fields("code").Value})
                ' Stores already valued in the movement loop are skipped through ValuedMC, so each
                ' store with opening stock adds its costing value only once.
                While Not rs.EOF
                    If Not ValuedMC.Contains(rs.Fields("mastercode2").Value) Then ClosingValue1 = ClosingValue1 + MasterData.ItemCostingValue(rsstk.Fields("code").Value, rs.Fields("mastercode2").Value, ReportFilters(6))
                    rs.MoveNext()
                End While

                ' Closing quantity is the opening quantity plus the net movements that fell into
                ' some slab. For example, opening 20 with A1 = 50 and A2 = 30 gives 100.
                ItemTotalQty = A1 + A2 + A3 + A4 + A5 + A6 + qty
                ' Each cell the row uses is reset to a space, so values from the previous item
                ' cannot remain in cells that this row leaves empty.
                strArr(0) = " "
                strArr(1) = " "
                strArr(2) = " "
                strArr(3) = " "
                strArr(4) = " "
                strArr(5) = " "
                strArr(6) = " "
                strArr(7) = " "
                strArr(8) = " "
                strArr(9) = " "
                strArr(10) = " "
                strArr(11) = " "
                strArr(12) = " "
                strArr(13) = " "

                mastercode1 = rsstk.Fields("code").Value
                ' K follows the column order set up earlier, so turning on the amount column
                ' shifts the unit and slab cells one place to the right.
                Dim K As Integer = 0
                strArr(K) = Trim(rsstk.Fields("iname").Value)
                K = K + 1
                strArr(K) = CurrencyFormat(ItemTotalQty, CurrencyDecimalPlace)
                K = K + 1
                If ReportFilters(7) = "Y" Then
                    ' The amount shown is the summed store costing value, not the opening amount
                    ' read with the item.
                    strArr(K) = CurrencyFormat(ClosingValue1, CurrencyDecimalPlace)
                    K = K + 1
                End If

                ' Shows the unit name that matches the chosen quantity column; appending "" builds
                ' the cell value as a string.
                strArr(K) = rsstk.Fields(If(VarAlternateVal = "Y", "altunit", If(VarSubUnitVal = "Y", "subunit", "mainunit"))).Value & ""
                K = K + 1

                ' Spreads the closing quantity over the slabs in order. A slab shows its full
                ' inward quantity while stock remains after it; the slab where stock runs out
                ' shows only what was left. The open-ended column takes any remainder, including
                ' opening stock. For example, with one slab, closing 100 and B1 = 30, the cells
                ' are 30 and 70.
                If NoOfSlab = 1 Then

                    ' PrevQty keeps the stock left before this slab's inward quantity is taken
                    ' off.
                    PrevQty = ItemTotalQty

                    ItemTotalQty = ItemTotalQty - B1
                    ' Stock is still left after this slab, so the slab shows its whole inward
                    ' quantity. A zero or negative B leaves the cell blank.
                    If ItemTotalQty > 0 Then
                        If B1 > 0 Then
                            strArr(K) = CurrencyFormat(B1, CurrencyDecimalPlace)
                            ' A blank footer slot is first set to 0 so CDbl can read it; the
                            ' running total is reformatted after each addition.
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B1, CurrencyDecimalPlace)
                        End If
                    ElseIf B1 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    ' The open-ended column shows whatever remains after the last bounded slab,
                    ' and stays blank when nothing remains.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B2
                    If PrevQty > 0 Then
                        strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                        Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                    End If
                    K = K + 1


                ElseIf NoOfSlab = 2 Then
                    ' Two bounded slabs follow the same rule. For closing 100 with B1 = 30 and B2
                    ' = 50 the cells are 30, 50 and 20; with B2 = 90 they are 30, 70 and a blank
                    ' oldest cell.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B1
                    If ItemTotalQty > 0 Then
                        If B1 > 0 Then
                            strArr(K) = CurrencyFormat(B1, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B1, CurrencyDecimalPlace)
                        End If
                    ElseIf B1 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1


                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B2
                    If ItemTotalQty > 0 Then
                        If B2 > 0 Then
                            strArr(K) = CurrencyFormat(B2, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B2, CurrencyDecimalPlace)
                        End If
                    ElseIf B2 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1


                    ' The remainder after both bounded slabs fills the open-ended column when it
                    ' is positive.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B3
                    If PrevQty > 0 Then
                        strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                        Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                    End If
                    K = K + 1

                ElseIf NoOfSlab = 3 Then
                    ' Three bounded slabs. For closing 40 with B1 = 10, B2 = 50 and B3 = 5 the
                    ' cells are 10 and 30. Slab three and the oldest slab stay blank because the
                    ' stock was used up in slab two.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B1
                    If ItemTotalQty > 0 Then
                        If B1 > 0 Then
                            strArr(K) = CurrencyFormat(B1, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B1, CurrencyDecimalPlace)
                        End If
                    ElseIf B1 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1


                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B2
                    If ItemTotalQty > 0 Then
                        If B2 > 0 Then
                            strArr(K) = CurrencyFormat(B2, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B2, CurrencyDecimalPlace)
                        End If
                    ElseIf B2 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1


                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B3
                    If ItemTotalQty > 0 Then
                        If B3 > 0 Then
                            strArr(K) = CurrencyFormat(B3, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B3, CurrencyDecimalPlace)
                        End If
                    ElseIf B3 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1


                    ' The remainder after three slabs fills the open-ended column when it is
                    ' positive.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B4
                    If PrevQty > 0 Then
                        strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                        Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                    End If
                    K = K + 1

                ElseIf NoOfSlab = 4 Then
                    ' Four bounded slabs, handled one slab at a time with the same rule; every
                    ' displayed cell is also added into the footer slot with the same index.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B1
                    If ItemTotalQty > 0 Then
                        If B1 > 0 Then
                            strArr(K) = CurrencyFormat(B1, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0

                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B1, CurrencyDecimalPlace)
                        End If
                    ElseIf B1 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B2
                    If ItemTotalQty > 0 Then
                        If B2 > 0 Then
                            strArr(K) = CurrencyFormat(B2, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B2, CurrencyDecimalPlace)
                        End If
                    ElseIf B2 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B3
                    If ItemTotalQty > 0 Then
                        If B3 > 0 Then
                            strArr(K) = CurrencyFormat(B3, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B3, CurrencyDecimalPlace)
                        End If
                    ElseIf B3 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B4
                    If ItemTotalQty > 0 Then
                        If B4 > 0 Then
                            strArr(K) = CurrencyFormat(B4, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B4, CurrencyDecimalPlace)
                        End If
                    ElseIf B4 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    ' The remainder after four slabs fills the open-ended column when it is
                    ' positive.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B5
                    If PrevQty > 0 Then
                        strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                        Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                    End If
                    K = K + 1


                ElseIf NoOfSlab = 5 Then
                    ' Five bounded slabs, which is the widest case, reaching strArr index 9 with
                    ' the amount column shown.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B1
                    If ItemTotalQty > 0 Then
                        If B1 > 0 Then
                            strArr(K) = CurrencyFormat(B1, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0

                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B1, CurrencyDecimalPlace)
                        End If
                    ElseIf B1 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B2
                    If ItemTotalQty > 0 Then
                        If B2 > 0 Then
                            strArr(K) = CurrencyFormat(B2, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B2, CurrencyDecimalPlace)
                        End If
                    ElseIf B2 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B3
                    If ItemTotalQty > 0 Then
                        If B3 > 0 Then
                            strArr(K) = CurrencyFormat(B3, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B3, CurrencyDecimalPlace)
                        End If
                    ElseIf B3 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B4
                    If ItemTotalQty > 0 Then
                        If B4 > 0 Then
                            strArr(K) = CurrencyFormat(B4, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B4, CurrencyDecimalPlace)
                        End If
                    ElseIf B4 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B5
                    If ItemTotalQty > 0 Then
                        If B5 > 0 Then
                            strArr(K) = CurrencyFormat(B5, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + B5, CurrencyDecimalPlace)
                        End If
                    ElseIf B5 <> 0 Then
                        If PrevQty > 0 Then
                            strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                            Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                        End If

                    End If
                    K = K + 1

                    ' The remainder after all five slabs fills the open-ended column when it is
                    ' positive.
                    PrevQty = ItemTotalQty
                    ItemTotalQty = ItemTotalQty - B6
                    If PrevQty > 0 Then
                        strArr(K) = CurrencyFormat(PrevQty, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(K))) = 0 Then Throw_Total_Footer(K) = 0
                        Throw_Total_Footer(K) = CurrencyFormat(CDbl(Throw_Total_Footer(K)) + PrevQty, CurrencyDecimalPlace)
                    End If
                    K = K + 1

                End If

                ' The finished cell array and the item code are passed to InsertItemintoListview
                ' before the item carrying its drill-down Tag is built and added below.
                Call InsertItemintoListview(MastList, strArr, 0, 1, 1, 1, rsstk.Fields("code").Value)
                tmpitem = New ListViewItem(strArr)
                ' Each Tag is a semicolon list that starts with StockLedgerItemWise. It carries
                ' the item name, ReportFilters 3 to 5, Comp_BooksFrom_Roman, the as-on date,
                ' "Name", the three unit flags and the amount flag. The Tags differ only in which
                ' one of four flag fields is Y.
                If SerialNoWiseDetails = True Then
                    tmpitem.Tag = "StockLedgerItemWise;" & rsstk.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & "Name" & ";" & VarMainUnitVal & ";" & VarAlternateVal & ";" & VarSubUnitVal & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If


                If ParameterDetails = True Then
                    tmpitem.Tag = "StockLedgerItemWise;" & rsstk.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & "Name" & ";" & VarMainUnitVal & ";" & VarAlternateVal & ";" & VarSubUnitVal & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If

                If EnableBatch = True Then
                    tmpitem.Tag = "StockLedgerItemWise;" & rsstk.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & "Name" & ";" & VarMainUnitVal & ";" & VarAlternateVal & ";" & VarSubUnitVal & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If


                ' Later checks overwrite earlier ones. When several settings are on, the MRP Tag
                ' wins over batch, batch over parameter, and parameter over serial number.
                If MRPWiseDetails = True Then
                    tmpitem.Tag = "StockLedgerItemWise;" & rsstk.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & "Name" & ";" & VarMainUnitVal & ";" & VarAlternateVal & ";" & VarSubUnitVal & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                End If


                ' With none of the four settings on, all four flag fields are N.
                If SerialNoWiseDetails = False And ParameterDetails = False And EnableBatch = False And MRPWiseDetails = False Then
                    tmpitem.Tag = "StockLedgerItemWise;" & rsstk.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & "Name" & ";" & VarMainUnitVal & ";" & VarAlternateVal & ";" & VarSubUnitVal & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If

                MastList.Items.Add(tmpitem)


                rsstk.MoveNext()
            End While
            ' Column totals are worked out only when every item was processed. An aborted load
            ' keeps the footer slots holding whatever slab sums were added before the loop
            ' stopped.
            If reportAbort = False Then
                Throw_Total_Footer = ListviewTotalCalc(MastList, Throw_Total_Footer)
            End If
        End If
        ' Runs after either branch, ending the list update started before the item loop.
        MastList.EndUpdate()
        ' Every call ends with reportAbort and tmpentercnt True and the progress bar hidden, so
        ' the next full load needs reportAbort cleared first.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub

End Class
