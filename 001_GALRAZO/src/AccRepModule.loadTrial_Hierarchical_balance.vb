' Builds a tree-shaped trial balance in MastList from one hierarchy query. For "Acc_Model" the
' query climbs at most four parent links with self-joins; otherwise it recurses down from the root
' groups or from a chosen group. Rows come sorted by path text, so each group precedes everything
' beneath it, and names are indented one space per level. Groups (mastertype 1) take balances from
' CheckBalance and accounts (mastertype 2) from CheckBalance_Group. Only account amounts go into
' Throw_Total_Footer, which ChkFooter_Values receives after the last row. A call while
' RefreshReport is checked and ReportReload is True only sets the stop flags that the row loop
' polls.
Partial Public Class AccRepModule


    Public Sub loadTrial_Hierarchical_balance(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With RefreshReport checked, a call that finds ReportReload already True builds nothing.
        ' It sets the flag that the row loop below polls, hides the bar and lets the form repaint.
        If RefreshReport.Checked = True And ReportReload Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' Raised before any work, so a further call with RefreshReport checked takes the stop
            ' branch instead of starting a second build over the same list.
            ReportReload = True
            LableHading.Text = "Trial Balance (Tree View)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call ClearFooterHeadLbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Filter 8 "Y" gives three columns: subitem 1 is account debit and 2 is account
            ' credit. Otherwise 1 is group debit, 2 account debit, 3 group credit and 4 account
            ' credit. The lv slots and footer slot numbers used below follow this numbering.
            MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Group Balance (Dr.)", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
                MastList.Columns.Add("Group Balance (Cr.)", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
            End If
            ChkForTrialView(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Both trial balance reports pass this same layout key string to their layout calls.
            Call Chk_Active_RepView("ClosingTrialHierarchicalBalanceOnly", MastList)
            ' lv is reused for every row. Only slots 0 to 6 are reset, and only 0 to 4 are ever
            ' filled, one per column. Bvar receives the ';'-split balance text.
            Dim lv(10) As String
            Dim Bvar(10) As String, ClsBal As Double = 0
            Dim sql19 As String
            If DatabaseHandles.ActiveModel = "Acc_Model" Then
                ' The path is built from four LEFT JOINs: sg3 is the parent, sg2 the grandparent,
                ' and so on. Once a link is missing, every higher alias is NULL and adds nothing.
                ' Example: an account under P, whose parent Q has no parent, gets FullPath " > Q >
                ' P > name" and Levels 2. An item with more than four ancestors still appears,
                ' with only the nearest four in its path.
                sql19 = "  select  * from (SELECT "
                sql19 &= " iif(grp.Name is null, '',' > ' &  grp.Name) "

                sql19 &= " & IIf(iif(sg1.Name is null, '',sg1.Name) <> '', ' > ' & sg1.Name, '') "
                sql19 &= " & IIf(iif(sg2.Name is null, '',sg2.Name) <> '', ' > ' & sg2.Name, '') "
                sql19 &= " & IIf(iif(sg3.Name is null, '',sg3.Name ) <> '', ' > ' & sg3.Name, '') "

                sql19 &= " & ' > ' & itm.Name AS FullPath,itm.parentgrp"
                sql19 &= ",(select name from master1 where code = itm.parentgrp) as parentname   "
                sql19 &= ", itm.Code "
                sql19 &= ",itm.Name, itm.Name AS Pname "

                sql19 &= " ,itm.MasterType "
                sql19 &= " ,(0 + IIF(sg3.Name IS NOT NULL, 1, 0)+ IIF(sg2.Name IS NOT NULL, 1, 0)+ IIF(sg1.Name IS NOT NULL, 1, 0) + IIF(grp.Name IS NOT NULL, 1, 0)) AS Levels"
                sql19 &= "       FROM"
                sql19 &= " ((((master1 AS itm"

                sql19 &= " LEFT JOIN master1 AS sg3 ON itm.parentgrp = sg3.Code )"

                sql19 &= " LEFT JOIN master1 AS sg2 ON sg3.parentgrp = sg2.Code )"

                sql19 &= " LEFT JOIN master1 AS sg1 ON sg2.parentgrp = sg1.Code )"
                sql19 &= " LEFT JOIN master1 AS grp ON sg1.parentgrp = grp.Code)"
                sql19 &= "       WHERE "

                sql19 &= " itm.MasterType in ( 1,2) "
                ' In GROUP mode a row is kept when its own code or its direct parent is in the cl
                ' list, so only the chosen groups and one level below them appear. The cl result
                ' is followed directly by "-1", so it must be empty or end with a comma.
                If ReportFilters(0) = "GROUP" Then
                    sql19 &= " and ( itm.code in ( " & cl(ReportFilters(1), False) & "-1) or itm.parentgrp  in (" & cl(ReportFilters(1), False) & "-1))"
                End If
                ' The derived table vvk is sorted by FullPath, then Code. A path is a prefix of
                ' every path under it, so a group lands ahead of its descendants.
                sql19 &= " ) as vvk"
                sql19 &= "       ORDER BY"
                sql19 &= "       FullPath,  Code"

            Else
                ' Any other model uses a recursive query. The anchor is the code MasterName2Code
                ' gives for the chosen group name, or else every root group with ParentGrp 0 or
                ' NULL. Each recursive step adds children of types 1 and 2, adds one to Level, and
                ' appends " > name" to FullPath.
                sql19 = "   WITH HierarchyCTE AS ("
                sql19 &= " SELECT"
                sql19 &= " Code,"
                sql19 &= " " & ReportFilters(3) & " ,Name as Pname, "
                sql19 &= " ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
                sql19 &= " MasterType,"
                sql19 &= " CAST(Name AS VARCHAR(MAX)) AS FullPath,"
                sql19 &= " 0 AS Level"
                sql19 &= " FROM master1 as m WHERE "
                If ReportFilters(0) = "GROUP" Then
                    sql19 &= "    m.code =  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 1, 0)
                Else
                    sql19 &= "         (ParentGrp = 0 Or ParentGrp Is NULL)"
                End If

                sql19 &= "   AND MasterType = 1"
                sql19 &= "         UNION ALL"
                sql19 &= " SELECT"
                sql19 &= "     m.Code,"
                ' ReportFilters(3) is pasted in as a column name in both parts, so it must exist
                ' on master1. Column names come from the anchor, so the iname alias here is still
                ' read back as pname.
                sql19 &= "     m." & ReportFilters(3) & ",m.Name  as iname, "
                sql19 &= "     m.ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
                sql19 &= "     m.MasterType,"
                sql19 &= "     CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),"
                sql19 &= "     h.Level + 1"
                sql19 &= " FROM master1 as m"
                sql19 &= " INNER JOIN HierarchyCTE as h ON m.ParentGrp = h.Code"
                sql19 &= " WHERE m.MasterType IN (1, 2)"
                ' In GROUP mode the recursive step also keeps a child only if its code or parent
                ' is in the cl list. A dropped node takes its whole subtree with it, because
                ' recursion continues only from rows it kept.
                If ReportFilters(0) = "GROUP" Then
                    sql19 &= " and ( m.code in ( " & cl(ReportFilters(1), False) & "-1) or m.parentgrp  in (" & cl(ReportFilters(1), False) & "-1))"
                End If

                sql19 &= " )"
                sql19 &= " SELECT *"
                ' The inner join keeps only nodes that have a master2 row with v16 = 0. Nodes
                ' flagged v16 = 1 are left out here. They reappear only as red detail lines under
                ' the master their v17 names, when filter 12 is Y.
                sql19 &= " FROM HierarchyCTE h      inner join master2 m2  on m2.code = h.code "
                sql19 &= "where m2.v16 = 0"

                sql19 &= " ORDER BY h.FullPath, h.Level, h.Code"
            End If
            Dim Rs19 As New ADODB.Recordset, Rs19_SUB As New ADODB.Recordset

            ' RecordCount on this result drives the progress bar, so it must be the real row
            ' count.
            Rs19 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql19, 1)
            ProgressCounter = 1
            Dim MasterLevelCount As Integer = 0, MispName As String = ""
            ' BeginUpdate holds repainting while rows are added. Both the abort exit and the
            ' normal end call EndUpdate, so neither exit leaves the list frozen.
            MastList.BeginUpdate()
            Do While Rs19.EOF = False
                ' Checked once per row. Leaving here keeps the rows added so far but skips
                ' ChkFooter_Values, so the footer array holds partial sums.
                If ReportState.reportAbort = True Then
                    MastList.EndUpdate()
                    Rs19.Close()
                    Exit Sub
                End If
                ' Example: the third of 12 rows sets the bar to 25, and the last row sets it to
                ' 100.
                PrgressBar.Value = (CInt((ProgressCounter / Rs19.RecordCount) * 100))
                ProgressCounter = ProgressCounter + 1

                lv(0) = ""
                lv(1) = ""
                lv(2) = ""
                lv(3) = ""
                lv(4) = ""
                lv(5) = ""
                lv(6) = ""
                MispName = ""
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    ' The loop counts from 0 to the level, so the indent is one space more than
                    ' the level. Example: Levels 2 gives three spaces. The level column is named
                    ' levels for "Acc_Model" and level otherwise.
                    For i As Object = 0 To Rs19.Fields("levels").Value
                        MispName &= " "
                    Next
                Else
                    For i As Object = 0 To Rs19.Fields("level").Value
                        MispName &= " "
                    Next

                End If
                ClsBal = 0
                MasterLevelCount = 0
                lv(0) = MispName & Rs19.Fields("pname").Value
                MasterLevelCount = MasterLevelCount + 1
                ' A group in the three-column layout gets no balance lookup, so ClsBal stays 0.
                ' Otherwise the balance is the first ';'-separated value that CheckBalance returns
                ' for the report date in ReportFilters(2).
                If Rs19.Fields("mastertype").Value = 1 Then
                    If ReportFilters(8) = "Y" Then

                    Else
                        Bvar = Split(CheckBalance(Rs19.Fields("code").Value, CDate(ReportFilters(2)), False, Nothing), ";")
                        ClsBal = Bvar(0)
                        ' Filter 5 "N" drops a group whose balance formats to zero at
                        ' CurrencyDecimalPlace. The jump skips its row and any detail lines, but
                        ' still moves to the next record.
                        If ReportFilters(5) = "N" Then
                            If CDbl(NumberToWords.FormatAmount2(ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then GoTo NotProcessMaster
                        End If
                    End If
                Else
                    ' Accounts get their balance from the first ';'-separated value of
                    ' CheckBalance_Group, which also takes the account's ParentGrp. Filter 4 "N"
                    ' drops accounts whose balance formats to zero.
                    Bvar = Split(CheckBalance_Group(CDbl(Rs19.Fields("code").Value), CDate(ReportFilters(2)), CDbl(Rs19.Fields("ParentGrp").Value), False, Nothing), ";")
                    ClsBal = Bvar(0)
                    If ReportFilters(4) = "N" Then
                        If CDbl(NumberToWords.FormatAmount2(ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then GoTo NotProcessMaster
                    End If
                End If
                ' Three-column layout: a negative balance is a debit, shown as its absolute value
                ' in slot 1. Anything else, zero included, is a credit in slot 2. Only accounts
                ' add to the footer, so a group row here, with ClsBal 0, shows a formatted zero
                ' credit and leaves the totals alone.
                If ReportFilters(8) = "Y" Then
                    If ClsBal < 0 Then
                        lv(1) = NumberToWords.FormatAmount2(ClsBal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Dr Amount  1
                        If Rs19.Fields("mastertype").Value = 2 Then
                            ' Footer slots hold text. A blank slot is first set to 0 so the
                            ' addition has a number to convert, and the sum is stored back as
                            ' formatted text. Example: "120.00" plus 30 is stored as 150 formatted
                            ' to CurrencyDecimalPlace.
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + (ClsBal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        MasterLevelCount = MasterLevelCount + 1
                    Else
                        MasterLevelCount = MasterLevelCount + 1
                        lv(2) = NumberToWords.FormatAmount2(ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Cr Amount  1
                        If Rs19.Fields("mastertype").Value = 2 Then
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Cr Amount  1
                        End If
                        MasterLevelCount = MasterLevelCount + 1
                    End If
                Else
                    ' Five-column layout: a negative balance goes to slot 1 for a group and slot 2
                    ' for an account; zero or positive goes to slot 3 or 4. Example: an account at
                    ' -250 shows 250 under AccountBalance (Dr.) and adds 250 to footer slot 2.
                    If ClsBal < 0 Then
                        If Rs19.Fields("mastertype").Value = 1 Then
                            lv(1) = NumberToWords.FormatAmount2(ClsBal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Dr Amount  1
                            MasterLevelCount = MasterLevelCount + 1
                        Else
                            MasterLevelCount = MasterLevelCount + 2
                            lv(2) = NumberToWords.FormatAmount2(ClsBal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + (ClsBal * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            MasterLevelCount = MasterLevelCount + 1
                        End If
                    Else
                        If Rs19.Fields("mastertype").Value = 1 Then
                            MasterLevelCount = MasterLevelCount + 1
                            lv(3) = NumberToWords.FormatAmount2(ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            MasterLevelCount = MasterLevelCount + 1
                        Else
                            MasterLevelCount = MasterLevelCount + 3
                            lv(4) = NumberToWords.FormatAmount2(ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Cr Amount
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + ClsBal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)   'Cr Amount
                            MasterLevelCount = MasterLevelCount + 1
                        End If
                    End If
                End If
                Call Add2LstV(MastList, lv, 0, 1, 1, 1, Rs19.Fields("code").Value)
                Dim ItmX As New ListViewItem(lv)
                ' Accounts are drawn in chocolate and carry a ';'-joined Tag of 17 positional
                ' values naming the account and the report date. Group rows keep the default
                ' colour and have no Tag.
                If Rs19.Fields("mastertype").Value = 2 Then
                    ItmX.ForeColor = Color.Chocolate
                End If
                If Rs19.Fields("mastertype").Value = 1 Then

                Else
                    ItmX.Tag = "Rep5026;" & Rs19.Fields("Name").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                End If

                MastList.Items.Add(ItmX)
                ' Filter 12 "Y" follows the row with red detail lines from a second query keyed on
                ' this row's code. lv is cleared so each detail line fills only the name column.
                If ReportFilters(12) = "Y" Then
                    lv(0) = ""
                    lv(1) = ""
                    lv(2) = ""
                    lv(3) = ""
                    lv(4) = ""
                    lv(5) = ""
                    lv(6) = ""

                    ' FilteredData sums, per owner code pcode1, the v12 of accounts whose master2
                    ' row has v16 = 1 and v17 equal to this row's code. It adds tran2 v8 with
                    ' trantype 0 posted to this code under a different v24, leaving out entries
                    ' whose t3 is PDC. Accounts under the parent codes in the NOT IN list are
                    ' skipped in both parts, and bal1 is always 0.
                    sql19 = "         WITH FilteredData AS (    SELECT SUM(opening1) AS opening,  SUM(bal1) AS bal, pcode1    FROM ( SELECT  m.v12 AS opening1,            m.code AS pcode1,  0 AS bal1        FROM master1 AS m     "
                    sql19 &= "           LEFT JOIN master2 ON master2.code = m.code        WHERE   m.mastertype = 2    AND m.parentgrp NOT IN (122,123,124,126,125,127,115,108,-1)  AND master2.v16 = 1    AND master2.v17 =" & Rs19.Fields("code").Value & "   "
                    sql19 &= "             GROUP BY m.code, m.v12    UNION ALL   SELECT  SUM(v8) AS opening1,            mo.v24 AS pcode1,   0 AS bal1         FROM tran2 AS mo   "
                    sql19 &= "   WHERE              trantype = 0            AND mo.v24 <> " & Rs19.Fields("code").Value & "             AND mo.mastercode1 = " & Rs19.Fields("code").Value & "                 "
                    sql19 &= "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)            AND mastercode1 IN ( SELECT code    FROM master1    WHERE mastertype = 2   AND parentgrp NOT IN (122,123,124,126,125,127,115,108,-1) )        GROUP BY mo.v24    ) AS vv1    GROUP BY pcode1),HierarchyCTE AS ("
                    ' This hierarchy always starts from the root groups, whatever filter 0 says.
                    ' The inner join then keeps only nodes that appear as a pcode1 above.
                    sql19 &= "  SELECT         Code,        Name,        ParentGrp,        CAST(Name AS VARCHAR(MAX)) AS FullPath,  0 AS Level    FROM master1"
                    sql19 &= "  WHERE (ParentGrp = 0 OR ParentGrp IS NULL)        AND MasterType = 1    UNION ALL    SELECT         m.Code,        m.Name,        m.ParentGrp, CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),        h.Level + 1    FROM master1 m    INNER JOIN HierarchyCTE h ON m.ParentGrp = h.Code  "
                    sql19 &= "  WHERE m.MasterType IN (1,2))SELECT     h.FullPath,    h.Level,    h.Code,    h.Name,    f.opening AS TrailTotal,    f.bal AS TrailTotal2 FROM HierarchyCTE h INNER JOIN FilteredData f ON h.Code = f.pcode1 ORDER BY h.FullPath, h.Level, h.Code;"


                    Rs19_SUB = AppGlobals.QueryExecutor.RunSqlQueryReturn(sql19, 1)

                    If Rs19_SUB.RecordCount > 0 Then

                        Do While Rs19_SUB.EOF = False

                            ' Each line shows the owner's name and the absolute TrailTotal with 2
                            ' decimals, at the same indent as the row it follows. Example: a
                            ' TrailTotal of -75 shows the name, then " : ", then 75 formatted.
                            If Rs19_SUB.Fields("TrailTotal").Value < 0 Then

                                lv(0) = MispName & Rs19_SUB.Fields("name").Value & " : " & NumberToWords.FormatAmount2(CDbl(Rs19_SUB.Fields("TrailTotal").Value) * -1, 2)
                            Else
                                lv(0) = MispName & Rs19_SUB.Fields("name").Value & " : " & NumberToWords.FormatAmount2(Rs19_SUB.Fields("TrailTotal").Value, 2)


                            End If
                            ItmX = New ListViewItem(lv)

                            ItmX.ForeColor = Color.Red
                            MastList.Items.Add(ItmX)
                            Rs19_SUB.MoveNext()
                        Loop

                    End If
                    Rs19_SUB.Close()
                End If

NotProcessMaster:
                Rs19.MoveNext()
            Loop
            Rs19.Close()
            ' ChkFooter_Values gets the finished list and the footer sums, and its result replaces
            ' the whole array the caller passed in.
            Throw_Total_Footer = ChkFooter_Values(MastList, Throw_Total_Footer)
            MastList.EndUpdate()

            ' Both stop flags end up True after a full build, the same as in the stop branch.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub

End Class
