' Builds the "Cost Sheet (Bill Of Material)" report in a ListView for one bill of material, for a
' requested production quantity. It first lays out the columns and header labels from the report
' filters and the inventory parameter settings. Then it reads the BOM master record and its
' input-material lines (Type 1), pricing each line at the cost returned for the chosen stock
' valuation method. Next it reads the cost-factor lines (Type 3) and turns each into an amount.
' Material, cost-factor, grand and per-unit totals follow, and the footer labels show the final
' cost. AppGlobals.reportAbort is polled in every loop so the build can stop early.
Imports System.Data.SQLite
Imports ADODB
Imports BasicFunctions
Imports DataBaseLayer

Partial Public Class ProdRepModule

    ''' <summary>
    ''' Acts as a start/stop toggle. When RefreshReport is checked and ReportReload is already True,
    ''' it only sets the stop flags. Otherwise it rebuilds MastList and sets ReportReload to True.
    ''' ReportFilters is read by position: 0 BOM name, 1 as-on date, 2 valuation method text, 3
    ''' quantity to produce, 4 location text, 5 "Y" to show BOM quantity, 6 "Y" to show parameter
    ''' columns. Throw_Total_Footer and the header and footer labels are handed to ResetFooter
    ''' before new text is written.
    ''' </summary>
    Public Sub loadcostsheetbillmaterial(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
                                    , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                    , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
                                    , ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Company date type that makes the as-on date go through PrimaryToCompany instead of the
        ' fixed dd-MM-yyyy format.
        Const CalCompDateType As String = CompanyDateTypeAD

        ' p1 to p12 say which inventory parameter columns exist. Header columns, detail cells and
        ' the column offsets of every total row must all test the same flags, or the values drift
        ' into the wrong columns.
        Dim p1, p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12 As Boolean
        ' PageNameStr picks which BOM kind is reported. pari is the valuation method code passed
        ' to the costing functions.
        Dim PageNameStr As String, pari As Integer
        ' itms holds one row's cell texts, indexed by column. srno is the running column index
        ' while a row is filled, not a serial number. itms2 holds the SQL text being built.
        Dim itms() As String, y As ListViewItem, srno As Integer, itms2 As String
        Dim rsreg As ADODB.Recordset, rsreg2 As ADODB.Recordset, rsPR As ADODB.Recordset
        ' tRate ends up holding the required quantity of a material line, not a rate. FinalRate is
        ' the running material amount, OthQty the running cost-factor amount, and qty the quantity
        ' requested in the filters.
        Dim tRate As Double, qty As Double, FinalRate As Double, totalItmAmt As Double, OthQty As Double
        ' ce is the unit cost of the current material line. addRate is the amount of the current
        ' cost-factor line.
        Dim IND As Integer, ce As Double, addRate As Double

        'CHECK REPORT RELOAD
        If RefreshReport.Checked = True And ReportReload = True Then
            'Stop running report
            AppGlobals.tmpentercnt = True
            ' This branch only raises the flags. The loops below notice reportAbort on their next
            ' check and leave, so a second trigger stops a report that is still being built.
            AppGlobals.reportAbort = True
            ' Hiding the bar and pumping messages lets the form repaint at once, before control
            ' returns to the running build.
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Every flag is reset before the parameter count is applied, so a count outside 1 to
            ' 12, or option 6 not set to "Y", leaves no parameter columns at all.
            p1 = False : p2 = False : p3 = False : p4 = False : p5 = False : p6 = False
            p7 = False : p8 = False : p9 = False : p10 = False : p11 = False : p12 = False
            ' The first N flags are switched on for N parameters, so p1..pN are always contiguous.
            ' For example, NumberofParameter = 3 gives p1, p2 and p3, and three parameter columns.
            If ReportFilters(6) = "Y" Then
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    p1 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                    p1 = True : p2 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                    p1 = True : p2 = True : p3 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                    p1 = True : p2 = True : p3 = True : p4 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 6 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 7 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 8 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True : p8 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 9 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True : p8 = True : p9 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 10 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True : p8 = True : p9 = True : p10 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 11 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True : p8 = True : p9 = True : p10 = True : p11 = True
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 12 Then
                    p1 = True : p2 = True : p3 = True : p4 = True : p5 = True : p6 = True : p7 = True : p8 = True : p9 = True : p10 = True : p11 = True : p12 = True
                End If
            End If
            ' Marks the report as running. A later call with RefreshReport checked then takes the
            ' stop branch instead of starting another build.
            ReportReload = True
            LableHading.Text = "Cost Sheet (Bill Of Material)"
            ' Items and columns are cleared before columns are added again, because the column set
            ' depends on the current filters.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Clears the header and footer labels and the total footer array before the new texts
            ' are set.
            Call ResetFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order fixed here: Particulars, Type, optional Location, optional BOM Qty,
            ' Required Qty., Unit, optional parameters, Cost, Amount. Each row writes its cells in
            ' this same order.
            MastList.Columns.Add("Particulars", 200 + 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 50, HorizontalAlignment.Left)

            ' The Location column exists only when a specific location is chosen. Every row and
            ' every total offset repeats this test.
            If Not ReportFilters(4) = "All Location" Then
                MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
            End If

            ' Column 5 filter: the BOM Qty column is added only for "Y".
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("BOM Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Required Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

            If ReportFilters(6) = "Y" Then
                ' Parameter captions come from inventory settings. Each one adds an 80-pixel
                ' column in parameter order.
                If p1 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 80, HorizontalAlignment.Left)
                If p2 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 80, HorizontalAlignment.Left)
                If p3 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 80, HorizontalAlignment.Left)
                If p4 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 80, HorizontalAlignment.Left)
                If p5 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption5, 80, HorizontalAlignment.Left)
                If p6 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption6, 80, HorizontalAlignment.Left)
                If p7 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption7, 80, HorizontalAlignment.Left)
                If p8 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption8, 80, HorizontalAlignment.Left)
                If p9 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption9, 80, HorizontalAlignment.Left)
                If p10 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption10, 80, HorizontalAlignment.Left)
                If p11 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption11, 80, HorizontalAlignment.Left)
                If p12 = True Then MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption12, 80, HorizontalAlignment.Left)
            End If

            ' Cost and Amount are always the last two columns. The total rows count forward from
            ' index 4 to reach Amount.
            MastList.Columns.Add("Cost", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            PageNameStr = ""
            ' The name is looked up among master type 15. A positive code means a BOM master. A
            ' zero result gives "ProcessBom_Master", but only the "BOM_Master" branch below adds
            ' rows, so that case ends with just headers. A negative result leaves PageNameStr
            ' empty and the same holds.
            If MasterData.MasterName2Code(ReportFilters(0), 15, 0) > 0 Then
                PageNameStr = "BOM_Master"
            ElseIf MasterData.MasterName2Code(ReportFilters(0), 15, 0) = 0 Then
                PageNameStr = "ProcessBom_Master"
            End If

            ' Maps the valuation method text to the code passed to the costing functions. Any text
            ' not listed keeps the default 0, the same code as "FIFO".
            pari = 0
            If ReportFilters(2) = "FIFO" Then pari = 0
            If ReportFilters(2) = "Last Purchase" Then pari = 1
            If ReportFilters(2) = "Last Sale" Then pari = 2
            If ReportFilters(2) = "Weighted Average" Then pari = 3
            If ReportFilters(2) = "Last Qty. In" Then pari = 4
            If ReportFilters(2) = "Self Evaluation" Then pari = 5

            ' Header labels echo the chosen filters.
            Lbl_Header2.Text = "BOM/Process BOM : " & ReportFilters(0)

            'Chk Comp's Date Format
            If AppGlobals.Comp_CompanyDateType = CalCompDateType Then
                ' The filter date string is parsed with CDate, so it must be in a form the current
                ' culture accepts.
                Lbl_Header3.Text = "Report As On : " & PrimaryToCompany(CDate(ReportFilters(1)))
            Else
                Lbl_Header3.Text = "Report As On : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Stock Val Method : " & ReportFilters(2)
            ' Shows the quantity filter as typed. The calculation below uses its numeric value.
            Lbl_Header5.Text = "No. Of Quantity : " & ReportFilters(3)

            ' 21 slots (0 to 20). The widest row needs indexes 0 to 19: Particulars, Type,
            ' Location, BOM Qty, Required Qty, Unit, 12 parameters, Cost, Amount.
            ReDim itms(20)
            srno = 0
            rsreg = New ADODB.Recordset
            rsreg2 = New ADODB.Recordset
            rsPR = New ADODB.Recordset
            tRate = 0
            ' Implicit string-to-Double conversion of the quantity filter. Text that is not
            ' numeric throws here.
            qty = ReportFilters(3)
            ' These totals are reset again for each BOM record inside the loop.
            FinalRate = 0 : totalItmAmt = 0 : OthQty = 0

            ' Only BOM masters are expanded into lines here.
            If PageNameStr = "BOM_Master" Then

                ' Reads the master's name, code, V5 and unit name. V5 appears later in the footer
                ' as the master's own quantity when qty is 1 or less.
                itms2 = " select name , code , V5 ,  ( select name from master1 as m where code = master1.v2) as unit "
                itms2 &= " from master1 where mastertype = " & 15 & " and code= " & MasterData.MasterName2Code(ReportFilters(0), 15, 0) & " "

                ' The code is looked up by name a third time and placed in the SQL text as a
                ' number.
                rsreg = QueryExecutor.RunSqlQueryReturn(itms2, 1)

                ' progressCount is not declared locally. It starts at 1, so the first record
                ' already shows 1/N of the bar; with a single record the bar jumps straight to
                ' 100.
                progressCount = 1
                If rsreg.RecordCount > 0 Then

                    Do Until rsreg.EOF

                        ' Returns at once with the rows added so far. The bar and flags are left
                        ' as they are, and the end-of-report reset below does not run.
                        If AppGlobals.reportAbort Then
                            Exit Sub
                        End If

                        ' For record k of N the bar shows k*100/N, so the last record gives
                        ' exactly 100.
                        PrgressBar.Value = (progressCount / rsreg.RecordCount) * 100
                        progressCount = progressCount + 1
                        For IND = 0 To 19
                            itms(IND) = ""
                        Next

                        ' Totals restart for each BOM record, so the totals and footer belong to
                        ' that record only.
                        FinalRate = 0 : totalItmAmt = 0 : OthQty = 0

                        If Not IsDBNull(rsreg.Fields("name").Value) Then
                            ' The BOM heading row holds only the name. The other cells stay empty
                            ' from the clear above.
                            itms(0) = Trim(rsreg.Fields("name").Value)
                        End If

                        ' Chocolate-coloured heading row. Its Tag is the BOM code followed by ";",
                        ' the same form used on its detail rows.
                        y = New ListViewItem(itms)
                        y.ForeColor = Color.Chocolate

                        y.Tag = rsreg.Fields("code").Value & ";"
                        MastList.Items.Add(y)
                        'Cost Sheet Assing 

                        itms2 = "  select MasterCode , srno , bomCode , type , Itemproduce "
                        itms2 &= " , (select name from master1 where code=BM.mastercode) as IBSName "
                        itms2 &= " , (select name from master1 where code = BM.unit ) as unit "
                        itms2 &= " , ( select v5 from master1 where code =  bm.bomcode) as bomqty "
                        itms2 &= " , b1 , qty , bomtype , param1 , param2 , param3 , param4 , param5 , param6, param7,param8,param9,param10,param11,param12 "
                        itms2 &= " , (select v3  from master1 where code =BM.bomcode) as mc "
                        itms2 &= "   from BomMaster as BM  "
                        itms2 &= "   where Type = 1 and  bomcode = " & rsreg.Fields("code").Value & ""
                        itms2 &= "   order by srno,Type "
                        ' Lines come back in srno order, which is the order rows appear in the
                        ' list.
                        rsreg2 = QueryExecutor.RunSqlQueryReturn(itms2, 1)

                        If rsreg2.RecordCount > 0 Then

                            'Material Part Query
                            Do Until rsreg2.EOF

                                ' Same early exit as the outer loop, checked before each line.
                                If AppGlobals.reportAbort Then
                                    Exit Sub
                                End If

                                'First Loop Start
                                For IND = 0 To 19
                                    ' Cells are cleared for each line so values from the previous
                                    ' row do not carry over.
                                    itms(IND) = ""
                                Next

                                tRate = 0
                                srno = 0
                                If Not IsDBNull(rsreg2.Fields("IBSName").Value) Then
                                    ' Material names are indented with " => " to set them under
                                    ' the BOM heading row.
                                    itms(srno) = " => " & Trim(rsreg2.Fields("IBSName").Value)
                                End If

                                srno = srno + 1
                                ' "I/P" marks an input-material row in the Type column.
                                itms(srno) = "I/P"
                                srno = srno + 1

                                'Location
                                If Not ReportFilters(4) = "All Location" Then
                                    ' The index still moves on when mc is null, so the later cells
                                    ' stay aligned with the Location column.
                                    If Not IsDBNull(rsreg2.Fields("mc").Value) Then itms(srno) = MasterData.MasterCode2Name(rsreg2.Fields("mc").Value)
                                    srno = srno + 1
                                End If

                                If ReportFilters(5) = "Y" Then
                                    ' Shows the BOM master's V5, the same value on every line of
                                    ' this BOM.
                                    If Not IsDBNull(rsreg2.Fields("bomqty").Value) Then itms(srno) = FormatNum(rsreg2.Fields("bomqty").Value, 2)
                                    srno = srno + 1
                                End If

                                ' Required quantity = line quantity × requested quantity. For
                                ' example, line qty 2 with a requested quantity of 5 gives 10. A
                                ' null line quantity leaves tRate at 0.
                                If Not IsDBNull(rsreg2.Fields("qty").Value) Then tRate = rsreg2.Fields("qty").Value * qty

                                ' tRate is a Double, so this test always passes and a null line
                                ' quantity shows 0.00. totalItmAmt collects the required
                                ' quantities.
                                If Not IsDBNull(tRate) Then
                                    itms(srno) = FormatNum(tRate, 2)
                                    totalItmAmt += tRate
                                End If
                                srno = srno + 1

                                ' The unit name comes from the sub-select on BM.unit.
                                If Not IsDBNull(rsreg2.Fields("unit").Value) Then itms(srno) = Trim(rsreg2.Fields("unit").Value)

                                srno = srno + 1

                                If ReportFilters(6) = "Y" Then
                                    If p1 = True Then
                                        ' Parameter codes are turned into names. Null parameters
                                        ' leave blank cells but the index still moves on, so the
                                        ' Cost column keeps its place.
                                        If Not IsDBNull(rsreg2.Fields("param1").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param1").Value)
                                        srno = srno + 1
                                    End If

                                    If p2 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param2").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param2").Value)
                                        srno = srno + 1
                                    End If

                                    If p3 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param3").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param3").Value)
                                        srno = srno + 1
                                    End If

                                    If p4 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param4").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param4").Value)
                                        srno = srno + 1
                                    End If

                                    If p5 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param5").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param5").Value)
                                        srno = srno + 1
                                    End If

                                    If p6 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param6").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param6").Value)
                                        srno = srno + 1
                                    End If

                                    If p7 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param7").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param7").Value)
                                        srno = srno + 1
                                    End If

                                    If p8 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param8").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param8").Value)
                                        srno = srno + 1
                                    End If

                                    If p9 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param9").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param9").Value)
                                        srno = srno + 1
                                    End If

                                    If p10 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param10").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param10").Value)
                                        srno = srno + 1
                                    End If

                                    If p11 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param11").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param11").Value)
                                        srno = srno + 1
                                    End If

                                    If p12 = True Then
                                        If Not IsDBNull(rsreg2.Fields("param12").Value) Then itms(srno) = MasterData.MasterParameterCode2Name(rsreg2.Fields("param12").Value)
                                        srno = srno + 1
                                    End If
                                End If

                                'Find ItemRate
                                ce = 0
                                If ReportFilters(4) = "All Location" Then
                                    ' For "All Location" the item is costed without a location.
                                    ' Otherwise it is costed at the BOM's location mc. Both take
                                    ' the as-on date and the pari code.
                                    ce = MasterData.CostSheetCostingWoMCWise(rsreg2.Fields("MasterCode").Value, ReportFilters(1), pari)
                                Else
                                    ce = MasterData.CostSheetCostingMCWise(rsreg2.Fields("MasterCode").Value, rsreg2.Fields("mc").Value, ReportFilters(1), pari)
                                End If
                                ' Cost column: unit cost as returned.
                                itms(srno) = FormatNum(ce, 2)
                                srno = srno + 1
                                ' Amount = cost × required quantity, added to the material total.
                                ' For example, cost 3.5 × required 10 = 35.
                                FinalRate += ce * tRate

                                itms(srno) = FormatNum(ce * tRate, 2)
                                srno = srno + 1

                                ' Detail rows carry the BOM code in their Tag, the same as the
                                ' heading row.
                                y = New ListViewItem(itms)
                                y.Tag = rsreg2.Fields("bomCode").Value & ";"
                                MastList.Items.Add(y)

                                'Next Recordset
                                rsreg2.MoveNext()
                                'First Loop End

                            Loop

                            'Material Total Part
                            If FinalRate > 0 Then

                                ' This summary row appears only when the material amount is
                                ' positive, so a BOM whose lines all cost zero gets no material
                                ' total row.
                                For IND = 0 To 19
                                    itms(IND) = ""
                                Next

                                srno = 0
                                itms(srno) = "Input Material Total Cost"
                                ' Index 4 plus one for each optional column is the Cost column,
                                ' and the +1 below lands on Amount. With no optional columns that
                                ' is 4 → 5, the sixth column.
                                srno = 4
                                If Not ReportFilters(4) = "All Location" Then srno = srno + 1
                                If ReportFilters(5) = "Y" Then srno = srno + 1
                                If ReportFilters(6) = "Y" Then
                                    If p1 = True Then srno = srno + 1
                                    If p2 = True Then srno = srno + 1
                                    If p3 = True Then srno = srno + 1
                                    If p4 = True Then srno = srno + 1
                                    If p5 = True Then srno = srno + 1
                                    If p6 = True Then srno = srno + 1
                                    If p7 = True Then srno = srno + 1
                                    If p8 = True Then srno = srno + 1
                                    If p9 = True Then srno = srno + 1
                                    If p10 = True Then srno = srno + 1
                                    If p11 = True Then srno = srno + 1
                                    If p12 = True Then srno = srno + 1
                                End If

                                ' The two increments after the write have no effect on the row
                                ' built here.
                                srno = srno + 1 : itms(srno) = FormatNum(FinalRate, 2)
                                srno = srno + 1
                                srno = srno + 1

                                y = New ListViewItem(itms)
                                ' Blue marks subtotal rows. They have no Tag.
                                y.ForeColor = Color.Blue
                                MastList.Items.Add(y)

                            End If

                        End If

                        'Cost Factor Part Qry
                        itms2 = "  select MasterCode , srno , bomCode , type , Itemproduce "
                        itms2 &= " , (select name from master1 where code=BM.mastercode) as IBSName "
                        itms2 &= " , BSFedOn  as unit "
                        itms2 &= " , ( select v5 from master1 where code =  bm.bomcode) as bomqty "
                        itms2 &= " , qty , bomtype , param1 , param2 , param3 , param4 , param5 , param6, param7,param8,param9,param10,param11,param12"
                        itms2 &= "  from BomMaster as BM  "
                        itms2 &= "  where Type = 3 and  bomcode = " & rsreg.Fields("code").Value & ""
                        itms2 &= "  order by srno,Type "
                        ' This query runs whether or not the BOM had material lines. The "%"
                        ' factors then work from a FinalRate of 0.
                        rsreg2 = QueryExecutor.RunSqlQueryReturn(itms2, 1)

                        If rsreg2.RecordCount > 0 Then

                            'Cost Factor Part Start
                            Do Until rsreg2.EOF

                                ' Same early exit for cost-factor lines.
                                If AppGlobals.reportAbort Then
                                    Exit Sub
                                End If

                                For IND = 0 To 19
                                    itms(IND) = ""
                                Next

                                'First Loop Start
                                srno = 0
                                If Not IsDBNull(rsreg2.Fields("IBSName").Value) Then
                                    itms(srno) = " => " & Trim(rsreg2.Fields("IBSName").Value)
                                End If

                                srno = srno + 1
                                ' "C/F" marks a cost-factor row in the Type column.
                                itms(srno) = "C/F"
                                srno = srno + 1

                                'Location
                                If Not ReportFilters(4) = "All Location" Then srno = srno + 1

                                If ReportFilters(5) = "Y" Then
                                    If Not IsDBNull(rsreg2.Fields("bomqty").Value) Then itms(srno) = FormatNum(rsreg2.Fields("bomqty").Value, 2)
                                    srno = srno + 1
                                End If

                                ' The Required Qty. column shows the factor's own value: an
                                ' amount, a per-unit rate or a percentage, depending on the basis.
                                If Not IsDBNull(rsreg2.Fields("qty").Value) Then itms(srno) = FormatNum(rsreg2.Fields("qty").Value, 2)
                                srno = srno + 1

                                ' The basis text appears in the Unit column.
                                If Not IsDBNull(rsreg2.Fields("unit").Value) Then itms(srno) = rsreg2.Fields("unit").Value
                                srno = srno + 1

                                If ReportFilters(6) = "Y" Then
                                    ' Parameter cells stay blank for cost factors but are still
                                    ' counted to keep Cost and Amount aligned.
                                    If p1 = True Then srno = srno + 1
                                    If p2 = True Then srno = srno + 1
                                    If p3 = True Then srno = srno + 1
                                    If p4 = True Then srno = srno + 1
                                    If p5 = True Then srno = srno + 1
                                    If p6 = True Then srno = srno + 1
                                    If p7 = True Then srno = srno + 1
                                    If p8 = True Then srno = srno + 1
                                    If p9 = True Then srno = srno + 1
                                    If p10 = True Then srno = srno + 1
                                    If p11 = True Then srno = srno + 1
                                    If p12 = True Then srno = srno + 1
                                End If

                                ' Cost factors leave the Cost column empty. Only Amount is filled.
                                itms(srno) = ""
                                srno = srno + 1

                                addRate = 0
                                'Find ItemRate
                                If Not IsDBNull(rsreg2.Fields("unit").Value) Then
                                    ' "Abs Amt" and "Amt Equal To" add the value as a fixed
                                    ' amount, whatever the quantity.
                                    If rsreg2.Fields("unit").Value = "Abs Amt" Or rsreg2.Fields("unit").Value = "Amt Equal To" Then
                                        If Not IsDBNull(rsreg2.Fields("qty").Value) Then
                                            addRate = rsreg2.Fields("qty").Value
                                        End If
                                    ElseIf rsreg2.Fields("unit").Value = "PAU" Or rsreg2.Fields("unit").Value = "PMU" Or rsreg2.Fields("unit").Value = "PSU" Then
                                        If Not IsDBNull(rsreg2.Fields("qty").Value) Then
                                            addRate = CDbl(rsreg2.Fields("qty").Value) * qty
                                        End If
                                    ElseIf rsreg2.Fields("unit").Value = "%" Then
                                        If Not IsDBNull(rsreg2.Fields("qty").Value) Then
                                            addRate = (FinalRate * CDbl(rsreg2.Fields("qty").Value)) / 100
                                        End If
                                    ElseIf rsreg2.Fields("unit").Value = "" Then
                                        addRate = 0
                                    End If
                                End If

                                ' Null basis or null value also leave addRate at 0, so the row
                                ' shows 0.00.
                                OthQty += addRate
                                itms(srno) = FormatNum(addRate, 2)
                                srno = srno + 1

                                y = New ListViewItem(itms)
                                y.Tag = rsreg2.Fields("bomCode").Value & ";"
                                MastList.Items.Add(y)

                                'Next Recordset

                                rsreg2.MoveNext()
                                'First Loop End

                            Loop

                            'Cost Factor Part Total
                            If OthQty > 0 Then

                                ' Shown only when the cost factors add up to a positive amount,
                                ' using the same Amount-column offset as the material total.
                                For IND = 0 To 19
                                    itms(IND) = ""
                                Next

                                srno = 0
                                itms(srno) = "Cost Factor Total"
                                srno = 4
                                If Not ReportFilters(4) = "All Location" Then srno = srno + 1
                                If ReportFilters(5) = "Y" Then srno = srno + 1
                                If ReportFilters(6) = "Y" Then
                                    If p1 = True Then srno = srno + 1
                                    If p2 = True Then srno = srno + 1
                                    If p3 = True Then srno = srno + 1
                                    If p4 = True Then srno = srno + 1
                                    If p5 = True Then srno = srno + 1
                                    If p6 = True Then srno = srno + 1
                                    If p7 = True Then srno = srno + 1
                                    If p8 = True Then srno = srno + 1
                                    If p9 = True Then srno = srno + 1
                                    If p10 = True Then srno = srno + 1
                                    If p11 = True Then srno = srno + 1
                                    If p12 = True Then srno = srno + 1
                                End If

                                srno = srno + 1 : itms(srno) = FormatNum(OthQty, 2)
                                srno = srno + 1

                                'Cost Sheet Detail Amount 
                                y = New ListViewItem(itms)
                                y.ForeColor = Color.Blue
                                MastList.Items.Add(y)

                            End If

                        End If

                        ' Grand total = materials + cost factors, in green, placed in the Amount
                        ' column. For example, 35 + 1.75 = 36.75.
                        If FinalRate + OthQty > 0 Then

                            For IND = 0 To 19
                                itms(IND) = ""
                            Next

                            srno = 0

                            itms(srno) = "Grand Total"
                            srno = 4
                            If Not ReportFilters(4) = "All Location" Then srno = srno + 1
                            If ReportFilters(5) = "Y" Then srno = srno + 1
                            If ReportFilters(6) = "Y" Then
                                If p1 = True Then srno = srno + 1
                                If p2 = True Then srno = srno + 1
                                If p3 = True Then srno = srno + 1
                                If p4 = True Then srno = srno + 1
                                If p5 = True Then srno = srno + 1
                                If p6 = True Then srno = srno + 1
                                If p7 = True Then srno = srno + 1
                                If p8 = True Then srno = srno + 1
                                If p9 = True Then srno = srno + 1
                                If p10 = True Then srno = srno + 1
                                If p11 = True Then srno = srno + 1
                                If p12 = True Then srno = srno + 1
                            End If

                            srno = srno + 1
                            itms(srno) = FormatNum(FinalRate + OthQty, 2)
                            srno = srno + 1

                            y = New ListViewItem(itms)
                            y.ForeColor = Color.Green
                            MastList.Items.Add(y)

                        End If

                        ' For quantities above 1 the grand total is also divided per unit. For
                        ' example, 36.75 / 5 = 7.35. A quantity of 1 or less adds no such row and
                        ' avoids dividing by zero.
                        If qty > 1 Then

                            For IND = 0 To 19 : itms(IND) = "" : Next

                            srno = 0

                            itms(srno) = "Cost As Per Single Qty"
                            srno = 4
                            If Not ReportFilters(4) = "All Location" Then srno = srno + 1
                            If ReportFilters(5) = "Y" Then srno = srno + 1
                            If ReportFilters(6) = "Y" Then
                                If p1 = True Then srno = srno + 1
                                If p2 = True Then srno = srno + 1
                                If p3 = True Then srno = srno + 1
                                If p4 = True Then srno = srno + 1
                                If p5 = True Then srno = srno + 1
                                If p6 = True Then srno = srno + 1
                                If p7 = True Then srno = srno + 1
                                If p8 = True Then srno = srno + 1
                                If p9 = True Then srno = srno + 1
                                If p10 = True Then srno = srno + 1
                                If p11 = True Then srno = srno + 1
                                If p12 = True Then srno = srno + 1
                            End If

                            srno = srno + 1
                            itms(srno) = FormatNum((FinalRate + OthQty) / qty, 2)
                            srno = srno + 1

                            y = New ListViewItem(itms)
                            MastList.Items.Add(y)

                        End If

                        If qty > 1 Then
                            ' For qty above 1 the footer shows the requested quantity with the
                            ' master's unit. Otherwise it shows the master's V5 quantity.
                            Lbl_Footer2.Text = "Final Cost Amount : " & FormatNum(FinalRate + OthQty, 2) & "  ( " & qty & " " & rsreg.Fields("unit").Value & " )"
                        Else
                            ' rsreg's unit is the name read by the first query's sub-select.
                            Lbl_Footer2.Text = "Final Cost Amount : " & FormatNum(FinalRate + OthQty, 2) & "  ( " & rsreg.Fields("V5").Value & " " & rsreg.Fields("unit").Value & " )"
                        End If

                        ' Footer4 is written only when qty is above 1. Otherwise it keeps the text
                        ' left by ResetFooter.
                        If qty > 1 Then
                            Lbl_Footer4.Text = "Single Cost Amount : " & FormatNum((FinalRate + OthQty) / qty, 2) & "  ( " & rsreg.Fields("V5").Value & " " & rsreg.Fields("unit").Value & " )"
                        End If

                        'Final Loop For Item wise
                        rsreg.MoveNext()
                    Loop

                End If
            End If

            ' The stop flag is left True when the build finishes, and nothing here clears it. Each
            ' abort check in the next build stops at its first record unless the flag is cleared
            ' before the call.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            ' Hides the bar and pumps messages so the finished list paints before control returns.
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub

End Class
