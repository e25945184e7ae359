' Fills a ListView with a hierarchical trial balance. Each group or account returned by a
' hierarchy query becomes one indented row showing opening, movement and closing amounts, and
' optional red sub-rows can follow it. A single method does the work in order: it rebuilds the
' columns, sets header labels from ReportFilters, picks one of two SQL shapes by
' DatabaseHandles.ActiveModel, then walks the recordset, getting amounts from ClosingAmount or
' GroupClosing and adding footer totals into Throw_Total_Footer. State is shared with the rest of
' the module through ReportState flags, ProgressCounter and the ByRef ReportReload, which together
' decide whether a call builds the report or stops a running one.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is ALL or GROUP, 1 the group name or list, 2 and 3 the
    ''' from/to dates, 4 the master1 column used as row caption, 5 "Y" for separate Dr/Cr columns, 6
    ''' and 7 "N" to drop zero rows, 11 "N" to fetch type-1 amounts, 12 "Y" for sub-rows.
    ''' Throw_Total_Footer uses the same indexes as the row cells and is replaced by
    ''' AccountDrCrTotDiff's result at the end.
    ''' </summary>
    Public Sub LoadDetail_Hierar_Trial(ByRef LableHading As Label, ByRef Label11 As Label, PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                                     ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                                     ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call made while a report is loaded and RefreshReport is ticked does not rebuild
        ' anything. It only raises the abort flags and hides the progress bar, and DoEvents lets
        ' the UI repaint. ReportReload is ByRef, so the caller keeps the flag that routes the next
        ' call here.
        If RefreshReport.Checked And ReportReload Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so the next call with RefreshReport checked takes the stop
            ' branch instead of starting a second build.
            ReportReload = True
            LableHading.Text = "Trial Bal. (Tree View Detailed)"
            ' Items and columns are both cleared because the column count differs between split
            ' Dr/Cr mode (seven columns) and single-balance mode (five), so rows from an earlier
            ' run would not line up.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            FrameVisibility(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)
            ' With ReportFilters(5) = "Y" each balance gets a Dr. and a Cr. column. The
            ' cell-filling code below relies on this order, with the Dr. side always at the lower
            ' index.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Opening Bal (Dr.)", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Opening Bal (Cr.)", 200, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Closing Bal (Dr.)", 200, HorizontalAlignment.Right)
                MastList.Columns.Add("Closing Bal (Cr.)", 200, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
            End If

            SetDoubleBuffers(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Runs only after every column has been added, so the layout keyed by
            ' "ClosingTrialHierarchicalDetailed" sees the full column set for the mode chosen
            ' above.
            ReportLayoutAppliedOrder("ClosingTrialHierarchicalDetailed", MastList)

            ' One row buffer is reused for every ListViewItem. Each record starts by blanking the
            ' slots this method writes, so values from the previous row cannot leak into the next.
            Dim Master_Details(10) As String
            ' Any ReportFilters(0) value other than "ALL" shows the group name, not only "GROUP".
            If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "All Groups"
            If ReportFilters(0) <> "ALL" Then Lbl_Header4.Text = "Group Name : " & ReportFilters(1)

            'Prepare Report Header
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                ' When the company date type matches DateFormatTag the dates go through
                ' ReportDateFormat. Otherwise they are parsed with CDate and printed as
                ' dd-MM-yyyy.
                Lbl_Header5.Text = "From : " & ReportDateFormat(ReportFilters(2)) & " To : " & ReportDateFormat(ReportFilters(3))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            Dim MastSplit(10) As String

            Dim SQLString As String
            Dim Master_RecordSet As ADODB.Recordset
            Dim Master_RecordSet2 As ADODB.Recordset
            ' Both query shapes return FullPath, code, name, Pname, parent and mastertype columns.
            ' The depth column is named Levels here and Level in the recursive form, which is why
            ' the indent loop below reads different field names.
            If DatabaseHandles.ActiveModel = "Acc_Model" Then
                ' Joins master1 to itself four times going upward (sg3 is the parent, sg2 the
                ' grandparent, then sg1, then grp), so FullPath holds at most four ancestors and
                ' Levels ranges from 0 to 4. Example: an account "Cash" under "Current Assets"
                ' under root "Assets" gives " > Assets > Current Assets > Cash" with Levels 2.
                ' Sorting by this root-first path puts each parent ahead of its children, because
                ' the parent's path is a prefix of theirs.
                SQLString = "  select  * from (SELECT "
                SQLString = SQLString & " iif(grp.Name is null, '',' > ' &  grp.Name) "
                SQLString = SQLString & " & IIf(iif(sg1.Name is null, '',sg1.Name) <> '', ' > ' & sg1.Name, '') "
                SQLString = SQLString & " & IIf(iif(sg2.Name is null, '',sg2.Name) <> '', ' > ' & sg2.Name, '') "
                SQLString = SQLString & " & IIf(iif(sg3.Name is null, '',sg3.Name ) <> '', ' > ' & sg3.Name, '') "
                SQLString = SQLString & " & ' > ' & itm.Name AS FullPath,itm.parentgrp"
                SQLString = SQLString & ",(select name from master1 where code = itm.parentgrp) as parentname   "
                SQLString = SQLString & ", itm.Code "
                ' Pname is whichever master1 column ReportFilters(4) names, placed directly into
                ' the SQL text, and it becomes each row's caption.
                SQLString = SQLString & ",itm.Name, itm." & ReportFilters(4) & " AS Pname "
                SQLString = SQLString & " ,itm.MasterType "
                SQLString = SQLString & " ,(0 + IIF(sg3.Name IS NOT NULL, 1, 0)+ IIF(sg2.Name IS NOT NULL, 1, 0)+ IIF(sg1.Name IS NOT NULL, 1, 0) + IIF(grp.Name IS NOT NULL, 1, 0)) AS Levels"
                SQLString = SQLString & "       FROM"
                SQLString = SQLString & " ((((master1 AS itm"
                SQLString = SQLString & " LEFT JOIN master1 AS sg3 ON itm.parentgrp = sg3.Code )"
                SQLString = SQLString & " LEFT JOIN master1 AS sg2 ON sg3.parentgrp = sg2.Code )"
                SQLString = SQLString & " LEFT JOIN master1 AS sg1 ON sg2.parentgrp = sg1.Code )"
                SQLString = SQLString & " LEFT JOIN master1 AS grp ON sg1.parentgrp = grp.Code)"
                SQLString = SQLString & "       WHERE "
                SQLString = SQLString & " itm.MasterType in ( 1,2) "
                ' In GROUP mode a row passes only if its own code or its direct parent is in the
                ' list, so deeper descendants are not reached by this filter. The text returned by
                ' Remove_Last_Character_Pass_Departmentcode is followed directly by -1 in each IN
                ' list, which makes -1 the last member.
                If ReportFilters(0) = "GROUP" Then SQLString = SQLString & " and ( itm.code in ( " & Remove_Last_Character_Pass_Departmentcode(CStr(ReportFilters(1)), False) & "-1) or itm.parentgrp  in (" & Remove_Last_Character_Pass_Departmentcode(CStr(ReportFilters(1)), False) & "-1))"
                SQLString = SQLString & " ) as vvk"
                SQLString = SQLString & "       ORDER BY"
                SQLString = SQLString & "       FullPath,  Code"
            Else
                ' The recursive CTE works in two steps. The anchor picks the starting type-1 rows
                ' at Level 0, and each recursion adds children of type 1 or 2 with Level + 1 and
                ' FullPath extended by " > " plus the child's name. Unlike the Acc_Model query,
                ' there is no fixed depth limit and no leading separator.
                SQLString = "   WITH HierarchyCTE AS ("
                SQLString = SQLString & " SELECT"
                SQLString = SQLString & " Code,"
                SQLString = SQLString & " Name," & ReportFilters(4) & " as Pname, "
                SQLString = SQLString & " ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
                SQLString = SQLString & " MasterType,"
                SQLString = SQLString & " CAST(Name AS VARCHAR(MAX)) AS FullPath,"
                SQLString = SQLString & " 0 AS Level"
                SQLString = SQLString & " FROM master1 as m WHERE "
                If ReportFilters(0) = "GROUP" Then
                    ' In GROUP mode the anchor is the single code MasterName2Code returns for
                    ' ReportFilters(1). The recursive step below instead tests the list form of
                    ' the same filter value.
                    SQLString = SQLString & "    m.code =  " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 1, 0L)
                Else
                    SQLString = SQLString & "         (ParentGrp = 0 Or ParentGrp Is NULL)"
                End If

                SQLString = SQLString & "   AND MasterType = 1"
                SQLString = SQLString & "         UNION ALL"
                SQLString = SQLString & " SELECT"
                SQLString = SQLString & "     m.Code,"
                SQLString = SQLString & "     m.Name,m." & ReportFilters(4) & " as Pname, "
                SQLString = SQLString & "     m.ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
                SQLString = SQLString & "     m.MasterType,"
                SQLString = SQLString & "     CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),"
                SQLString = SQLString & "     h.Level + 1"
                SQLString = SQLString & " FROM master1 as m"
                SQLString = SQLString & " INNER JOIN HierarchyCTE as h ON m.ParentGrp = h.Code"
                SQLString = SQLString & " WHERE m.MasterType IN (1, 2)"
                ' Applied at every recursion step, so a child is kept only if its code or its
                ' parent is in the list, and a branch stops growing at the first row that fails.
                If ReportFilters(0) = "GROUP" Then SQLString = SQLString & " and ( m.code in ( " & Remove_Last_Character_Pass_Departmentcode(CStr(ReportFilters(1)), False) & "-1) or m.parentgrp  in (" & Remove_Last_Character_Pass_Departmentcode(CStr(ReportFilters(1)), False) & "-1))"
                SQLString = SQLString & " )"
                SQLString = SQLString & " SELECT *"
                SQLString = SQLString & " FROM HierarchyCTE   h    inner join master2 m2  on m2.code = h.code "
                ' Only hierarchy rows whose master2 record has v16 = 0 reach the report. Rows with
                ' no master2 match are dropped by the inner join.
                SQLString = SQLString & " where m2.v16 = 0"
                ' Ordering by FullPath keeps each subtree directly below its parent, and Level
                ' then Code break ties between equal paths.
                SQLString = SQLString & " ORDER BY h.FullPath, h.Level, h.Code"
            End If

            Dim SPCE As String = ""
            Master_RecordSet = New ADODB.Recordset
            Master_RecordSet2 = New ADODB.Recordset
            Master_RecordSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLString, 1)

            ' ProgressCounter is not local, so it is reset here; it starts at 1 and is advanced
            ' after each progress update.
            ProgressCounter = 1

            Dim List_Index As Integer = 0
            Dim Debit As Double
            Dim Credit As Double
            Dim Opening As Double
            Dim Closing As Double
            ' BeginUpdate stops repainting while rows are added. Both exits from the loop, the
            ' abort exit and normal completion, call EndUpdate to match it.
            MastList.BeginUpdate()

            While Not Master_RecordSet.EOF
                ' Precondition: ReportState.reportAbort must be False when the loop starts. This
                ' method never clears it and both of its branches set it True. Once it is set, the
                ' loop stops at the next row and the footer totals are left unconverted.
                If ReportState.reportAbort Then MastList.EndUpdate() : Exit Sub
                ' Example: with 40 records, the first row assigns (1/40)*100 = 2.5 to the integer
                ' Value and the last row assigns 40/40*100 = 100.
                PrgressBar.Value = (ProgressCounter / Master_RecordSet.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                Master_Details(0) = ""
                Master_Details(1) = ""
                Master_Details(2) = ""
                Master_Details(3) = ""
                Master_Details(4) = ""
                Master_Details(5) = ""
                Master_Details(6) = ""
                Master_Details(7) = ""
                Master_Details(8) = ""
                Master_Details(9) = ""
                ' Amounts are reset for every row, so a type-1 row whose amounts are not fetched
                ' (ReportFilters(11) not "N") tests as zero instead of carrying the previous row's
                ' figures.
                List_Index = 0
                Debit = 0
                Credit = 0
                Opening = 0
                Closing = 0
                SPCE = ""
                ' The indent is depth + 1 spaces, because the For loop runs from 0 to the depth
                ' inclusive: depth 0 gives one space, depth 3 gives four.
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    For i As Object = 0 To Master_RecordSet.Fields("levels").Value
                        SPCE &= " "
                    Next
                Else
                    For i As Object = 0 To Master_RecordSet.Fields("level").Value
                        SPCE &= " "
                    Next
                End If
                ' Type-1 rows take their amounts from ClosingAmount, and only when
                ' ReportFilters(11) is "N". All other rows call GroupClosing, which also receives
                ' the parent code. Both return a ";"-separated string read as closing, opening,
                ' debit and credit at positions 0 to 3.
                If Master_RecordSet.Fields("mastertype").Value = 1 Then
                    If ReportFilters(11) = "N" Then
                        MastSplit = Split(ClosingAmount(Master_RecordSet.Fields("code").Value, ReportFilters(3), True, ReportFilters(2)), ";")
                        Closing = MastSplit(0)
                        Opening = MastSplit(1)
                        Debit = MastSplit(2)
                        Credit = MastSplit(3)
                    End If
                    ' With ReportFilters(7) = "N", a type-1 row is skipped when FormatAmount2
                    ' gives 0 for closing, debit and credit at the currency's decimal places;
                    ' opening is not part of this test. If the amounts were not fetched, all three
                    ' are 0, so every such type-1 row is skipped.
                    If ReportFilters(7) = "N" AndAlso NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 AndAlso NumberToWords.FormatAmount2(Debit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 AndAlso NumberToWords.FormatAmount2(Credit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                        GoTo CHK
                    End If
                Else
                    ' The same zero test for these rows uses ReportFilters(6). CDbl on ParentGrp
                    ' and CDate on both date filters require those values to convert, so ParentGrp
                    ' must be non-null here.
                    MastSplit = Split(GroupClosing(CDbl(Master_RecordSet.Fields("code").Value), CDate(ReportFilters(3)), CDbl(Master_RecordSet.Fields("ParentGrp").Value), True, CDate(ReportFilters(2))), ";")
                    Closing = MastSplit(0)
                    Opening = MastSplit(1)
                    Debit = MastSplit(2)
                    Credit = MastSplit(3)
                    If ReportFilters(6) = "N" AndAlso NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 AndAlso NumberToWords.FormatAmount2(Debit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 AndAlso NumberToWords.FormatAmount2(Credit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                        GoTo CHK2
                    End If
                End If
                ' Cell 0 holds the indented caption. List_Index then walks the remaining cells,
                ' and each branch below advances it by the same amount whether or not it writes,
                ' so every column stays aligned.
                Master_Details(List_Index) = SPCE & Master_RecordSet.Fields("pname").Value ' Account Description
                List_Index = List_Index + 1
                If ReportFilters(5) = "Y" Then
                    If Master_RecordSet.Fields("mastertype").Value = 1 Then
                        If ReportFilters(11) = "N" Then
                            ' Split mode example: an opening of -150.5 is written as 150.5 into
                            ' cell 1, the Opening Dr. column, and List_Index jumps to 3. An
                            ' opening of 80 leaves cell 1 empty, goes into cell 2, and also ends
                            ' at 3. For type-1 rows without fetched amounts, both cells stay
                            ' empty.
                            If NumberToWords.FormatAmount2(Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then
                                Master_Details(List_Index) = NumberToWords.FormatAmount2(Opening * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                List_Index = List_Index + 2
                            Else
                                List_Index = List_Index + 1
                                Master_Details(List_Index) = NumberToWords.FormatAmount2(Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)  ' Opening
                                List_Index = List_Index + 1
                            End If
                        Else
                            List_Index = List_Index + 2
                        End If
                    Else
                        ' Rows other than type 1 also add their value into Throw_Total_Footer at
                        ' the same cell index. A blank slot is first set to 0 so the addition
                        ' starts from a number, and the sum is stored back as FormatAmount2
                        ' output. Type-1 rows never add to the footer.
                        If NumberToWords.FormatAmount2(Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then
                            Master_Details(List_Index) = NumberToWords.FormatAmount2(Opening * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                            Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + (Opening * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                            List_Index = List_Index + 2
                        Else
                            List_Index = List_Index + 1
                            Master_Details(List_Index) = NumberToWords.FormatAmount2(Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' Opening
                            If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                            Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                            List_Index = List_Index + 1
                        End If
                    End If
                Else
                    If Master_RecordSet.Fields("mastertype").Value = 1 Then
                        If ReportFilters(11) = "N" Then
                            ' In single-column mode the signed opening goes through
                            ' AccountRepLoadCrDr together with Label11. The footer keeps the
                            ' signed sum and converts it the same way after the loop.
                            Master_Details(List_Index) = AccountRepLoadCrDr(Opening, Label11) 'Account Balance
                            List_Index = List_Index + 1
                        Else
                            List_Index = List_Index + 1
                        End If
                    Else
                        Master_Details(List_Index) = AccountRepLoadCrDr(Opening, Label11)  ' Opening 
                        If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                        Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Opening, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                        List_Index = List_Index + 1
                    End If
                End If
                ' Credit is written before debit, so cells 2 and 3 hold credit then debit in
                ' single mode, and cells 3 and 4 in split mode.
                Master_Details(List_Index) = NumberToWords.FormatAmount2(Credit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Master_RecordSet.Fields("mastertype").Value = 2 Then ' cr 
                    If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                    Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Credit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                End If
                List_Index = List_Index + 1
                Master_Details(List_Index) = NumberToWords.FormatAmount2(Debit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Master_RecordSet.Fields("mastertype").Value = 2 Then ' dr 
                    If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                    Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Debit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                End If
                List_Index = List_Index + 1
                ' Closing follows the same placement as opening. A negative value goes positive
                ' into cell 5, the Closing Dr. column, in split mode; others go into cell 6. This
                ' fills positions up to 6 in split mode and up to 4 in single mode.
                If ReportFilters(5) = "Y" Then
                    If Master_RecordSet.Fields("mastertype").Value = 1 Then
                        If ReportFilters(11) = "N" Then
                            If NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then
                                Master_Details(List_Index) = NumberToWords.FormatAmount2(Closing * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' closing
                                List_Index = List_Index + 2
                            Else
                                List_Index = List_Index + 1
                                Master_Details(List_Index) = NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' closing
                                List_Index = List_Index + 1
                            End If
                        Else
                            List_Index = List_Index + 2
                        End If
                    Else
                        If NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then
                            Master_Details(List_Index) = NumberToWords.FormatAmount2(Closing * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' closing
                            If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                            Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + (Closing * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                            List_Index = List_Index + 2
                        Else
                            List_Index = List_Index + 1
                            Master_Details(List_Index) = NumberToWords.FormatAmount2(Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' closing
                            If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                            Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                            List_Index = List_Index + 1
                        End If
                    End If
                Else
                    If Master_RecordSet.Fields("mastertype").Value = 1 Then
                        If ReportFilters(11) = "N" Then
                            Master_Details(List_Index) = AccountRepLoadCrDr(Closing, Label11) ' closing
                            List_Index = List_Index + 1
                        Else
                            List_Index = List_Index + 1
                        End If
                    Else
                        Master_Details(List_Index) = AccountRepLoadCrDr(Closing, Label11) ' closing
                        If Len(Trim(Throw_Total_Footer(List_Index))) = 0 Then Throw_Total_Footer(List_Index) = 0
                        Throw_Total_Footer(List_Index) = NumberToWords.FormatAmount2(Throw_Total_Footer(List_Index) + Closing, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) ' total
                        List_Index = List_Index + 1
                    End If
                End If
                Dim lst As ListViewItem
                lst = New ListViewItem(Master_Details)
                ' Only type-2 rows get the chocolate colour and a Tag. The Tag is a ";"-separated
                ' string of fixed fields plus the row's Name, both date filters and
                ' ReportFilters(4); type-1 rows keep no Tag.
                If Master_RecordSet.Fields("mastertype").Value = 2 Then
                    lst.ForeColor = Color.Chocolate
                    lst.Tag = "Rep5026;" & Master_RecordSet.Fields("Name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                End If
                MastList.Items.Add(lst)
                ' With ReportFilters(12) = "Y", each row that was not skipped runs an extra query
                ' keyed by its code, and every result is added as a red row under it.
                If ReportFilters(12) = "Y" Then
                    ' Cells 0 to 6 are cleared so the sub-rows show only their caption text and no
                    ' amounts.
                    Master_Details(0) = ""
                    Master_Details(1) = ""
                    Master_Details(2) = ""
                    Master_Details(3) = ""
                    Master_Details(4) = ""
                    Master_Details(5) = ""
                    Master_Details(6) = ""
                    ' FilteredData builds two sums for each pcode1. The first is v12 of type-2
                    ' master1 rows whose master2 has v16 = 1 and v17 equal to the current code.
                    ' The second is the tran2 v8 total of trantype 0 rows with mastercode1 equal
                    ' to the current code, v24 different from it, and t3 not 'PDC'. Both parts
                    ' exclude the listed parent groups. The sums are then matched to a hierarchy
                    ' built from the root rows to get a Name and path order.
                    SQLString = "         WITH FilteredData AS (    SELECT SUM(opening1) AS opening,  SUM(bal1) AS bal, pcode1    FROM ( SELECT  m.v12 AS opening1,            m.code AS pcode1,  0 AS bal1        FROM master1 AS m     "
                    SQLString = SQLString & "           LEFT JOIN master2 ON master2.code = m.code        WHERE   m.mastertype = 2    AND m.parentgrp NOT IN (122,123,124,126,125,127,115,108,-1)  AND master2.v16 = 1    AND master2.v17 =" & Master_RecordSet.Fields("code").Value & "   "
                    SQLString = SQLString & "             GROUP BY m.code, m.v12    UNION ALL   SELECT  SUM(v8) AS opening1,            mo.v24 AS pcode1,   0 AS bal1         FROM tran2 AS mo   "
                    SQLString = SQLString & "   WHERE              trantype = 0            AND mo.v24 <> " & Master_RecordSet.Fields("code").Value & "             AND mo.mastercode1 = " & Master_RecordSet.Fields("code").Value & "                 "
                    SQLString = SQLString & "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)            AND mastercode1 IN ( SELECT code    FROM master1    WHERE mastertype = 2   AND parentgrp NOT IN (122,123,124,126,125,127,115,108,-1) )        GROUP BY mo.v24    ) AS vv1    GROUP BY pcode1),HierarchyCTE AS ("
                    SQLString = SQLString & "  SELECT         Code,        Name,        ParentGrp,        CAST(Name AS VARCHAR(MAX)) AS FullPath,  0 AS Level    FROM master1"
                    SQLString = SQLString & "  WHERE (ParentGrp = 0 OR ParentGrp IS NULL)        AND MasterType = 1    UNION ALL    SELECT         m.Code,        m.Name,        m.ParentGrp, CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),        h.Level + 1    FROM master1 m    INNER JOIN HierarchyCTE h ON m.ParentGrp = h.Code  "
                    SQLString = SQLString & "  WHERE m.MasterType IN (1,2))SELECT     h.FullPath,    h.Level,    h.Code,    h.Name,    f.opening AS TrailTotal,    f.bal AS TrailTotal2 FROM HierarchyCTE h INNER JOIN FilteredData f ON h.Code = f.pcode1 ORDER BY h.FullPath, h.Level, h.Code;"

                    Master_RecordSet2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLString, 1)
                    ' Each sub-row reuses the parent row's indent and reads "name : amount", with
                    ' the sign dropped and the amount formatted at a fixed 2 decimals.
                    If Master_RecordSet2.RecordCount > 0 Then
                        While Not Master_RecordSet2.EOF
                            If Master_RecordSet2.Fields("TrailTotal").Value < 0 Then
                                Master_Details(0) = SPCE & Master_RecordSet2.Fields("name").Value & " : " & NumberToWords.FormatAmount2(CDbl(Master_RecordSet2.Fields("TrailTotal").Value) * -1, 2)
                            Else
                                Master_Details(0) = SPCE & Master_RecordSet2.Fields("name").Value & " : " & NumberToWords.FormatAmount2(CDbl(Master_RecordSet2.Fields("TrailTotal").Value), 2)
                            End If
                            lst = New ListViewItem(Master_Details)
                            lst.ForeColor = Color.Red
                            MastList.Items.Add(lst)
                            Master_RecordSet2.MoveNext()
                        End While
                    End If
                End If
' Both labels lead straight to MoveNext, so a skipped row adds no cells, no footer totals and no
' sub-rows.
CHK2:
CHK:
                Master_RecordSet.MoveNext()
            End While
            ' In single mode, footer slots 1 (opening) and 4 (closing) hold signed sums. Blank
            ' slots become 0 and both are converted with AccountRepLoadCrDr. In split mode the
            ' footer already holds separate positive Dr. and Cr. totals, so no conversion is done.
            If ReportFilters(5) = "N" Then
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0

                Throw_Total_Footer(1) = AccountRepLoadCrDr(Throw_Total_Footer(1), Label11)
                Throw_Total_Footer(4) = AccountRepLoadCrDr(Throw_Total_Footer(4), Label11)
            End If
            ' The return value of AccountDrCrTotDiff replaces the ByRef array, so the caller
            ' receives that result rather than the raw accumulated totals.
            Throw_Total_Footer = AccountDrCrTotDiff(MastList, Throw_Total_Footer)
            MastList.EndUpdate()
            ' After a completed build the same flags as in the stop branch are raised and the
            ' progress bar is hidden.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
