' Builds a process-BOM cost sheet in a ListView. For the chosen master it walks each process in
' order and lists the input goods with their costs, the output goods with costs derived from those
' inputs, and the cost factors, followed by per-process total rows. The footer then shows the
' final cost of the last process read. ReportFilters slots 0 to 4 hold the master name, as-on
' date, valuation method, unit mode and location. Costs pass forward between processes through
' tmpArr: each process stores the cost share of its type-3 outputs, and later type-1 inputs read
' it back. The unit mode in ReportFilters(3) sets both the column set and how many cells each row
' skips, so headers and row builders must stay in step.
Imports System.Data.SQLite
Imports ADODB

Partial Public Class ProdRepModule


    ''' <summary>
    ''' Each call either renders the report or, when the refresh box is ticked and a previous load
    ''' already set ReportReload, stops at once. ReportReload is ByRef, so the caller sees it as
    ''' True after any run that passes that check. Rows are built in the shared Fields buffer and
    ''' added to MastList in the order the processes are read.
    ''' </summary>
    Public Sub loadCostSheet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType further down to pick how the as-on date is
        ' printed: through as_date when they are equal, otherwise as dd-MM-yyyy.
        Const Comp_CompanyDateTypeBS As String = CompanyDateTypeAD
        Dim rCnt As Long
        ' Second pass with refresh ticked. The code raises the same two AppGlobals flags set at
        ' the end of a full run, hides the bar and yields to the message loop, then returns
        ' without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Return
        End If
        ' Set before any work begins, so a later call with refresh ticked takes the early exit
        ' above.
        ReportReload = True
        Dim qur As String = ""
        LableHading.Text = "Cost Sheet - Process BOM Based"
        ' Both items and columns are cleared because the column set below depends on the unit
        ' mode; stale columns would misalign every row.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        FilLabelBox(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Particulars", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 50, HorizontalAlignment.Left)
        ' Column layout by unit mode. All shows three quantity/unit pairs, so Cost lands in column
        ' 8. Both shows the main pair plus the alternate and sub pairs enabled in Comp_Conf. Any
        ' other mode shows one pair; for Alternate or Sub that pair holds the alternate or sub
        ' quantity under the Qty/Main Unit headers. Every row and total builder below counts cells
        ' the same way.
        If ReportFilters(3) = "All" Then
            MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
        ElseIf ReportFilters(3) = "Both" Then
            MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            ' Comp_Conf.AltUnit and SubUnit are read again in every row and total builder, so all
            ' of them must see the same settings or the cells shift.
            If Comp_Conf.AltUnit = True Then
                MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            End If
            If Comp_Conf.SubUnit = True Then
                MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            End If
        Else
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
        End If
        ' The last three columns are always Cost, Amt (RM) and Amt (SF). Input rows fill Cost and
        ' RM, while output, cost factor and total rows mostly use SF.
        MastList.Columns.Add("Cost", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amt (RM)", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amt (SF)", 100, HorizontalAlignment.Right)
        setListViewProperty("CostSheet", MastList)

        Lbl_Header2.Text = "BOM/Process BOM : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateTypeBS Then
            Lbl_Header3.Text = "Report As On : " & as_date(CDate(ReportFilters(1)))
        Else
            Lbl_Header3.Text = "Report As On : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Lbl_Header4.Text = "Stock Val Method : " & ReportFilters(2)
        Lbl_Header5.Text = "Unit : " & ReportFilters(3)
        ' Maps the valuation method name to the code passed to the costing calls. An unrecognised
        ' name keeps 0, the same code as FIFO.
        Dim CMCode As Integer = 0
        If ReportFilters(2) = "FIFO" Then CMCode = 0
        If ReportFilters(2) = "Last Purchase" Then CMCode = 1
        If ReportFilters(2) = "Last Sale" Then CMCode = 2
        If ReportFilters(2) = "Weighted Average" Then CMCode = 3
        If ReportFilters(2) = "Last Qty. In" Then CMCode = 4
        If ReportFilters(2) = "Self Evaluation" Then CMCode = 5
        Dim masterType As String = ""
        ' A positive code from MasterName2Code with 15 selects BOM_Master, zero selects
        ' ProcessBom_Master, and a negative result leaves masterType empty. Only ProcessBom_Master
        ' has a branch below. In the other cases the list gets its columns but no rows, and the
        ' footer shows the formatted zero.
        If MasterData.MasterName2Code(CStr(ReportFilters(0)), 15, 0) > 0 Then
            masterType = "BOM_Master"
        ElseIf MasterData.MasterName2Code(CStr(ReportFilters(0)), 15, 0) = 0 Then
            masterType = "ProcessBom_Master"
        End If

        ' Fields holds 21 cells, indexes 0 to 20. Each row clears cells 0 to 19, and the widest
        ' layout, All, uses cells 0 to 10, so every row fits in the buffer.
        Dim Fields(20) As String
        Dim c, lc As Integer
        c = 0
        Dim rs, rs1 As New ADODB.Recordset
        Dim Lbl As ListViewItem
        Dim qty As Double = 0
        ' tmpArr carries cost from one process to the next. Each entry is an ItemCode and a cost
        ' joined by Æ, appended at tmpArrC in process order. The lookup stops at the first Nothing
        ' slot, so entries must stay contiguous from index 0.
        Dim tmpArr(1000) As String
        Dim tmpArrC As Integer = 0
        ' Per-process accumulators, reset at the start of each process. InputMaterialTotalCost
        ' sums input amounts, and CostFactorTotalCost sums the fixed costs of costcal 0/1 outputs.
        ' OutputMaterialTotalCost sums the quantities of costcal-2 outputs,
        ' FOutputMaterialTotalCost sums output costs, and FCostFactorTotalCost sums cost factor
        ' amounts.
        Dim InputMaterialTotalCost As Double = 0
        Dim OutputMaterialTotalCost As Double = 0
        Dim CostFactorTotalCost As Double = 0
        Dim FCostFactorTotalCost As Double = 0
        Dim FOutputMaterialTotalCost As Double = 0

        If masterType = "ProcessBom_Master" Then
            ' Returns one row per process of the master, grouped on ProcessCode and MasterCode,
            ' with the process name and a srno taken from one of its rows. Sorting by that srno
            ' puts the processes in BOM order.
            qur = " select * from ( select MasterCode ,ProcessCode"
            qur = qur & " ,(select top 1 srno from ProcessBomMaster as m where m.ProcessCode=ProcessBomMaster.ProcessCode and m.MasterCode=ProcessBomMaster.MasterCode) as srno"
            qur = qur & " ,(select Name from master1 where code=ProcessBomMaster.ProcessCode) as PName"
            ' The master code here comes from MasterName2Code with 208, not the 15 used for the
            ' branch test above.
            qur = qur & " from ProcessBomMaster where MasterCode=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 208, 0) & "  group by  ProcessCode,MasterCode ) as v order by srno"
            rs = QueryExecutor.RunSqlQueryReturn(qur, 1)

            ' rCnt starts at 1 so the bar reaches 100 on the last process; with 4 processes it
            ' shows 25, 50, 75 and 100.
            rCnt = 1
            Do While Not rs.EOF
                ' reportAbort is checked in every loop so the form can stop the report between
                ' rows. That exit leaves the bar visible and skips the footer and the closing
                ' steps.
                If AppGlobals.reportAbort = True Then Exit Sub
                PrgressBar.Value = (rCnt / (rs.RecordCount) * 100)
                rCnt = rCnt + 1
                For lc = 0 To 19
                    Fields(lc) = ""
                Next
                ' Process heading row: only the Particulars cell is filled, and the row is shown
                ' in chocolate.
                If Not IsDBNull(rs.Fields("PName").Value) Then Fields(0) = Trim(rs.Fields("PName").Value)
                Lbl = New ListViewItem(Fields)
                Lbl.ForeColor = Color.Chocolate
                MastList.Items.Add(Lbl)
                ' Totals are reset for each process, so every total row and the footer reflect a
                ' single process.
                InputMaterialTotalCost = 0
                CostFactorTotalCost = 0
                OutputMaterialTotalCost = 0
                FOutputMaterialTotalCost = 0
                FCostFactorTotalCost = 0
                ' Input goods of this process. mu, au and su look up the item's main, alternate
                ' and sub unit names: the v1, v4 and v8 values of the item's master1 row are codes
                ' of other master1 rows.
                qur = "select MasterCode,srno,ProcessCode,ModeType,ItemCode"
                qur = qur & ",(select name from master1 where code=PBM.ItemCode) as IBSName"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v1 from master1 where code=PBM.ItemCode)) as mu"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v4 from master1 where code=PBM.ItemCode)) as au"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v8 from master1 where code=PBM.ItemCode)) as su"
                qur = qur & ",mc,bin,unit,v1,qty,AltQty ,SubQty,itemtype"
                qur = qur & " from ProcessBomMaster as PBM "
                qur = qur & " where ModeType='Input Goods' and MasterCode = " & rs.Fields("MasterCode").Value & ""
                qur = qur & " And ProcessCode = " & rs.Fields("ProcessCode").Value & ""
                qur = qur & " order by srno,ModeType"
                rs1 = QueryExecutor.RunSqlQueryReturn(qur, 1)
                Do While Not rs1.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    ' c is the index of the next cell. Each quantity/unit pair advances it by two,
                    ' which keeps the cost cells under the headers built above.
                    If Not IsDBNull(rs1.Fields("IBSName").Value) Then Fields(c) = " => " & Trim(rs1.Fields("IBSName").Value)
                    c = c + 1
                    Fields(c) = "I/P"
                    c = c + 1
                    ' qty becomes the quantity in the chosen unit: the main qty for All, Both and
                    ' Main, AltQty for Alternate and SubQty for Sub. A null quantity leaves qty at
                    ' 0 and the cell empty.
                    qty = 0
                    If ReportFilters(3) = "All" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        ' In Both mode a disabled alternate or sub pair is skipped entirely,
                        ' matching the header, which has no columns for it.
                        If Comp_Conf.AltUnit = True Then
                            If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(3) = "Main" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Alternate" Then
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            qty = rs1.Fields("AltQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Sub" Then
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            qty = rs1.Fields("SubQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    End If
                    Dim CostFactor As Double = 0
                    ' itemtype 0 is costed by MasterData using the as-on date and the method code,
                    ' over all locations or for the row's mc. itemtype 1 takes its cost from
                    ' tmpArr. Any other itemtype costs 0.
                    If rs1.Fields("itemtype").Value = 0 Then
                        If ReportFilters(4) = "All Location" Then
                            CostFactor = MasterData.CostSheetCostingWoMCWise(rs1.Fields("ItemCode").Value, ReportFilters(1), CMCode)
                        Else
                            CostFactor = MasterData.CostSheetCostingMCWise(rs1.Fields("ItemCode").Value, rs1.Fields("mc").Value, ReportFilters(1), CMCode)
                        End If
                    ElseIf rs1.Fields("itemtype").Value = 1 Then
                        Dim Fact As Object
                        ' Each tmpArr entry is split on Æ, and a token equal to the ItemCode takes
                        ' the next token as its stored cost. When qty is positive, that cost is
                        ' divided by qty to give a unit cost. Example: entry 501Æ1200 with qty 4
                        ' gives 300, so the row amount is 300 × 4 = 1200 and the whole stored cost
                        ' carries forward. With qty 0 the stored value is used as is. Every entry
                        ' is scanned, so a later entry for the same item overrides an earlier one.
                        For FCntVar As Integer = 0 To 999
                            If tmpArr(FCntVar) = Nothing Then Exit For
                            Fact = Split(tmpArr(FCntVar), "Æ")
                            For FSubCnt As Integer = 0 To UBound(Fact)
                                If qty > 0 Then
                                    If Fact(FSubCnt) = rs1.Fields("ItemCode").Value Then
                                        CostFactor = CDbl(Fact(FSubCnt + 1)) / qty
                                    End If
                                Else
                                    If Fact(FSubCnt) = rs1.Fields("ItemCode").Value Then
                                        CostFactor = Fact(FSubCnt + 1)
                                    End If
                                End If
                            Next
                        Next
                    End If

                    ' Writes the Cost cell, then Amt (RM) = cost × qty, which also feeds the input
                    ' total; SF stays blank for inputs.
                    Fields(c) = FormatAmt(CostFactor, 2)
                    c = c + 1
                    InputMaterialTotalCost = InputMaterialTotalCost + (CostFactor * qty)
                    Fields(c) = FormatAmt(CostFactor * qty, 2)
                    c = c + 1
                    Fields(c) = ""
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    MastList.Items.Add(Lbl)
                    rs1.MoveNext()
                Loop
                ' The total row is added only when the total is positive, so a process with no
                ' costed inputs has no input total line. The c steps skip Type, the same quantity
                ' columns as the headers and Cost, landing in Amt (RM); in All mode c reaches 9.
                If InputMaterialTotalCost > 0 Then
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    Fields(c) = "Input Material Total Cost"
                    c = c + 1
                    c = c + 1
                    If ReportFilters(3) = "All" Then
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        c = c + 1
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                    Else
                        c = c + 1
                        c = c + 1
                    End If
                    c = c + 1
                    Fields(c) = FormatAmt(InputMaterialTotalCost, 2)
                    c = c + 1
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    Lbl.ForeColor = Color.Blue
                    MastList.Items.Add(Lbl)
                End If

                ' Output goods with costcal 0 or 1 carry a fixed cost. costcal 1 uses the item's
                ' V31 value when it is present and nonzero; every other case costs 0. These fixed
                ' costs are taken out of the input cost before it is shared among the costcal-2
                ' outputs.
                qur = "select MasterCode,srno,ProcessCode,ModeType,ItemCode,costcal"
                qur = qur & ",(select name from master1 where code=PBM.ItemCode) as IBSName"
                qur = qur & ",(select V31 from master1 where code=PBM.ItemCode) as ItmV31"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v1 from master1 where code=PBM.ItemCode)) as mu"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v4 from master1 where code=PBM.ItemCode)) as au"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v8 from master1 where code=PBM.ItemCode)) as su"
                qur = qur & ",mc,bin,unit,v1,qty,AltQty ,SubQty,itemtype"
                qur = qur & " from ProcessBomMaster as PBM "
                qur = qur & " where ModeType='Output Goods' and costcal in (0,1) and MasterCode = " & rs.Fields("MasterCode").Value & " And ProcessCode = " & rs.Fields("ProcessCode").Value & ""
                qur = qur & " order by srno,ModeType"
                rs1 = QueryExecutor.RunSqlQueryReturn(qur, 1)
                Do While Not rs1.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    If Not IsDBNull(rs1.Fields("IBSName").Value) Then Fields(c) = " => " & Trim(rs1.Fields("IBSName").Value)
                    c = c + 1
                    Fields(c) = "O/P"
                    c = c + 1
                    Dim UCostO As Double = 0
                    If rs1.Fields("costcal").Value = 1 Then
                        If Not IsDBNull(rs1.Fields("ItmV31").Value) AndAlso rs1.Fields("ItmV31").Value <> 0 Then
                            UCostO = rs1.Fields("ItmV31").Value
                        End If
                    End If
                    qty = 0
                    If ReportFilters(3) = "All" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(3) = "Main" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Alternate" Then
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            qty = rs1.Fields("AltQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Sub" Then
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            qty = rs1.Fields("SubQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    End If
                    ' Cost and RM stay blank. The fixed cost goes in SF and is not multiplied by
                    ' qty.
                    Fields(c) = ""
                    c = c + 1
                    Fields(c) = ""
                    c = c + 1
                    ' CostFactorTotalCost collects these fixed output costs, not cost factor rows.
                    CostFactorTotalCost = CostFactorTotalCost + UCostO
                    Fields(c) = FormatAmt(UCostO, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    MastList.Items.Add(Lbl)
                    rs1.MoveNext()
                Loop

                ' Output goods with costcal 2 share what is left of the input cost equally per
                ' row, whatever their quantities.
                qur = "select MasterCode,srno,ProcessCode,ModeType,ItemCode"
                qur = qur & ",(select name from master1 where code=PBM.ItemCode) as IBSName"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v1 from master1 where code=PBM.ItemCode)) as mu"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v4 from master1 where code=PBM.ItemCode)) as au"
                qur = qur & ",(select m1.name from master1 as m1 where m1.code=(select v8 from master1 where code=PBM.ItemCode)) as su"
                qur = qur & ",mc,bin,unit,v1,qty,AltQty ,SubQty,itemtype"
                qur = qur & " from ProcessBomMaster as PBM "
                qur = qur & " where ModeType='Output Goods' and costcal=2 and MasterCode = " & rs.Fields("MasterCode").Value & " And ProcessCode = " & rs.Fields("ProcessCode").Value & ""
                qur = qur & " order by srno,ModeType"
                rs1 = QueryExecutor.RunSqlQueryReturn(qur, 1)
                Dim UCost = 0.0
                ' Example: inputs of 1000, fixed outputs of 200 and two costcal-2 rows give 400
                ' each. With no rows, UCost stays 0 and nothing is divided.
                If rs1.RecordCount > 0 Then UCost = (InputMaterialTotalCost - CostFactorTotalCost) / rs1.RecordCount
                Do While Not rs1.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    If Not IsDBNull(rs1.Fields("IBSName").Value) Then Fields(c) = " => " & Trim(rs1.Fields("IBSName").Value)
                    c = c + 1
                    Fields(c) = "O/P"
                    c = c + 1
                    qty = 0
                    If ReportFilters(3) = "All" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            If Not IsDBNull(rs1.Fields("AltQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            If Not IsDBNull(rs1.Fields("SubQty").Value) Then Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            c = c + 1
                            If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(3) = "Main" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("qty").Value, 2)
                            qty = rs1.Fields("qty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("mu").Value) Then Fields(c) = Trim(rs1.Fields("mu").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Alternate" Then
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("AltQty").Value, 2)
                            qty = rs1.Fields("AltQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("au").Value) Then Fields(c) = Trim(rs1.Fields("au").Value)
                        c = c + 1
                    ElseIf ReportFilters(3) = "Sub" Then
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then
                            Fields(c) = FormatAmt(rs1.Fields("SubQty").Value, 2)
                            qty = rs1.Fields("SubQty").Value
                        End If
                        c = c + 1
                        If Not IsDBNull(rs1.Fields("su").Value) Then Fields(c) = Trim(rs1.Fields("su").Value)
                        c = c + 1
                    End If
                    ' OutputMaterialTotalCost sums these rows' quantities in the chosen unit; the
                    ' PMU, PAU and PSU cost factors below multiply it by their rate.
                    OutputMaterialTotalCost = OutputMaterialTotalCost + qty
                    Fields(c) = ""
                    c = c + 1
                    Fields(c) = ""
                    c = c + 1
                    ' Each row shows its equal share in SF and adds it to the output total.
                    FOutputMaterialTotalCost = FOutputMaterialTotalCost + UCost
                    Fields(c) = FormatAmt(UCost, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    MastList.Items.Add(Lbl)
                    rs1.MoveNext()
                Loop


                ' Adds the fixed outputs back in. With at least one costcal-2 row, the output
                ' total equals the input total (800 + 200 = 1000 in the example); with none, it is
                ' just the fixed costs.
                FOutputMaterialTotalCost = FOutputMaterialTotalCost + CostFactorTotalCost


                ' Uses the same column walk as the input total plus one more step, so the figure
                ' sits in Amt (SF); in All mode c reaches 10.
                If FOutputMaterialTotalCost > 0 Then
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    Fields(c) = "Output Material Total Cost"
                    c = c + 1
                    c = c + 1
                    If ReportFilters(3) = "All" Then
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        c = c + 1
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                    Else
                        c = c + 1
                        c = c + 1
                    End If
                    c = c + 1
                    c = c + 1
                    Fields(c) = FormatAmt(FOutputMaterialTotalCost, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    Lbl.ForeColor = Color.Blue
                    MastList.Items.Add(Lbl)
                End If
                'CostFactor
                qur = "select MasterCode,srno,ProcessCode,ModeType,ItemCode,unit,v1"
                ' Cost factor rows of this process: v1 holds a rate or an amount, and unit decides
                ' how it becomes Amount.
                qur = qur & ",(select name from master1 where code=PBM.ItemCode) as IBSName"
                qur = qur & " from ProcessBomMaster as PBM "
                qur = qur & " where ModeType='Cost Factor' and MasterCode = " & rs.Fields("MasterCode").Value & " And ProcessCode = " & rs.Fields("ProcessCode").Value & ""
                qur = qur & " order by srno,ModeType"
                rs1 = QueryExecutor.RunSqlQueryReturn(qur, 1)
                Do While Not rs1.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    If Not IsDBNull(rs1.Fields("IBSName").Value) Then Fields(c) = " => " & Trim(rs1.Fields("IBSName").Value)
                    c = c + 1
                    Fields(c) = "C/F"
                    c = c + 1
                    ' v1 goes into the first quantity cell and the unit label into the first unit
                    ' cell, so the rate reads like a quantity.
                    If Not IsDBNull(rs1.Fields("v1").Value) Then Fields(c) = FormatAmt(rs1.Fields("v1").Value, 2)
                    c = c + 1
                    Dim Amount As Double = 0
                    Dim UnitStr As String = ""
                    ' unit 0 and 6 take v1 as the amount. Units 1, 2 and 5 multiply v1 by
                    ' OutputMaterialTotalCost, and unit 3 takes v1 percent of
                    ' FOutputMaterialTotalCost. Unit 4 shows only the name, and a null or other
                    ' unit gives 0. Example: an output total of 1000 and v1 of 5 at unit 3 give
                    ' 50; an output quantity of 10 and v1 of 3 at unit 1 give 30.
                    If Not IsDBNull(rs1.Fields("unit").Value) Then
                        If rs1.Fields("unit").Value = 0 Then 'ABS
                            UnitStr = "Abs Amt"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = rs1.Fields("v1").Value
                            End If
                        ElseIf rs1.Fields("unit").Value = 1 Then 'PMU
                            UnitStr = "PMU"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = OutputMaterialTotalCost * rs1.Fields("v1").Value
                            End If
                        ElseIf rs1.Fields("unit").Value = 2 Then 'PAU
                            UnitStr = "PAU"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = OutputMaterialTotalCost * rs1.Fields("v1").Value
                            End If
                        ElseIf rs1.Fields("unit").Value = 3 Then 'Percentage
                            UnitStr = "%"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = FOutputMaterialTotalCost * rs1.Fields("v1").Value / 100
                            End If
                        ElseIf rs1.Fields("unit").Value = 4 Then 'Remarks
                            UnitStr = ""
                        ElseIf rs1.Fields("unit").Value = 5 Then 'PSU
                            UnitStr = "PSU"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = OutputMaterialTotalCost * rs1.Fields("v1").Value
                            End If
                        ElseIf rs1.Fields("unit").Value = 6 Then 'AmtEqualTo
                            UnitStr = "Amt Equal To"
                            If Not IsDBNull(rs1.Fields("v1").Value) Then
                                Amount = rs1.Fields("v1").Value
                            End If
                        End If
                    End If
                    Fields(c) = UnitStr
                    c = c + 1
                    ' Padding that keeps Cost aligned. All has already used one pair, so four
                    ' blanks fill the other two pairs. Both adds a pair for each enabled unit, and
                    ' single-pair modes need none.
                    If ReportFilters(3) = "All" Then
                        Fields(c) = ""
                        c = c + 1
                        Fields(c) = ""
                        c = c + 1
                        Fields(c) = ""
                        c = c + 1
                        Fields(c) = ""
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        If Comp_Conf.AltUnit = True Then
                            Fields(c) = ""
                            c = c + 1
                            Fields(c) = ""
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            Fields(c) = ""
                            c = c + 1
                            Fields(c) = ""
                            c = c + 1
                        End If
                    End If
                    Fields(c) = ""
                    c = c + 1
                    Fields(c) = ""
                    c = c + 1
                    ' Cost and RM stay blank; the amount goes in SF and is summed into the cost
                    ' factor total.
                    FCostFactorTotalCost = FCostFactorTotalCost + Amount
                    Fields(c) = FormatAmt(Amount, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    MastList.Items.Add(Lbl)
                    rs1.MoveNext()
                Loop

                ' Placed in Amt (SF) by the same column walk as the output total, and shown only
                ' when positive.
                If FCostFactorTotalCost > 0 Then
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    Fields(c) = "Cost Factor Total"
                    c = c + 1
                    c = c + 1
                    If ReportFilters(3) = "All" Then
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        c = c + 1
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                    Else
                        c = c + 1
                        c = c + 1
                    End If
                    c = c + 1
                    c = c + 1
                    Fields(c) = FormatAmt(FCostFactorTotalCost, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    Lbl.ForeColor = Color.Blue
                    MastList.Items.Add(Lbl)
                End If

                ' Grand total for the process, output cost plus cost factors, shown in green under
                ' Amt (SF).
                If FOutputMaterialTotalCost + FCostFactorTotalCost > 0 Then
                    For lc = 0 To 19 : Fields(lc) = "" : Next
                    c = 0
                    Fields(c) = "Grand Total"
                    c = c + 1
                    c = c + 1
                    If ReportFilters(3) = "All" Then
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                        c = c + 1
                    ElseIf ReportFilters(3) = "Both" Then
                        c = c + 1
                        c = c + 1
                        If Comp_Conf.AltUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                        If Comp_Conf.SubUnit = True Then
                            c = c + 1
                            c = c + 1
                        End If
                    Else
                        c = c + 1
                        c = c + 1
                    End If
                    c = c + 1
                    c = c + 1
                    Fields(c) = FormatAmt(FOutputMaterialTotalCost + FCostFactorTotalCost, 2)
                    c = c + 1
                    Lbl = New ListViewItem(Fields)
                    Lbl.ForeColor = Color.Green
                    MastList.Items.Add(Lbl)
                End If

                ' Re-reads the costcal-2 outputs to record their cost for later processes. Unlike
                ' the share shown above, this share also includes the cost factors.
                qur = "select MasterCode,srno,ProcessCode,ModeType,ItemCode"
                qur = qur & ",mc,bin,unit,v1,qty,AltQty ,SubQty,itemtype"
                qur = qur & " from ProcessBomMaster as PBM "
                qur = qur & " where ModeType='Output Goods' and costcal=2 and MasterCode = " & rs.Fields("MasterCode").Value & " And ProcessCode = " & rs.Fields("ProcessCode").Value & ""
                qur = qur & " order by srno,ModeType"
                rs1 = QueryExecutor.RunSqlQueryReturn(qur, 1)
                UCost = 0
                ' Example: 1000 of input plus 80 of factors minus 200 fixed, over two rows, gives
                ' 440 per row. With no rows, UCost stays 0.
                If rs1.RecordCount > 0 Then UCost = (InputMaterialTotalCost + FCostFactorTotalCost - CostFactorTotalCost) / rs1.RecordCount
                Do While Not rs1.EOF
                    If AppGlobals.reportAbort = True Then Exit Sub
                    qty = 0
                    If ReportFilters(3) = "All" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            qty = rs1.Fields("qty").Value
                        End If
                    ElseIf ReportFilters(3) = "Both" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            qty = rs1.Fields("qty").Value
                        End If
                    ElseIf ReportFilters(3) = "Main" Then
                        If Not IsDBNull(rs1.Fields("qty").Value) Then
                            qty = rs1.Fields("qty").Value
                        End If
                    ElseIf ReportFilters(3) = "Alternate" Then
                        If Not IsDBNull(rs1.Fields("AltQty").Value) Then
                            qty = rs1.Fields("AltQty").Value
                        End If
                    ElseIf ReportFilters(3) = "Sub" Then
                        If Not IsDBNull(rs1.Fields("SubQty").Value) Then
                            qty = rs1.Fields("SubQty").Value
                        End If
                    End If
                    ' Only itemtype 3 outputs are recorded. A later process's itemtype-1 input
                    ' with the same ItemCode picks up this share through the lookup above.
                    If rs1.Fields("itemtype").Value = 3 Then
                        ' UCost is stored as text by concatenation; the lookup converts it back
                        ' with CDbl when qty is positive.
                        tmpArr(tmpArrC) = rs1.Fields("ItemCode").Value & "Æ" & UCost
                        tmpArrC = tmpArrC + 1
                    End If
                    rs1.MoveNext()
                Loop

                'Next Process Gap
                For lc = 0 To 19 : Fields(lc) = "" : Next
                ' An empty row separates one process from the next.
                Lbl = New ListViewItem(Fields)
                MastList.Items.Add(Lbl)

                rs.MoveNext()
            Loop
        End If
        ' Shows the accumulators as the last process left them, since they are reset for each
        ' process; with no processes the footer shows the formatted zero.
        Lbl_Footer2.Text = "Final Cost Amount : " & FormatAmt(FOutputMaterialTotalCost + FCostFactorTotalCost, 2)
        ' Same end state as the early return: both flags raised, the bar hidden and the message
        ' loop given a turn.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
