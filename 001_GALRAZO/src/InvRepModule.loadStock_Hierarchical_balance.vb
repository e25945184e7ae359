' Builds a tree-style closing-stock list in MastList: groups and the items under them, each
' indented by depth, with quantity and, optionally, price and amount. One SQL query returns the
' hierarchy with a " > "-joined path for ordering; its form depends on
' DatabaseHandles.ActiveModel, a four-level self-join under "Acc_Model" and a recursive CTE
' otherwise. Each row's balance comes from ClStock_Group2 for groups or ClStock_Item2 for items,
' both returned as "qty;amount" text. Footer totals gather only top-level groups, each row's Tag
' carries drill-down parameters, and AppGlobals.reportAbort and tmpentercnt are raised on every
' exit.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Data.SQLite
Imports ADODB
Imports Excel1 = Microsoft.Office.Interop.Excel

Partial Public Class InvRepModule
    ''' <summary>
    ''' ReportFilters slots used here are: 0 group mode, 1 group name or list, 2 MC mode, 3 MC name,
    ''' 4 report date, 5 the column shown as the name, 6 "N" to hide zero rows, 7 "Y" for prices, 9
    ''' balance type; 8 is only passed into tags.
    ''' </summary>
    Sub loadStock_Hierarchical_balance(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Acnt_Module As String = DatabaseHandles.ActiveModel
        Dim RptRecCount As Long
        ' Once a load has set ReportReload, a call with Refresh checked rebuilds nothing; it only
        ' raises the flags, hides the progress bar and returns, leaving the current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Setting this makes the next call with Refresh checked take the early exit above.
        ReportReload = True

        LableHading.Text = "Stock Status (Tree View)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "Group : All Groups"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
        End If
        If ReportFilters.Item(2) = "ALL" Then
            Lbl_Header3.Text = "MC : All MC"
        ElseIf ReportFilters.Item(2) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(3)
        End If
        Lbl_Header5.Text = "Report As On : " & GetDisplayDate(ReportFilters.Item(4))
        MastList.Columns.Add("Group Name/Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount ", 120, HorizontalAlignment.Right)
        End If
        ResizeListview(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call DB_ListView("ClosingStockHierarchicalBalancesOnly", MastList)
        Dim TakenArry(0 To 5) As String

        Dim SectionTotal As Double = 0
        Dim Rate As Double = 0
        Dim Amount As Double = 0
        Dim StTotal() As String
        ReDim StTotal(0 To 4)

        Dim padingSpace As String = ""
        Dim Todate As Date
        ' "Closing Bal." uses the report date itself; any other value uses the day before, so a
        ' report date of 15-04 takes balances up to 14-04.
        If ReportFilters.Item(9) = "Closing Bal." Then
            Todate = ReportFilters.Item(4)
        Else
            Todate = Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters.Item(4))), "dd-MM-yyyy")
        End If

        Dim sqlst As String
        If Acnt_Module = "Acc_Model" Then
            sqlst = "  select  * from (SELECT "
            ' FullPath joins up to four ancestor names and the row's own name, skipping missing
            ' ancestors, so sorting by it places each group directly before its descendants.
            sqlst += " iif(grp.Name is null, '',' > ' &  grp.Name) "
            sqlst += " & IIf(iif(sg1.Name is null, '',sg1.Name) <> '', ' > ' & sg1.Name, '') "
            sqlst += " & IIf(iif(sg2.Name is null, '',sg2.Name) <> '', ' > ' & sg2.Name, '') "
            sqlst += " & IIf(iif(sg3.Name is null, '',sg3.Name ) <> '', ' > ' & sg3.Name, '') "
            sqlst += " & ' > ' & itm.Name AS FullPath,itm.parentgrp"
            sqlst += ",(select name from master1 where code = itm.parentgrp) as parentname   "
            sqlst += ", itm.Code "
            ' ReportFilters(5) is pasted in as a column name and becomes IName, the text displayed
            ' for the row.
            sqlst += ",itm.Name, itm." & ReportFilters.Item(5) & " AS IName, (select name from master1 where code = itm.v1) as unit"
            sqlst += " ,itm.MasterType "
            ' itmb marks items (type 6) as kept only when b18 is -1, while groups are always kept;
            ' the outer WHERE repeats the same test to drop the rest.
            sqlst += " ,IIF(itm.MasterType = 6 AND itm.b18 = -1, 'Y', IIF(itm.MasterType = 6, 'N', 'Y')) AS itmb"
            ' Levels counts the non-null ancestors, 0 to 4, and later sets the indentation.
            sqlst += " ,(0 + IIF(sg3.Name IS NOT NULL, 1, 0)+ IIF(sg2.Name IS NOT NULL, 1, 0)+ IIF(sg1.Name IS NOT NULL, 1, 0) + IIF(grp.Name IS NOT NULL, 1, 0)) AS Levels"
            sqlst += "       FROM"
            sqlst += " ((((master1 AS itm"
            sqlst += " LEFT JOIN master1 AS sg3 ON itm.parentgrp = sg3.Code )"
            sqlst += " LEFT JOIN master1 AS sg2 ON sg3.parentgrp = sg2.Code )"
            sqlst += " LEFT JOIN master1 AS sg1 ON sg2.parentgrp = sg1.Code )"
            sqlst += " LEFT JOIN master1 AS grp ON sg1.parentgrp = grp.Code)"
            sqlst += "       WHERE "
            sqlst += " itm.MasterType in ( 6,5) "
            If ReportFilters.Item(0) = "GROUP" Then
                ' The trailing -1 closes each IN list, so the helper's text must be empty or end
                ' with a comma; rows are kept when their own code or their direct parent is in the
                ' list.
                sqlst += " and ( itm.code in ( " & AccRemoveComma_set(ReportFilters.Item(1)) & "-1) or itm.parentgrp  in (" & AccRemoveComma_set(ReportFilters.Item(1)) & "-1))"
            End If
            sqlst += " AND IIF(itm.MasterType = 6 AND itm.b18 = -1, 'Y', IIF(itm.MasterType = 6, 'N', 'Y')) <> 'N') as vvk"
            sqlst += "       ORDER BY"
            sqlst += "       FullPath,  Code"
        Else
            ' The CTE anchors on type-5 groups, either the chosen group or the roots with
            ' ParentGrp 0 or NULL, then repeatedly adds children, growing FullPath and raising
            ' Level by one each step.
            sqlst = "   WITH HierarchyCTE AS ("
            sqlst += " SELECT"
            sqlst += " Code,"
            sqlst += " Name," & ReportFilters.Item(5) & " as iname, "
            sqlst += " ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
            sqlst += " MasterType,"
            sqlst += " CAST(Name AS VARCHAR(MAX)) AS FullPath,"
            sqlst += " 0 AS Level,"
            sqlst += " (SELECT name FROM master1 WHERE code = m.v1) AS Unit,"
            sqlst += " IIF(m.MasterType = 6 AND m.b18 = -1, 'Y', IIF(m.MasterType = 6, 'N', 'Y')) AS itmb"
            sqlst += " FROM master1 as m WHERE "
            If ReportFilters.Item(0) = "GROUP" Then
                sqlst += "    m.code =  " & MasterData.MasterName2Code(ReportFilters.Item(1), 5, 0)
            Else
                sqlst += "         (ParentGrp = 0 Or ParentGrp Is NULL)"
            End If
            sqlst += "   AND MasterType = 5"
            sqlst += "         UNION ALL"
            sqlst += " SELECT"
            sqlst += "     m.Code,"
            sqlst += "     m.Name,m." & ReportFilters.Item(5) & " as iname, "
            sqlst += "     m.ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
            sqlst += "     m.MasterType,"
            sqlst += "     CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),"
            sqlst += "     h.Level + 1,"
            sqlst += "     (SELECT name FROM master1 WHERE code = m.v1),"
            sqlst += " IIF(m.MasterType = 6 AND m.b18 = -1, 'Y', IIF(m.MasterType = 6, 'N', 'Y')) AS itmb"
            sqlst += " FROM master1 as m"
            sqlst += " INNER JOIN HierarchyCTE as h ON m.ParentGrp = h.Code"
            sqlst += " WHERE m.MasterType IN (5, 6)"
            If ReportFilters.Item(0) = "GROUP" Then
                ' With a group list, a child must itself be listed or have a listed parent, so the
                ' recursion stops below any row that meets neither test.
                sqlst += " and ( m.code in ( " & AccRemoveComma_set(ReportFilters.Item(1)) & "-1) or m.parentgrp  in (" & AccRemoveComma_set(ReportFilters.Item(1)) & "-1))"
            End If
            sqlst += " )"
            sqlst += " SELECT *"
            sqlst += " FROM HierarchyCTE"
            ' Items without b18 = -1 are removed only after the recursion; groups always stay.
            sqlst += " WHERE itmb <> 'N'"
            sqlst += " ORDER BY FullPath, Level, Code"
        End If

        Dim Rs As New Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(sqlst, 1)

        ' The counter starts at 1, so with 4 records the bar shows 25 on the first row and 100 on
        ' the last.
        RptRecCount = 1
        MastList.BeginUpdate()
        If Rs.RecordCount > 0 Then
            Do While Rs.EOF = False
                ' An abort jumps to s2, which skips AddingTotal2, so a partial list gets no totals
                ' row.
                If AppGlobals.reportAbort = True Then
                    GoTo s2
                End If

                PrgressBar.Value = (RptRecCount / Rs.RecordCount) * 100
                RptRecCount = RptRecCount + 1

                TakenArry(0) = "" ' Name
                TakenArry(1) = "" ' Unit
                TakenArry(2) = "" ' Qty.
                TakenArry(3) = "" 'Price
                TakenArry(4) = "" 'Amount
                TakenArry(5) = ""

                Amount = 0
                SectionTotal = 0
                Rate = 0
                padingSpace = ""


                If Acnt_Module = "Acc_Model" Then
                    ' The loop runs 0 To level, adding level+1 spaces: a root group at level 0
                    ' gets one space and its item at level 1 gets two.
                    For i2 = 0 To Rs.Fields.Item("levels").Value
                        padingSpace += " "
                    Next
                Else
                    For i2 = 0 To Rs.Fields.Item("level").Value
                        padingSpace += " "
                    Next
                End If

                'UNIVERSAL CODE FOR BOTH (ACCOUNT/STANDARD)
                If Rs.Fields.Item("mastertype").Value = 5 Then
                    ' Part 0 of the split text is the quantity; part 1, the amount, is read only
                    ' when prices are shown.
                    StTotal = Split(ClStock_Group2(Rs.Fields.Item("code").Value, Todate, ReportFilters.Item(2), "", ReportFilters.Item(3), "", ReportFilters.Item(7), False, ""), ";")
                    SectionTotal = StTotal(0)
                    If ReportFilters.Item(7) = "Y" Then
                        Amount = StTotal(1)
                    End If
                Else
                    StTotal = Split(ClStock_Item2(Rs.Fields.Item("code").Value, Todate, ReportFilters.Item(2), "", ReportFilters.Item(3), "", ReportFilters.Item(7), False, ""), ";")
                    SectionTotal = StTotal(0)
                    If ReportFilters.Item(7) = "Y" Then
                        Amount = StTotal(1)
                    End If
                End If

                'code end
                If ReportFilters.Item(6) = "N" And CDbl(GetDisplayFormatCurrency(SectionTotal, 2)) = 0 Then
                    Rs.MoveNext()
                    Continue Do
                End If
                TakenArry(0) = padingSpace & Rs.Fields.Item("iname").Value 'name
                ' Only items get a unit, and only when the lookup found one.
                If Rs.Fields.Item("mastertype").Value = 6 AndAlso Not IsDBNull(Rs.Fields.Item("unit").Value) Then
                    TakenArry(1) = Rs.Fields.Item("Unit").Value 'Unit
                End If

                TakenArry(2) = GetDisplayFormatQty(SectionTotal, InventorySettings.QtyDecimal) 'Qty
                ' Only groups with no parent or parent 0 feed the quantity footer; subgroups and
                ' items never add to it. A blank footer cell is seeded with 0 before the first
                ' addition.
                If Rs.Fields.Item("mastertype").Value = 5 AndAlso (IsDBNull(Rs.Fields.Item("Parentgrp").Value) OrElse Rs.Fields.Item("Parentgrp").Value = 0) Then
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = GetDisplayFormatQty(Throw_Total_Footer(2) + SectionTotal, InventorySettings.QtyDecimal)

                End If

                If ReportFilters.Item(7) = "Y" Then
                    ' Price is amount over quantity with the sign dropped, so 1500 over -60 gives
                    ' 25.
                    Rate = (Amount / (SectionTotal))
                    If Rate < 0 Then
                        Rate = Rate * -1
                    End If
                    TakenArry(3) = GetDisplayFormatCurrency(Rate, DefaultInfoSettings.CurrencyDecimalPlace) 'price

                    TakenArry(4) = GetDisplayFormatCurrency(Amount, DefaultInfoSettings.CurrencyDecimalPlace) 'Amount
                    If Rs.Fields.Item("mastertype").Value = 5 AndAlso (IsDBNull(Rs.Fields.Item("Parentgrp").Value) OrElse Rs.Fields.Item("Parentgrp").Value = 0) Then
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = GetDisplayFormatCurrency(Throw_Total_Footer(4) + Amount, DefaultInfoSettings.CurrencyDecimalPlace)


                    End If


                End If
                Display(MastList, TakenArry, 0, 1, 1, 1, Rs.Fields.Item("Code").Value)
                Dim objItem1 As New ListViewItem(TakenArry)

                ' Groups are bold, and any row with negative quantity is red.
                If Rs.Fields.Item("Mastertype").Value = 5 Then
                    objItem1.Font = New Font(objItem1.Font, FontStyle.Bold)
                End If
                If SectionTotal < 0 Then

                    objItem1.ForeColor = Color.Red
                End If

                If Rs.Fields.Item("mastertype").Value = 5 Then
                    ' The group tag opens the alphabetical balance report for that group, passing
                    ' the current filters; the item tag opens that item's ledger from the books
                    ' start to the report date. Fields are semicolon-separated, so a name
                    ' containing a semicolon shifts every later field.
                    objItem1.Tag = "ClosingStockAlphabeticalBalancesOnly" & ";" & "GROUP" & ";" & Rs.Fields.Item("name").Value & ";" & "" & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & " " & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(6) & ";" & "Y" & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";"
                Else
                    objItem1.Tag = "StockLedgerItemWise" & ";" & Rs.Fields.Item("name").Value & ";" & ReportFilters.Item(2) & ";" & "" & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";"

                End If


                MastList.Items.Add(objItem1)
                Rs.MoveNext()
            Loop
            ' The totals row is built only after a full pass, and its result replaces the footer
            ' array the caller passed in.
            Throw_Total_Footer = AddingTotal2(MastList, Throw_Total_Footer)
        End If
s2:     MastList.EndUpdate()

        ' These flags are raised on every exit from here, whether the load completed or was
        ' aborted.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        AppGlobals.tmpentercnt = True
        Application.DoEvents()

    End Sub

End Class
