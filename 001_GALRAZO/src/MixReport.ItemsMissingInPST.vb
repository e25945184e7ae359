' Builds the "Item Missing In PST" report into a ListView. LoadItemsMissingInPST clears the list
' and passes the same controls and filters to a loader picked by the view name in
' ReportFilters(3). The Item Wise loader shown here builds its columns from filter flags and runs
' one SQL query over master1, tran2 and masteropnitem. It then adds one row per item whose summed
' main stock is not zero. The shared flags ReportReload, reportAbort and tmpentercnt cancel a load
' that is running: a second request while RefreshReport is ticked sets the abort flags, and the
' row loop checks reportAbort on every record.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Public Class MixReport

    ''' <summary>
    ''' Entry point for the report. If RefreshReport is ticked and a load is already marked by
    ''' ReportReload, the call only sets the abort flags, hides the progress bar and returns.
    ''' Otherwise it clears the list and hands off to a loader.
    ''' </summary>
    Public Sub LoadItemsMissingInPST(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If
        ReportReload = True
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        ' Each view below checks and sets ReportReload itself, so it is cleared for it here.
        ReportReload = False
        ' The view name must match one of these strings exactly. Any other value leaves the list
        ' cleared and empty.
        If ReportFilters(3) = "Item Wise" Then
            LoadItemsMissingInPST_ItemWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

        ElseIf ReportFilters(3) = "Parameter Wise" Then
            LoadItemsMissingInPST_ParameterWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

        ElseIf ReportFilters(3) = "UBC Wise" Then
            LoadItemsMissingInPST_UBCWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

        ElseIf ReportFilters(3) = "Parameter Batch Wise" Then
            LoadItemsMissingInPST_ParameterBatchWise(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)

        ElseIf ReportFilters(3) = "Serial No Wise" Then

        ElseIf ReportFilters(3) = "Batch No Wise" Then

        ElseIf ReportFilters(3) = "MRP Wise" Then

        End If
    End Sub
    ''' <summary>
    ''' Fills the list with one row per stock item (mastertype 6) that has no vchtype 36 entry
    ''' between the from and to dates. Each row's book stock is counted up to the stock date.
    ''' ReportFilters holds from date (0), to date (1), stock date (2), name column (4), location
    ''' flag (5), group flag (6) and unit choice (7).
    ''' </summary>
    Public Sub LoadItemsMissingInPST_ItemWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Comp_AltUnit As Boolean = AppGlobals.InventorySettings.AltUnit
        Dim Comp_SubUnit As Boolean = AppGlobals.InventorySettings.SubUnit
        Dim ReportsInc As Long
        ' This is the same cancel guard as in the dispatcher. It applies when the loader is called
        ' directly while a load is marked.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Item Missing In PST - Item Wise"
            MastList.BeginUpdate() : MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()

            ' Picks which book stock columns appear. For example, "All" with AltUnit on and
            ' SubUnit off gives Main and Alt. Any unlisted value for ReportFilters(7) leaves Main
            ' only.
            Dim Mainstock As Boolean = True : Dim Altstock As Boolean = False : Dim Substock As Boolean = False
            If ReportFilters(7) = "All" Then
                If Comp_AltUnit = True Then Altstock = True
                If Comp_SubUnit = True Then Substock = True
            ElseIf ReportFilters(7) = "Main" Then
                Mainstock = True
            ElseIf ReportFilters(7) = "Alternate" Then
                Altstock = True : Mainstock = False
            ElseIf ReportFilters(7) = "Sub" Then
                Substock = True : Mainstock = False
            End If
            ' Columns are added in the same order the row loop fills ItemData. Any new column must
            ' be added at the matching position in both places.
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            If Mainstock = True Then MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
            If Altstock = True Then MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
            If Substock = True Then MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True
            RptChangeColors("ItemsMissingInPST", MastList)

            ' ItemData is reused for every row, and sno is the index of the next cell to fill.
            Dim ItemData(15) As String : Dim sno As Integer

            ' Both header lines show the dates with cnadate for AD companies, and as dd-MM-yyyy
            ' otherwise.
            If Comp_CompanyDateType = CompanyDateType_AD Then
                Lbl_Header2.Text = "Date From : " & cnadate(CDate(ReportFilters(0))) & " To : " & cnadate(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            If Comp_CompanyDateType = CompanyDateType_AD Then
                Lbl_Header3.Text = "Stock Date : " & cnadate(CDate(ReportFilters(2)))
            Else
                Lbl_Header3.Text = "Stock Date : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            Dim Item_Rs As New Recordset : Dim Item_Str As String
            ' ReportFilters(4) is spliced in as a column name of master1. Its value becomes the
            ' displayed item name and sets which master1 column is read.
            Item_Str = "SELECT  m.code, " & _
            "   m." & ReportFilters(4) & " AS name, " & _
            "   g.Name AS grp, " & _
            "   loc.Name AS loc, " & _
            "   mu.Name AS MUnit, " & _
            "t_in.stockqty, " & _
            "   t_out.stockqty1, " & _
            "   o.stockqty2," & _
            "t_in.Altstockqty, " & _
            "   t_out.Altstockqty1, " & _
            "   o.Altstockqty2," & _
            "t_in.Substockqty, t_out.Substockqty1, o.Substockqty2"
            ' Six opening parentheses are used here, and one is closed after each of the six LEFT
            ' JOINs that follow.
            Item_Str = Item_Str & " FROM ((((((master1 AS m"
            Item_Str = Item_Str & " LEFT JOIN master1 AS g"
            Item_Str = Item_Str & "    ON g.code = m.parentgrp)"
            Item_Str = Item_Str & " LEFT JOIN master1 AS mu"
            Item_Str = Item_Str & "     ON mu.code = m.v1)"
            ' Location is the smallest location name, by MIN, among the item's tran2 rows. This
            ' keeps one row per item even when it appears in several locations.
            Item_Str = Item_Str & " LEFT JOIN ("
            Item_Str = Item_Str & "    SELECT t.mastercode1, MIN(m2.name) AS Name"
            Item_Str = Item_Str & "  FROM tran2 AS t "
            Item_Str = Item_Str & "  INNER JOIN master1 AS m2 ON m2.code = t.mastercode2"
            Item_Str = Item_Str & "  GROUP BY t.mastercode1"
            Item_Str = Item_Str & " ) AS loc"
            Item_Str = Item_Str & "     ON loc.mastercode1 = m.code)"
            ' t_in sums v145, v146 and v147 (main, alt and sub quantities) over the listed
            ' vchtypes up to the stock date, leaving out AdjRecType 25 and 8.
            Item_Str = Item_Str & " LEFT JOIN ("
            Item_Str = Item_Str & "    SELECT "
            Item_Str = Item_Str & "      mastercode1, " & _
            "       SUM(v145) AS stockqty, " & _
            "       SUM(v146) AS Altstockqty, " & _
            "       SUM(v147) AS Substockqty"
            Item_Str = Item_Str & "    FROM tran2" & _
            "    WHERE vchtype IN (2,3,9,10)" & _
            "      AND AdjRecType NOT IN (25,8)" & _
            "      AND dated <= " & SQLDatePack(CDate(ReportFilters(2)), 0, False) & ""
            Item_Str = Item_Str & "   GROUP BY mastercode1) AS t_in"
            Item_Str = Item_Str & "     ON t_in.mastercode1 = m.code)"
            ' t_out sums the same three columns for the second vchtype list up to the stock date,
            ' with no AdjRecType filter.
            Item_Str = Item_Str & " LEFT JOIN ("
            Item_Str = Item_Str & "    SELECT "
            Item_Str = Item_Str & "      mastercode1, " & _
            "       SUM(v145) AS stockqty1, " & _
            "       SUM(v146) AS Altstockqty1, " & _
            "       SUM(v147) AS Substockqty1"
            Item_Str = Item_Str & "  FROM tran2" & _
            "    WHERE vchtype IN (11,4,8,5,6,7,40,41)" & _
            "      AND dated <= " & SQLDatePack(CDate(ReportFilters(2)), 0, False) & ""
            Item_Str = Item_Str & "   GROUP BY mastercode1) AS t_out"
            Item_Str = Item_Str & "     ON t_out.mastercode1 = m.code)"
            ' Opening quantities come from masteropnitem and have no date filter.
            Item_Str = Item_Str & " LEFT JOIN ("
            Item_Str = Item_Str & "    SELECT "
            Item_Str = Item_Str & "        mastercode1, " & _
            "       SUM(v1) AS stockqty2, " & _
                   "       SUM(v2) AS Altstockqty2, " & _
                   "       SUM(v3) AS Substockqty2"
            Item_Str = Item_Str & " FROM masteropnitem" & _
            "    GROUP BY mastercode1) AS o"
            Item_Str = Item_Str & "     ON o.mastercode1 = m.code)"
            ' Only items with mastertype 6 are kept. An item is dropped if it has any vchtype 36
            ' row dated from ReportFilters(0) through ReportFilters(1), inclusive.
            Item_Str = Item_Str & " WHERE     m.mastertype = 6"
            Item_Str = Item_Str & "    AND m.code NOT IN"
            Item_Str = Item_Str & "     ("
            Item_Str = Item_Str & "        SELECT mastercode1"
            Item_Str = Item_Str & "  FROM tran2" & _
            "        WHERE vchtype = 36" & _
            "          AND dated >= " & SQLDatePack(CDate(ReportFilters(0)), 0, False) & _
            "         AND dated <= " & SQLDatePack(CDate(ReportFilters(1)), 0, False) & ""
            Item_Str = Item_Str & "     GROUP BY mastercode1"
            Item_Str = Item_Str & "    )"
            Item_Str = Item_Str & " ORDER BY m.Name      "

            ' The record count of this recordset is used below to scale the progress bar.
            Item_Rs = QueryExecutor.RunSqlQueryReturn(Item_Str, 1)
            ReportsInc = 1

            While Not Item_Rs.EOF
                If reportAbort Then Exit While
                ' Progress is a percentage of records read. For example, the 50th of 200 records
                ' gives 25.
                PrgressBar.Value = ((ReportsInc / Item_Rs.RecordCount) * 100) : ReportsInc = ReportsInc + 1
                ' Only the first ten cells are cleared. A row whose optional field is null then
                ' shows blank rather than the previous row's value.
                ItemData(0) = "" : ItemData(1) = "" : ItemData(2) = "" : ItemData(3) = ""
                ItemData(4) = "" : ItemData(5) = "" : ItemData(6) = "" : ItemData(7) = ""
                ItemData(8) = "" : ItemData(9) = ""
                sno = 0
                ' Each book stock is the sum of the t_in, t_out and opening sums, and a null sum
                ' from an unmatched LEFT JOIN adds nothing. For example, t_in 10, t_out null and
                ' opening 5 give 15. The alt and sub sums are gated by the null check of the main
                ' column from the same subquery.
                Dim BookstockM As Double = 0 : Dim BookstockA As Double = 0 : Dim BookstockS As Double = 0
                If Not IsDBNull(Item_Rs.Fields("stockqty").Value) Then BookstockM += Item_Rs.Fields("stockqty").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty1").Value) Then BookstockM += Item_Rs.Fields("stockqty1").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty2").Value) Then BookstockM += Item_Rs.Fields("stockqty2").Value

                If Not IsDBNull(Item_Rs.Fields("stockqty").Value) Then BookstockA += Item_Rs.Fields("Altstockqty").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty1").Value) Then BookstockA += Item_Rs.Fields("Altstockqty1").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty2").Value) Then BookstockA += Item_Rs.Fields("Altstockqty2").Value

                If Not IsDBNull(Item_Rs.Fields("stockqty").Value) Then BookstockS += Item_Rs.Fields("Substockqty").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty1").Value) Then BookstockS += Item_Rs.Fields("Substockqty1").Value
                If Not IsDBNull(Item_Rs.Fields("stockqty2").Value) Then BookstockS += Item_Rs.Fields("Substockqty2").Value

                ' Rows are filtered on main stock alone, even when the Main column is hidden and
                ' only Alt or Sub stock is shown.
                If BookstockM <> 0 Then
                    ' sno advances even when a field is null, so each later value still lands
                    ' under its own column.
                    If Not IsDBNull(Item_Rs.Fields("name").Value) Then ItemData(sno) = Item_Rs.Fields("name").Value
                    sno = sno + 1
                    If ReportFilters(6) = "Y" Then
                        If Not IsDBNull(Item_Rs.Fields("grp").Value) Then ItemData(sno) = Item_Rs.Fields("grp").Value
                        sno = sno + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        If Not IsDBNull(Item_Rs.Fields("loc").Value) Then ItemData(sno) = Item_Rs.Fields("loc").Value
                        sno = sno + 1
                    End If
                    If Mainstock = True Then
                        ' Quantities are formatted by GetQtyDecimalFormat with the argument 2
                        ' before display.
                        ItemData(sno) = GetQtyDecimalFormat(BookstockM, 2)
                        sno = sno + 1
                    End If
                    If Altstock = True Then
                        ItemData(sno) = GetQtyDecimalFormat(BookstockA, 2)
                        sno = sno + 1
                    End If
                    If Substock = True Then
                        ItemData(sno) = GetQtyDecimalFormat(BookstockS, 2)
                        sno = sno + 1
                    End If
                    If Not IsDBNull(Item_Rs.Fields("MUnit").Value) Then ItemData(sno) = Item_Rs.Fields("MUnit").Value
                    sno = sno + 1
                    Dim lvitem As New ListViewItem(ItemData)
                    MastList.Items.Add(lvitem)
                End If
                Item_Rs.MoveNext()
            End While
            Item_Rs.Close()
        End If

        ' This runs after both branches. It ends the list update and sets tmpentercnt and
        ' reportAbort to True, the same flags the cancel path sets.
        MastList.EndUpdate() : tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
