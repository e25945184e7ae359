' Builds a detailed Process BOM report in a ListView from master records of type 208, optionally
' narrowed to a single master chosen by name. Each master adds one header row for the item it
' produces, followed by one row for each of its ProcessBomMaster lines. Those lines come from a
' joined query that turns codes into names. The grid has nine fixed leading columns, then one
' parameter column for each configured inventory parameter up to twelve, then ten trailing
' columns. Every row is written into one shared string array in that same order. The ReportReload
' and RefreshReport pair decides whether a call rebuilds the list or only raises the global abort
' flags.
Imports ADODB
Partial Public Class MasterListModule
    ''' <summary>
    ''' Every argument is ByRef. ReportFilters(0) = "Y" limits the report to the master named in
    ''' ReportFilters(1). ReportFilters(3) = "Y" repeats the BOM name and alias on every detail row.
    ''' Throw_Total_Footer is replaced by the column sums once the list is built. ReportReload is
    ''' set to True whenever the list is rebuilt.
    ''' </summary>
    Public Sub LoadProcessBOM_detailed(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' A load has already happened and the refresh box is checked, so this call rebuilds
        ' nothing. It only raises the abort flags, hides the progress bar and lets pending UI
        ' messages run.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Recording that a load happened means the next call, if RefreshReport is checked,
            ' takes the abort branch above instead of rebuilding.
            ReportReload = True
            ' There is one flag for each optional parameter column. A flag that stays False means
            ' neither that column nor its cell in any row exists.
            Dim bln_pmcolumn1 As Boolean = False
            Dim bln_pmcolumn2 As Boolean = False
            Dim bln_pmcolumn3 As Boolean = False
            Dim bln_pmcolumn4 As Boolean = False
            Dim bln_pmcolumn5 As Boolean = False
            Dim bln_pmcolumn6 As Boolean = False
            Dim bln_pmcolumn7 As Boolean = False
            Dim bln_pmcolumn8 As Boolean = False
            Dim bln_pmcolumn9 As Boolean = False
            Dim bln_pmcolumn10 As Boolean = False
            Dim bln_pmcolumn11 As Boolean = False
            Dim bln_pmcolumn12 As Boolean = False

            LableHading.Text = "List Of Process BOM"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            FillHeaderForByHeadingExactNameWise(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The flags are switched on cumulatively. For example, NumberofParameter = 3 turns on
            ' flags 1 to 3 only, a value of 0 or less turns none on, and any value above 12 turns
            ' on all twelve.
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 12 Then bln_pmcolumn12 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 11 Then bln_pmcolumn11 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 10 Then bln_pmcolumn10 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 9 Then bln_pmcolumn9 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 8 Then bln_pmcolumn8 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 7 Then bln_pmcolumn7 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 6 Then bln_pmcolumn6 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 5 Then bln_pmcolumn5 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 4 Then bln_pmcolumn4 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 3 Then bln_pmcolumn3 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 2 Then bln_pmcolumn2 = True
            If GlobalSettings.udtInvParameterDet.NumberofParameter >= 1 Then bln_pmcolumn1 = True

            ' These nine leading columns take array indexes 0 to 8 in every row. Their order must
            ' match the order in which both row builders below fill listviewarray.
            MastList.Columns.Add("Process Bom Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Process Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Work Area", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Mode Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Param Y/N", 100, HorizontalAlignment.Left)

            ' Parameter columns are added only for the enabled flags and always in order 1 to 12.
            ' A row therefore holds exactly as many parameter cells as there are flags set.
            If bln_pmcolumn1 = True Then MastList.Columns.Add("Param1", 100, HorizontalAlignment.Left)
            If bln_pmcolumn2 = True Then MastList.Columns.Add("Param2", 100, HorizontalAlignment.Left)
            If bln_pmcolumn3 = True Then MastList.Columns.Add("Param3", 100, HorizontalAlignment.Left)
            If bln_pmcolumn4 = True Then MastList.Columns.Add("Param4", 100, HorizontalAlignment.Left)
            If bln_pmcolumn5 = True Then MastList.Columns.Add("Param5", 100, HorizontalAlignment.Left)
            If bln_pmcolumn6 = True Then MastList.Columns.Add("Param6", 100, HorizontalAlignment.Left)
            If bln_pmcolumn7 = True Then MastList.Columns.Add("Param7", 100, HorizontalAlignment.Left)
            If bln_pmcolumn8 = True Then MastList.Columns.Add("Param8", 100, HorizontalAlignment.Left)
            If bln_pmcolumn9 = True Then MastList.Columns.Add("Param9", 100, HorizontalAlignment.Left)
            If bln_pmcolumn10 = True Then MastList.Columns.Add("Param10", 100, HorizontalAlignment.Left)
            If bln_pmcolumn11 = True Then MastList.Columns.Add("Param11", 100, HorizontalAlignment.Left)
            If bln_pmcolumn12 = True Then MastList.Columns.Add("Param12", 100, HorizontalAlignment.Left)

            ' The ten trailing columns follow the parameter columns. With all twelve parameters
            ' on, they occupy indexes 21 to 30.
            MastList.Columns.Add("Source Location", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Process Location", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Worker Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Labour Charges", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Machine Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Transfer To/From", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Base Item", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Wastage Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Remark1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Remark2", 100, HorizontalAlignment.Left)
            FillListViewHeadingBold(MastList)
            ' FldConst is the write cursor into listviewarray. It moves forward once per column,
            ' even when a value is null, so each value lands under the heading of its own column.
            Dim FldConst As Integer = 0
            ' The array has 31 slots, indexes 0 to 30. That equals the widest possible row: 9
            ' leading columns, plus 12 parameter columns, plus 10 trailing columns.
            Dim listviewarray(30) As String
            Dim lvItem As System.Windows.Forms.ListViewItem
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Repainting is suspended while rows are added. The matching EndUpdate runs after both
            ' branches, at the end of the method.
            MastList.BeginUpdate()
            Dim wherecol As String = GetUserRestrictedFilter(208, "")
            SetColumnsList("PBOMList", MastList)
            Dim strsql As String
            Dim strsql1 As String
            Dim rsTemp As New ADODB.Recordset
            Dim Rs1 As New ADODB.Recordset
            Dim parentcode As Long = -99999
            ' The header query pulls each master with its item name and unit name, resolved by
            ' subqueries on v1 and v2, and its quantity in v3. The clause is left ending in
            ' "where" so that the optional code filter can be joined on with "and".
            strsql = "select code,Mastertype,Name,Alias,(select m1.name from master1 as m1 where m1.code=master1.v1) as IName,(select m1.name from master1 as m1 where m1.code=master1.v2) as UName,v3 from master1 where "
            ' The chosen master's name is turned into its code and placed before the mastertype
            ' condition. With the filter off, the clause begins directly with mastertype.
            If ReportFilters(0) = "Y" Then
                strsql = strsql & " code = " & MasterData.MasterName2Code(CStr(ReportFilters(1)), 208, 0) & " and "
            End If
            ' The user-restricted filter follows the mastertype condition. Sorting by name fixes
            ' the order of the header rows, and therefore the order of the groups.
            strsql = strsql & " mastertype=" & 208 & " " & GetUserRestrictedFilter(208, "") & " order by name "
            rsTemp = QueryExecutor.RunSqlQueryReturn(strsql, 1)
            ' The counter starts at 1, so the first master already shows progress. For example,
            ' with 3 masters the bar reads CInt(33.3) = 33, then 67, then 100.
            ProgressCounter = 1
            ' If no master matches, the loop is skipped entirely. The list is then left with only
            ' its columns, and the closing steps still run.
            If rsTemp.RecordCount > 0 Then
                While rsTemp.EOF <> True
                    PrgressBar.Value = CInt(ProgressCounter / rsTemp.RecordCount * 100)
                    PrgressBar.Visible = True
                    ProgressCounter = ProgressCounter + 1
                    ' Clearing the whole array before each row matters because many cells are
                    ' written only when their field is not null. Without it, a null field would
                    ' show the previous row's value.
                    For int1 As Integer = 0 To UBound(listviewarray)
                        listviewarray(int1) = ""
                    Next
                    FldConst = 0
                    ' The header row holds the master's name and alias. The process and work area
                    ' cells are blank, and the mode type is a fixed label. The item name, the
                    ' quantity from v3 and the unit name come from the header query, and Param Y/N
                    ' is left blank.
                    If IsDBNull(rsTemp.Fields("Name").Value) = False Then listviewarray(FldConst) = rsTemp.Fields("Name").Value
                    FldConst = FldConst + 1
                    If IsDBNull(rsTemp.Fields("Alias").Value) = False Then listviewarray(FldConst) = rsTemp.Fields("Alias").Value
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = "Item To be produced"
                    FldConst = FldConst + 1
                    If IsDBNull(rsTemp.Fields("IName").Value) = False Then listviewarray(FldConst) = rsTemp.Fields("IName").Value
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = format(rsTemp.Fields("v3").Value, 2)
                    FldConst = FldConst + 1
                    If IsDBNull(rsTemp.Fields("UName").Value) = False Then listviewarray(FldConst) = rsTemp.Fields("UName").Value
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    ' The header row has no parameter values. The cursor still advances past every
                    ' enabled parameter column, so that the trailing blanks stay aligned.
                    If bln_pmcolumn1 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If

                    If bln_pmcolumn2 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn3 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn4 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn5 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn6 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn7 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn8 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn9 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn10 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn11 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If
                    If bln_pmcolumn12 = True Then
                        listviewarray(FldConst) = ""
                        FldConst = FldConst + 1
                    End If

                    ' Only three of the ten trailing slots are blanked here. The remaining slots
                    ' are already empty from the clearing at the start of the row, and a
                    ' ListViewItem shows empty strings as blank cells.
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    listviewarray(FldConst) = ""
                    FldConst = FldConst + 1
                    FillArray(MastList, listviewarray, 0, 1, 1, 1, 0)
                    lvItem = New ListViewItem(listviewarray)
                    ' The Tag has the form "code;mastertype;", for example "1500;208;" for a
                    ' master with code 1500. Every detail row below gets this same Tag, so a
                    ' header and its lines carry an identical Tag.
                    lvItem.Tag = rsTemp.Fields("code").Value & ";" & rsTemp.Fields("Mastertype").Value & ";"
                    MastList.Items.Add(lvItem)
                    ' The detail query reads this master's ProcessBomMaster lines. It turns each
                    ' code column into a name through a LEFT JOIN on master1, so a missing code
                    ' gives a null name instead of dropping the line.
                    strsql1 = "SELECT pm.Srno,pm.MasterCode as master_code,m1.Name  AS named,m1.alias, m2.Name  AS named1, pm.WorkArea as WorkAreaa, pm.ModeType as model_type,m3.Name  AS iname, pm.v1 as qty, m4.Name  AS unamed,"
                    strsql1 = strsql1 & "pm.ParamYesNo as YN_Param,  pp.p1 as param1, pp.p2 as param2, pp.p3 as param3, pp.p4 as param4, pp.p5 as param5, pp.p6 as param6, pp.p7 as param7, pp.p8 as param8, pp.p9 as param9, pp.p10 as param10, pp.p11 as param11, pp.p12 as param12"
                    strsql1 = strsql1 & ", m5.Name  AS mcname, m6.Name  AS binname, m7.Name  AS processMC, m8.Name  AS workername, pm.wastageunit as Labour_Charges,"
                    strsql1 = strsql1 & "  m10.Name AS machinename, pm.BaseItem as Base_Item, pm.WastageType as Wastage_Type, pm.Remark as Remark_1, pm.Remark1 as Remark_2"
                    ' Each join is wrapped in its own level of parentheses. The ten opening
                    ' parentheses here match the ten joins: m1 to m8, m10 and pp.
                    strsql1 = strsql1 & " FROM ((((((((((ProcessBomMaster as pm "
                    strsql1 = strsql1 & " LEFT JOIN master1 as m1  ON m1.code  = pm.MasterCode)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m2  ON m2.code  = pm.ProcessCode)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m3  ON m3.code  = pm.ItemCode)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m4  ON m4.code  = pm.Unit)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m5  ON m5.code  = pm.mc)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m6  ON m6.code  = pm.bin)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m7  ON m7.code  = pm.ProcessMC)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m8  ON m8.code  = pm.Worker)"
                    strsql1 = strsql1 & " LEFT JOIN master1 as m10 ON m10.code = pm.machine)"
                    strsql1 = strsql1 & " LEFT JOIN ProcessBomParameter as pp "
                    ' Parameter rows are matched on master code and item code, and on a grid
                    ' number one less than the line's Srno. For example, BOM line Srno 3 picks up
                    ' the parameter row with GridSrNo 2.
                    strsql1 = strsql1 & "  ON pp.Mastercode = pm.MasterCode AND (pp.GridSrNo + 1) = pm.Srno AND pp.ItemCode = pm.ItemCode)"
                    ' A tab separates the join text from WHERE. Ordering by Srno lists the lines
                    ' in their stored sequence under the header row.
                    strsql1 &= vbTab & "WHERE pm.mastercode =  " & rsTemp.Fields("code").Value & " order by Srno"
                    Rs1 = QueryExecutor.RunSqlQueryReturn(strsql1, 1)
                    ' A master with no lines keeps only its header row.
                    If Rs1.RecordCount > 0 Then
                        Do While Rs1.EOF <> True
                            For int1 As Integer = 0 To UBound(listviewarray)
                                listviewarray(int1) = ""
                            Next
                            FldConst = 0
                            ' With filter 3 on, each detail row repeats the BOM name taken from
                            ' the m1 join and the alias taken from the header recordset. With it
                            ' off, those two cells stay blank and the cursor jumps past both.
                            If ReportFilters(3) = "Y" Then
                                If IsDBNull(Rs1.Fields("named").Value) = False Then listviewarray(FldConst) = Rs1.Fields("named").Value
                                FldConst = FldConst + 1
                                If IsDBNull(rsTemp.Fields("Alias").Value) = False Then listviewarray(FldConst) = rsTemp.Fields("Alias").Value
                                FldConst = FldConst + 1
                            Else
                                FldConst = FldConst + 2
                            End If
                            If IsDBNull(Rs1.Fields("named1").Value) = False Then listviewarray(FldConst) = Rs1.Fields("named1").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("WorkAreaa").Value) = False Then listviewarray(FldConst) = Rs1.Fields("WorkAreaa").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("model_type").Value) = False Then listviewarray(FldConst) = Rs1.Fields("model_type").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("iname").Value) = False Then listviewarray(FldConst) = Rs1.Fields("iname").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("qty").Value) = False Then listviewarray(FldConst) = Rs1.Fields("qty").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("unamed").Value) = False Then listviewarray(FldConst) = Rs1.Fields("unamed").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("YN_Param").Value) = False Then listviewarray(FldConst) = format_YorN(Rs1.Fields("YN_Param").Value)
                            FldConst = FldConst + 1
                            If bln_pmcolumn1 = True Then
                                ' Each parameter code is turned into a name through
                                ' MasterParameterCode2Name. Fields p1 to p12 beyond the configured
                                ' count are never read, because their flags are off.
                                If IsDBNull(Rs1.Fields("param1").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param1").Value)
                                FldConst = FldConst + 1
                            End If

                            If bln_pmcolumn2 = True Then
                                If IsDBNull(Rs1.Fields("param2").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param2").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn3 = True Then
                                If IsDBNull(Rs1.Fields("param3").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param3").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn4 = True Then
                                If IsDBNull(Rs1.Fields("param4").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param4").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn5 = True Then
                                If IsDBNull(Rs1.Fields("param5").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param5").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn6 = True Then
                                If IsDBNull(Rs1.Fields("param6").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param6").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn7 = True Then
                                If IsDBNull(Rs1.Fields("param7").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param7").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn8 = True Then
                                If IsDBNull(Rs1.Fields("param8").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param8").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn9 = True Then
                                If IsDBNull(Rs1.Fields("param9").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param9").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn10 = True Then
                                If IsDBNull(Rs1.Fields("param10").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param10").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn11 = True Then
                                If IsDBNull(Rs1.Fields("param11").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param11").Value)
                                FldConst = FldConst + 1
                            End If
                            If bln_pmcolumn12 = True Then
                                If IsDBNull(Rs1.Fields("param12").Value) = False Then listviewarray(FldConst) = MasterData.MasterParameterCode2Name(Rs1.Fields("param12").Value)
                                FldConst = FldConst + 1
                            End If
                            ' Source Location is taken from the m5 name joined on pm.mc, and
                            ' Process Location from the m7 name joined on pm.ProcessMC.
                            If IsDBNull(Rs1.Fields("mcname").Value) = False Then listviewarray(FldConst) = Rs1.Fields("mcname").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("processMC").Value) = False Then listviewarray(FldConst) = Rs1.Fields("processMC").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("workername").Value) = False Then listviewarray(FldConst) = Rs1.Fields("workername").Value
                            FldConst = FldConst + 1
                            ' The Labour Charges cell is filled from pm.wastageunit, which the
                            ' query renames Labour_Charges.
                            If IsDBNull(Rs1.Fields("Labour_Charges").Value) = False Then listviewarray(FldConst) = Rs1.Fields("Labour_Charges").Value
                            FldConst = FldConst + 1

                            If IsDBNull(Rs1.Fields("machinename").Value) = False Then listviewarray(FldConst) = Rs1.Fields("machinename").Value
                            FldConst = FldConst + 1
                            ' Transfer To/From is derived from the mode type: "Input Goods" shows
                            ' "Raw Material", "Output Goods" shows "Next Process", and any other
                            ' value or null shows blank. The null test comes first under AndAlso,
                            ' so a DBNull is never compared with a string.
                            If IsDBNull(Rs1.Fields("model_type").Value) = False AndAlso Rs1.Fields("model_type").Value = "Input Goods" Then
                                listviewarray(FldConst) = "Raw Material"
                            ElseIf IsDBNull(Rs1.Fields("model_type").Value) = False AndAlso Rs1.Fields("model_type").Value = "Output Goods" Then
                                listviewarray(FldConst) = "Next Process"
                            Else
                                listviewarray(FldConst) = ""
                            End If
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("Base_Item").Value) = False Then listviewarray(FldConst) = format_YorN(Rs1.Fields("Base_Item").Value)
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("Wastage_Type").Value) = False Then listviewarray(FldConst) = Rs1.Fields("Wastage_Type").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("Remark_1").Value) = False Then listviewarray(FldConst) = Rs1.Fields("Remark_1").Value
                            FldConst = FldConst + 1
                            If IsDBNull(Rs1.Fields("Remark_2").Value) = False Then listviewarray(FldConst) = Rs1.Fields("Remark_2").Value
                            FldConst = FldConst + 1

                            ' Each detail row is finished exactly like the header row, and gets
                            ' the parent master's Tag instead of a Tag of its own.
                            FillArray(MastList, listviewarray, 0, 1, 1, 1, 0)
                            lvItem = New ListViewItem(listviewarray)
                            lvItem.Tag = rsTemp.Fields("code").Value & ";" & rsTemp.Fields("Mastertype").Value & ";"
                            MastList.Items.Add(lvItem)
                            ' The inner recordset moves on line by line. The outer recordset moves
                            ' only after all of this master's lines have been added.
                            Rs1.MoveNext()
                        Loop
                    End If
                    rsTemp.MoveNext()
                End While
            End If
        End If
        ' Painting resumes here after either branch, so the list shows all added rows at once.
        MastList.EndUpdate()
        ' The column sums come back as a new array that replaces the caller's footer array,
        ' through the ByRef parameter.
        Throw_Total_Footer = GetSumOfColumns(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ' Both global flags end as True after every call, the same state that the abort branch
        ' sets.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub
End Class
