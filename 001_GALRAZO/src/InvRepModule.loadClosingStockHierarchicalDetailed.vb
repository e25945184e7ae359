' Builds a stock status report in a ListView as an indented tree of stock groups and items. Each
' row shows opening, inward, outward and closing quantities, and when ReportFilters(8) is "Y" it
' also shows a price and an amount beside each quantity. One query lists the groups and items with
' a hierarchy path and a depth: an Access-style form for the Acc_Model product, and a recursive
' SQL Server CTE otherwise. Each row's figures come from StockGroupSelect or StockItemSelect as a
' semicolon-separated string that is read in a fixed order. Only top-level group rows are added
' into Throw_Total_Footer, whose slots line up with the column positions.
Imports System
Imports System.Data.SqlClient
Imports System.DBNull
Imports System.Math
Imports System.DateTime
Imports System.TimeSpan
Imports System.Array
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Collections
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection.BindingFlags
Imports ADODB

Partial Public Class InvRepModule

    Public Sub loadClosingStockHierarchicalDetailed(ByRef LableHading As Label,
                                           ByRef PrgressBar As ProgressBar,
                                           ByRef MastList As ListView,
                                           ByRef ReportFilters As ArrayList,
                                           ByRef Throw_Total_Footer() As String,
                                           ByRef Lbl_Header2 As Label,
                                           ByRef Lbl_Header3 As Label,
                                           ByRef Lbl_Header4 As Label,
                                           ByRef Lbl_Header5 As Label,
                                           ByRef Lbl_Footer1 As Label,
                                           ByRef Lbl_Footer2 As Label,
                                           ByRef Lbl_Footer3 As Label,
                                           ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                           ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Comp_ProductType As String = DatabaseHandles.ActiveModel
        Dim Comp_StkValueMethod As Integer = AppGlobals.InventorySettings.StkValueMethod
        Dim Currency_Decimal As Integer = AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        Dim cntToProcess As Long
        ' If the refresh box is ticked and ReportReload is already True from an earlier call, this
        ' call only raises the abort flag and jumps to the shared exit. The running loop then
        ' stops at its next record.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo cancel1
        Else
            ' Setting this ByRef flag is what makes the next refreshed call act as a stop request
            ' instead of a new load.
            ReportReload = True
        End If
        LableHading.Text = "Stock Status (Tree View Detailed)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        MakeBlankReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim FifoIndex As Integer = 0
        FifoIndex = Comp_StkValueMethod
        ' ReportFilters(0) is the group filter, either "ALL" or "GROUP", and ReportFilters(1)
        ' holds the group name or list; any other value leaves Lbl_Header4 as
        ' MakeBlankReportHeader left it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Group : All Groups"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        End If
        ' ReportFilters(2) and (3) are the location filter and its name. This method only shows
        ' them here and passes them on to the stock calculations and the drill-down tags.
        If ReportFilters(2) = "ALL" Then
            Lbl_Header3.Text = "MC : All MC"
        ElseIf ReportFilters(2) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(3)
        End If
        ' ReportFilters(4) is the as-on date. Under BS_DateType it is shown through EN21AD2BS;
        ' otherwise it is shown as dd-MM-yyyy.
        If Comp_CompanyDateType = BS_DateType Then
            Lbl_Header5.Text = "Report as on : " + EN21AD2BS(ReportFilters(4))
        Else
            Lbl_Header5.Text = "Report as on : " & Strings.Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' The column order must match the order in which PresentIndex fills the row and footer
        ' slots below: name, unit, then opening, in, out and closing. Each of those four is a
        ' quantity, followed by a price and an amount when ReportFilters(8) is "Y". That makes 14
        ' columns (slots 0 to 13) with amounts on and 6 with them off.
        MastList.Columns.Add("Group Name/Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Opn. Qty.", 120, HorizontalAlignment.Right)

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Opn. Amount ", 120, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Qty. In", 120, HorizontalAlignment.Right)

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount In", 120, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Qty. Out", 120, HorizontalAlignment.Right)

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount Out ", 120, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Cl. Qty.", 120, HorizontalAlignment.Right)

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Cl. Amount ", 120, HorizontalAlignment.Right)
        End If

        SetListViewWidth(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        MasterVisibleColumns("ClosingStockHierarchicalDetailed", MastList)
        ' The array has 26 slots, but at most 14 are used, slots 0 to 13 with amounts on.
        Dim ReportRowItems(25) As String
        Dim mchitm As ListViewItem
        Dim fndSQL As String
        Dim SubRec As Recordset
        Dim QryFromDate As Date
        Dim OpnPrice As Double, InPrice As Double, OutPrice As Double, ClPrice As Double
        Dim Opn_Qty As Double, Inwd_Qty As Double, Outd_Qty As Double, Cls_Qty As Double
        Dim Opn_Amount As Double, Inwd_Amount As Double, Outd_Amount As Double, Cls_Amount As Double
        Dim ArySplit() As String
        Dim PresentGroupLevel As String
        Dim ArrIndex As Integer
        ' Both queries return one row per group (MasterType 5) and per item (MasterType 6) with
        ' its FullPath, depth, unit name and itmb. The display name comes from the master1 column
        ' named in ReportFilters(6), which is spliced in as a column name and so must exist in
        ' master1. Items are kept only when b18 = -1; groups are always kept.
        If Comp_ProductType = "Acc_Model" Then
            fndSQL = "  select  * from (SELECT "
            ' FullPath joins up to four ancestors with ' > ', skipping missing ones. For an item
            ' under group A, which sits under group B, the path is " > B > A > Item". Deeper
            ' ancestors are not joined.
            fndSQL = fndSQL & " iif(grp.Name is null, '', ' > ' & grp.Name) "
            fndSQL = fndSQL & " & IIf(iif(sg1.Name is null, '',sg1.Name) <> '', ' > ' & sg1.Name, '') "
            fndSQL = fndSQL & " & IIf(iif(sg2.Name is null, '',sg2.Name) <> '', ' > ' & sg2.Name, '') "
            fndSQL = fndSQL & " & IIf(iif(sg3.Name is null, '',sg3.Name ) <> '', ' > ' & sg3.Name, '') "
            fndSQL = fndSQL & " & ' > ' & itm.Name AS FullPath,itm.parentgrp"
            fndSQL = fndSQL & ",(select name from master1 where code = itm.parentgrp) as parentname   "
            fndSQL = fndSQL & ", itm.Code "
            fndSQL = fndSQL & ",itm.Name, itm." & ReportFilters(6) & " AS IName, (select name from master1 where code = itm.v1) as unit"
            fndSQL = fndSQL & " ,itm.MasterType "
            fndSQL = fndSQL & " ,IIF(itm.MasterType = 6 AND itm.b18 = -1, 'Y', IIF(itm.MasterType = 6, 'N', 'Y')) AS itmb"
            ' Levels counts the non-null ancestors found, from 0 to 4; the item in the example
            ' above has Levels 2.
            fndSQL = fndSQL & " ,(0 + IIF(sg3.Name IS NOT NULL, 1, 0)+ IIF(sg2.Name IS NOT NULL, 1, 0)+ IIF(sg1.Name IS NOT NULL, 1, 0) + IIF(grp.Name IS NOT NULL, 1, 0)) AS Levels"
            fndSQL = fndSQL & "       FROM"
            fndSQL = fndSQL & " ((((master1 AS itm"
            fndSQL = fndSQL & " LEFT JOIN master1 AS sg3 ON itm.parentgrp = sg3.Code )"
            fndSQL = fndSQL & " LEFT JOIN master1 AS sg2 ON sg3.parentgrp = sg2.Code )"
            fndSQL = fndSQL & " LEFT JOIN master1 AS sg1 ON sg2.parentgrp = sg1.Code )"
            fndSQL = fndSQL & " LEFT JOIN master1 AS grp ON sg1.parentgrp = grp.Code)"
            fndSQL = fndSQL & "       WHERE "
            fndSQL = fndSQL & " itm.MasterType in ( 6,5) "
            If ReportFilters(0) = "GROUP" Then
                ' The StringToQueryIN list is spliced in just before -1, so it must be empty or
                ' end with a comma. A row is kept when its own code or its direct parent's code is
                ' in the list.
                fndSQL = fndSQL & " and ( itm.code in ( " + StringToQueryIN(ReportFilters(1)) + "-1) or itm.parentgrp  in (" + StringToQueryIN(ReportFilters(1)) + "-1))"
            End If
            fndSQL = fndSQL & " AND IIF(itm.MasterType = 6 AND itm.b18 = -1, 'Y', IIF(itm.MasterType = 6, 'N', 'Y')) <> 'N') as vvk"
            fndSQL = fndSQL & "       ORDER BY"
            ' A path sorts before every longer path that begins with it, so each group comes ahead
            ' of the rows beneath it; Code orders rows with equal paths.
            fndSQL = fndSQL & "       FullPath,  Code"
        Else
            ' The anchor picks the starting groups. Under a GROUP filter that is the one group
            ' named in ReportFilters(1); otherwise it is every top-level group, with ParentGrp 0
            ' or NULL. Each anchor row gets Level 0 and a FullPath equal to its Name.
            fndSQL = "   WITH HierarchyCTE AS ("
            fndSQL = fndSQL & " SELECT"
            fndSQL = fndSQL & " Code,"
            fndSQL = fndSQL & " Name," & ReportFilters(6) & " as iname, "
            fndSQL = fndSQL & " ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
            fndSQL = fndSQL & " MasterType,"
            fndSQL = fndSQL & " CAST(Name AS VARCHAR(MAX)) AS FullPath,"
            fndSQL = fndSQL & " 0 AS Level,"
            fndSQL = fndSQL & " (SELECT name FROM master1 WHERE code = m.v1) AS Unit,"
            fndSQL = fndSQL & " IIF(m.MasterType = 6 AND m.b18 = -1, 'Y', IIF(m.MasterType = 6, 'N', 'Y')) AS itmb"
            fndSQL = fndSQL & " FROM master1 as m WHERE "
            If ReportFilters(0) = "GROUP" Then
                fndSQL = fndSQL & "    m.code =  " & MasterName2Code(ReportFilters(1), 5, 0)
            Else
                fndSQL = fndSQL & "         (ParentGrp = 0 Or ParentGrp Is NULL)"
            End If
            fndSQL = fndSQL & "   AND MasterType = 5"
            fndSQL = fndSQL & "         UNION ALL"
            fndSQL = fndSQL & " SELECT"
            fndSQL = fndSQL & "     m.Code,"
            fndSQL = fndSQL & "     m.Name,m." & ReportFilters(6) & " as iname, "

            fndSQL = fndSQL & "     m.ParentGrp,(select name from master1 where code = m.ParentGrp) as parentName,"
            fndSQL = fndSQL & "     m.MasterType,"
            ' Each recursive step appends the child's name to its parent's path and adds one to
            ' Level. A child of a top-level group therefore gets Level 1 and FullPath "Parent >
            ' Child".
            fndSQL = fndSQL & "     CAST(h.FullPath + ' > ' + m.Name AS VARCHAR(MAX)),"
            fndSQL = fndSQL & "     h.Level + 1,"
            fndSQL = fndSQL & "     (SELECT name FROM master1 WHERE code = m.v1),"
            fndSQL = fndSQL & " IIF(m.MasterType = 6 AND m.b18 = -1, 'Y', IIF(m.MasterType = 6, 'N', 'Y')) AS itmb"
            fndSQL = fndSQL & " FROM master1 as m"
            fndSQL = fndSQL & " INNER JOIN HierarchyCTE as h ON m.ParentGrp = h.Code"
            fndSQL = fndSQL & " WHERE m.MasterType IN (5, 6)"
            ' Under a GROUP filter, the recursion only continues into rows whose own code or
            ' parent code is in the StringToQueryIN list, which limits how far below the anchor it
            ' reaches.
            If ReportFilters(0) = "GROUP" Then
                fndSQL = fndSQL & " and ( m.code in ( " + StringToQueryIN(ReportFilters(1)) + "-1) or m.parentgrp  in (" + StringToQueryIN(ReportFilters(1)) + "-1))"
            End If
            fndSQL = fndSQL & " )"
            fndSQL = fndSQL & " SELECT *"
            fndSQL = fndSQL & " FROM HierarchyCTE"
            ' The itmb test runs after the CTE, so items with b18 other than -1 are removed from
            ' the output, but the recursion still includes them while it walks the tree.
            fndSQL = fndSQL & " WHERE itmb <> 'N'"
            fndSQL = fndSQL & " ORDER BY FullPath, Level, Code"
        End If
        SubRec = New Recordset
        SubRec = RunSqlQueryReturn(fndSQL, 1)
        cntToProcess = 1
        Opn_Qty = 0
        Opn_Amount = 0
        Inwd_Qty = 0
        Inwd_Amount = 0
        Outd_Qty = 0
        Outd_Amount = 0
        Cls_Qty = 0
        Cls_Amount = 0
        ClPrice = 0
        OpnPrice = 0
        InPrice = 0
        OutPrice = 0
        ' ReportFilters(5) is converted to Date implicitly here. It is passed to both stock
        ' calculations together with the as-on date in ReportFilters(4).
        QryFromDate = ReportFilters(5)
        ReDim ArySplit(10)
        PresentGroupLevel = ""
        ArrIndex = 0
        ' Repainting stays suspended until EndUpdate at cancel1, which both the finished loop and
        ' the abort jump reach.
        MastList.BeginUpdate()
        If SubRec.RecordCount > 0 Then
            Do While SubRec.EOF = False

                ' Abort is checked once per record. Rows already added stay in the list, and the
                ' jump skips the footer call after the loop.
                If reportAbort = True Then
                    GoTo cancel1
                End If
                ' The counter starts at 1, so the bar reaches 100 on the last record; for example,
                ' the 3rd of 12 records gives 25.
                PrgressBar.Value = cntToProcess / SubRec.RecordCount * 100
                cntToProcess = cntToProcess + 1
                ' Only slots 0 to 10 are cleared. The unit slot needs clearing because group rows
                ' and items without a unit never write it. Slots 11 to 13 are used only with
                ' amounts on, and then every row writes them.
                ReportRowItems(0) = ""
                ReportRowItems(1) = ""
                ReportRowItems(2) = ""
                ReportRowItems(3) = ""
                ReportRowItems(4) = ""
                ReportRowItems(5) = ""
                ReportRowItems(6) = ""
                ReportRowItems(7) = ""
                ReportRowItems(8) = ""
                ReportRowItems(9) = ""
                ReportRowItems(10) = ""
                Dim PresentIndex As Integer = 0
                ' Closing figures and prices are reset for each row. The opening, in and out
                ' quantities are reassigned from the split string on every row, and their amounts
                ' are reassigned whenever ReportFilters(8) is "Y", the only case in which they are
                ' read.
                Cls_Amount = 0
                Cls_Qty = 0
                ClPrice = 0
                OpnPrice = 0
                InPrice = 0
                OutPrice = 0
                ArrIndex = 0
                PresentGroupLevel = ""
                ' The indent is the depth plus one, in spaces; a Level or Levels of 2 gives three
                ' leading spaces before the name.
                If Comp_ProductType = "Acc_Model" Then
                    For I = 0 To SubRec.Fields("levels").Value
                        PresentGroupLevel = PresentGroupLevel + " "
                    Next
                Else
                    For I = 0 To SubRec.Fields("level").Value
                        PresentGroupLevel = PresentGroupLevel + " "
                    Next
                End If

                ' Groups take their figures from StockGroupSelect and items from StockItemSelect.
                ' Both are called with the same arguments and their results are read the same way.
                If SubRec.Fields("mastertype").Value = 5 Then

                    ' The result is split on ";" and read in this order: closing quantity, closing
                    ' amount (amounts on only), opening, in and out quantities, then opening, in
                    ' and out amounts (amounts on only). For example, "10;500;4;8;2;200;400;100"
                    ' gives closing 10 with amount 500, opening 4, in 8, out 2, and amounts 200,
                    ' 400 and 100. Each piece is converted to Double as it is assigned.
                    ArySplit = Split(StockGroupSelect(SubRec.Fields("code").Value, _
                                                      QryFromDate,
                                                      ReportFilters(2),
                                                      "",
                                                      ReportFilters(3),
                                                      "",
                                                      ReportFilters(8),
                                                      True,
                                                      ReportFilters(4)), ";")
                    Cls_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1
                    If ReportFilters(8) = "Y" Then
                        Cls_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1
                    End If

                    Opn_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    Inwd_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    Outd_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    If ReportFilters(8) = "Y" Then
                        Opn_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1

                        Inwd_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1

                        Outd_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1
                    End If

                Else

                    ' Items use the same layout as groups above, so ArrIndex must advance through
                    ' the pieces in the same order.
                    ArySplit = Split(StockItemSelect(SubRec.Fields("code").Value,
                                       QryFromDate,
                                       ReportFilters(2), "",
                                       ReportFilters(3), "", ReportFilters(8), True,
                                       ReportFilters(4)), ";")
                    Cls_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    If ReportFilters(8) = "Y" Then
                        Cls_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1
                    End If

                    Opn_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    Inwd_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    Outd_Qty = ArySplit(ArrIndex)
                    ArrIndex = ArrIndex + 1

                    If ReportFilters(8) = "Y" Then
                        Opn_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1

                        Inwd_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1

                        Outd_Amount = ArySplit(ArrIndex)
                        ArrIndex = ArrIndex + 1
                    End If

                End If
                ' With ReportFilters(7) = "N", a row for which g(Cls_Qty, 2) returns 0 is skipped
                ' before anything is written, so it also adds nothing to the footer.
                If ReportFilters(7) = "N" And g(Cls_Qty, 2) = 0 Then GoTo DoLoop1
                ' Slot 0 holds the indent followed by the display name from the column chosen by
                ' ReportFilters(6).
                ReportRowItems(PresentIndex) = PresentGroupLevel + SubRec.Fields("iname").Value
                PresentIndex = PresentIndex + 1
                ' The unit is shown only on item rows, so group rows keep the cleared blank slot.
                If Not IsDBNull(SubRec.Fields("unit").Value) And SubRec.Fields("mastertype").Value = 6 Then
                    ReportRowItems(PresentIndex) = SubRec.Fields("Unit").Value
                End If
                PresentIndex = PresentIndex + 1

                If ReportFilters(8) = "Y" Then
                    ' Each price is the amount divided by the quantity; for example, 500 over 10
                    ' gives 50. These are Double divisions, so a zero quantity gives NaN or
                    ' infinity instead of throwing.
                    ClPrice = Cls_Amount / Cls_Qty
                    OpnPrice = Opn_Amount / Opn_Qty
                    InPrice = Inwd_Amount / Inwd_Qty
                    OutPrice = Outd_Amount / Outd_Qty
                End If

                ReportRowItems(PresentIndex) = RoundQty(Opn_Qty, Comp_QtyDecimal)

                ' Only top-level groups, whose Parentgrp is NULL or 0, are added to the footer, so
                ' nested groups and items are shown but not summed. OrElse keeps a NULL parent
                ' away from the = 0 comparison. The footer slot at PresentIndex belongs to the
                ' column at the same position.
                If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                        SubRec.Fields("Parentgrp").Value = 0)) Then

                    ' A blank footer slot is set to 0 first because CDbl throws on an empty
                    ' string.
                    If Len(Trim(Throw_Total_Footer(PresentIndex))) = 0 Then
                        Throw_Total_Footer(PresentIndex) = 0
                    End If

                    ' The running total is kept as a string rounded by RoundQty to Comp_QtyDecimal
                    ' and carried into the next row.
                    Throw_Total_Footer(PresentIndex) = RoundQty(CDbl(Throw_Total_Footer(PresentIndex)) + Opn_Qty, Comp_QtyDecimal)
                End If

                PresentIndex = PresentIndex + 1
                If ReportFilters(8) = "Y" Then
                    ReportRowItems(PresentIndex) = RoundQty(OpnPrice, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    ReportRowItems(PresentIndex) = RoundQty(Opn_Amount, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                     SubRec.Fields("Parentgrp").Value = 0)) Then
                        ' The amount footer uses PresentIndex - 1 because PresentIndex has already
                        ' moved one slot past the amount cell.
                        If Len(Trim(Throw_Total_Footer(PresentIndex - 1))) = 0 Then
                            Throw_Total_Footer(PresentIndex - 1) = 0
                        End If
                        Throw_Total_Footer(PresentIndex - 1) = g(CDbl(Throw_Total_Footer(PresentIndex - 1)) + Opn_Amount, Currency_Decimal)
                    End If
                End If

                ReportRowItems(PresentIndex) = RoundQty(Inwd_Qty, Comp_QtyDecimal)
                If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                      SubRec.Fields("Parentgrp").Value = 0)) Then

                    If Len(Trim(Throw_Total_Footer(PresentIndex))) = 0 Then
                        Throw_Total_Footer(PresentIndex) = 0
                    End If

                    Throw_Total_Footer(PresentIndex) = RoundQty(CDbl(Throw_Total_Footer(PresentIndex)) + Inwd_Qty, Comp_QtyDecimal)
                End If

                PresentIndex = PresentIndex + 1
                If ReportFilters(8) = "Y" Then
                    ReportRowItems(PresentIndex) = RoundQty(InPrice, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    ReportRowItems(PresentIndex) = RoundQty(Inwd_Amount, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                             SubRec.Fields("Parentgrp").Value = 0)) Then

                        If Len(Trim(Throw_Total_Footer(PresentIndex - 1))) = 0 Then
                            Throw_Total_Footer(PresentIndex - 1) = 0
                        End If

                        Throw_Total_Footer(PresentIndex - 1) = g(CDbl(Throw_Total_Footer(PresentIndex - 1)) + Inwd_Amount, Currency_Decimal)
                    End If
                End If

                ReportRowItems(PresentIndex) = RoundQty(Outd_Qty, Comp_QtyDecimal)
                If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                SubRec.Fields("Parentgrp").Value = 0)) Then

                    If Len(Trim(Throw_Total_Footer(PresentIndex))) = 0 Then
                        Throw_Total_Footer(PresentIndex) = 0
                    End If

                    Throw_Total_Footer(PresentIndex) = RoundQty(CDbl(Throw_Total_Footer(PresentIndex)) + Outd_Qty, Comp_QtyDecimal)
                End If

                PresentIndex = PresentIndex + 1
                If ReportFilters(8) = "Y" Then
                    ReportRowItems(PresentIndex) = RoundQty(OutPrice, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    ReportRowItems(PresentIndex) = RoundQty(Outd_Amount, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                     SubRec.Fields("Parentgrp").Value = 0)) Then
                        If Len(Trim(Throw_Total_Footer(PresentIndex - 1))) = 0 Then
                            Throw_Total_Footer(PresentIndex - 1) = 0
                        End If
                        Throw_Total_Footer(PresentIndex - 1) = g(CDbl(Throw_Total_Footer(PresentIndex - 1)) + Outd_Amount, Currency_Decimal)
                    End If
                End If

                ReportRowItems(PresentIndex) = RoundQty(Cls_Qty, Comp_QtyDecimal)

                If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                 SubRec.Fields("Parentgrp").Value = 0)) Then

                    If Len(Trim(Throw_Total_Footer(PresentIndex))) = 0 Then
                        Throw_Total_Footer(PresentIndex) = 0
                    End If

                    Throw_Total_Footer(PresentIndex) = RoundQty(CDbl(Throw_Total_Footer(PresentIndex)) + Cls_Qty, Comp_QtyDecimal)
                End If

                PresentIndex = PresentIndex + 1
                If ReportFilters(8) = "Y" Then
                    ReportRowItems(PresentIndex) = RoundQty(ClPrice, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    ReportRowItems(PresentIndex) = RoundQty(Cls_Amount, Comp_QtyDecimal)
                    PresentIndex = PresentIndex + 1
                    If (SubRec.Fields("mastertype").Value = 5 And (IsDBNull(SubRec.Fields("Parentgrp").Value) OrElse _
                     SubRec.Fields("Parentgrp").Value = 0)) Then

                        If Len(Trim(Throw_Total_Footer(PresentIndex - 1))) = 0 Then
                            Throw_Total_Footer(PresentIndex - 1) = 0
                        End If

                        Throw_Total_Footer(PresentIndex - 1) = g(CDbl(Throw_Total_Footer(PresentIndex - 1)) + Cls_Amount, Currency_Decimal)
                    End If
                End If

                FillListviewRowImage(MastList, ReportRowItems, 0, 1, 1, 1, SubRec.Fields("code").Value)

                mchitm = New ListViewItem(ReportRowItems)
                ' Group rows are drawn in bold, and any row with a negative closing quantity in
                ' red; one row can get both.
                If SubRec.Fields("Mastertype").Value = 5 Then
                    Dim fstl As FontStyle
                    fstl = FontStyle.Bold
                    mchitm.Font = New Font(mchitm.Font, fstl)
                End If
                If Cls_Qty < 0 Then
                    mchitm.ForeColor = Color.Red
                End If

                ' The tag is a semicolon-separated list that the drill-down reads by position, so
                ' its fields must keep their order. A group row opens the grouped closing stock
                ' detail for that group, and an item row opens the item stock ledger. Both use the
                ' Name column, not the display column chosen by ReportFilters(6).
                If SubRec.Fields("mastertype").Value = 5 Then
                    mchitm.Tag = "ClosingStockGroupedDetail" & ";" & "GROUP" & ";" &
                        SubRec.Fields("name").Value & ";" &
                        ReportFilters(2) & ";" & " " & ";" &
                        ReportFilters(3) & ";" &
                        ReportFilters(4) & ";" &
                        ReportFilters(5) & ";" &
                        ReportFilters(8) & ";" & ReportFilters(7) & ";" &
                        "ALL" & ";"
                Else
                    mchitm.Tag = "StockLedgerItemWise" & ";" &
                        SubRec.Fields("name").Value & ";" &
                        ReportFilters(2) & ";" & "" & ";" &
                        ReportFilters(3) & ";" &
                        ReportFilters(4) & ";" &
                        ReportFilters(5) & ";" &
                        ReportFilters(6) & ";" & ReportFilters(8) & ";" &
                        ReportFilters(9) & ";"
                End If
                MastList.Items.Add(mchitm)
' Skipped rows jump here so the recordset cursor still moves to the next record.
DoLoop1:
                SubRec.MoveNext()

            Loop
        End If
        ' Once all rows are in, the footer array is replaced with the result of
        ' VISIBLECOLUMNTotalCHANGE; the abort jumps never reach this line.
        Throw_Total_Footer = VISIBLECOLUMNTotalCHANGE(MastList, Throw_Total_Footer)
' Every exit ends here by setting reportAbort and tmpentercnt to True and hiding the bar, which is
' the same state the early stop request leaves.
cancel1:
        MastList.EndUpdate()
        reportAbort = True
        PrgressBar.Visible = False
        tmpentercnt = True
        Application.DoEvents()
    End Sub

End Class
