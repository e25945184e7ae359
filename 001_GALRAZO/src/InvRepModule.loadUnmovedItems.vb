' Builds the "Unmoved Items" list view: every item master that matches the item filter and has no
' qualifying tran2 row in the chosen date range becomes one row. The row shows the item's opening
' quantity and unit, and optionally its price and amount, all summed from MasterOpnItem under the
' MC filter. One query fetches the items and their opening sums, then a second query per item
' decides whether it moved. Filters come from ReportFilters by fixed index and from AppGlobals.
' Running totals go into Throw_Total_Footer, and the method always leaves through the exitnow
' label.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ADODB
Imports System.Data.SQLite
Partial Public Class InvRepModule

    ''' <summary>
    ''' Lists items that have no tran2 row of a voucher that moves stock in the chosen date range,
    ''' with their opening quantity and unit summed from MasterOpnItem, and optionally price and amount.
    ''' </summary>
    Public Sub loadUnmovedItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' These match the mastertype values used in the SQL below: 6 for the item masters read
        ' here and 11 for the masters whose codes fill mastercode2.
        Const Me_Item As Integer = 6
        Const Me_Mc As Integer = 11
        Dim tmpLoopCnt As Long
        ' When RefreshReport is checked, only the first call builds the list, because it sets
        ' ReportReload. Later calls jump straight to the cleanup and leave the current list
        ' untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : GoTo exitnow
        Else
            ReportReload = True
        End If
        LableHading.Text = "Unmoved Items"

        MastList.Items.Clear()
        MastList.Columns.Clear() : MastList.Refresh()
        ResetLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The branch filter is applied only to the tran2 movement check. The opening quantity and
        ' amount sums ignore the branch.
        Dim BranchFilter As String = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                BranchFilter = BranchFilter + " and seriescode in (" + UnCheckSingleQuote(AppGlobals.ReportBranchName, False) + " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                BranchFilter = BranchFilter + " and seriescode in (" + UnCheckSingleQuote(AppGlobals.ReportBranchName, True) + " ) "
            End If
        End If
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
        ' ReportFilters(13) = "Y" adds two columns, and the loop fills ItemDetails(3) and (4)
        ' under the same test, so the two checks must change together.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Price", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 200, HorizontalAlignment.Right)
        End If

        FillColmnHidden(MastList)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        If AppGlobals.Comp_CompanyDateType = DisplayType_AsOnDateWise Then
            Lbl_Header2.Text = "From : " + PrintDate(ReportFilters(0)) + " To : " + PrintDate(ReportFilters(1))
        Else
            Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        If ReportFilters(5) = "ONE" Then
            Lbl_Header5.Text = "MC Name : " & ReportFilters(7)
        ElseIf ReportFilters(5) = "GROUP" Then
            Lbl_Header5.Text = "MC Group : " & ReportFilters(6)
        ElseIf ReportFilters(5) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(5) = "SELECTED" Then
            Lbl_Header5.Text = "MC Selected : " + AppGlobals.TempSelectedMC
        End If
        If ReportFilters(2) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(4)
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(3)
        ElseIf ReportFilters(2) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        ElseIf ReportFilters(2) = "SELECTED" Then
            Lbl_Header4.Text = "Item Selected : " + AppGlobals.TempSelectedItem
        ElseIf ReportFilters(2) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(4)
        End If
        ' This one buffer is reused for every row, so elements 0 to 4 are cleared for each unmoved
        ' item before being filled.
        Dim ItemDetails(10) As String
        SetToolTipForColumn("UnmovedItems", MastList)
        MastList.BeginUpdate()
        Dim lstitm As ListViewItem, sqlstr As String, SqlItemFilter As String

        ' The two lists differ only in type 39. With the job-work setting on, a type 39 voucher
        ' counts as movement and keeps the item off the report.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            SqlItemFilter = " vchtype not in(12,13,26,27,30,31,32,2,9,36)"
        Else
            SqlItemFilter = " vchtype not in(12,13,26,27,30,31,32,39,2,9,36) "
        End If
        ' The unit name is looked up through the item's v1 in a mastertype 8 master. qty sums v1
        ' and amt1 sums v4 of MasterOpnItem, and both subqueries carry the same MC filter.
        sqlstr = "select code,name,v1,(select name from master1 as mt where mt.code=m.v1 and mt.mastertype=8) as unit "
        sqlstr = sqlstr + " ,(select sum(v1) from MasterOpnItem where mastercode1=m.code "
        If ReportFilters(5) = "ONE" Then
            sqlstr = sqlstr + " and  mastercode2 in (" + CStr(MasterData.MasterName2Code(ReportFilters(7), Me_Mc, 0)) + ") "
        ElseIf ReportFilters(5) = "GROUP" Then
            ' The trailing -1 closes the comma-separated group list, so the IN clause still parses
            ' when the helper returns no codes.
            sqlstr = sqlstr + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ClubQueryWithSingleQuote(ReportFilters(6)) + "-1)) "
        ElseIf ReportFilters(5) = "ALL" Then
            sqlstr = sqlstr + ""
        ElseIf ReportFilters(5) = "SELECTED" Then
            sqlstr = sqlstr + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + " ) "
        End If
        sqlstr = sqlstr + " ) as qty"

        ' This filter block must mirror the qty block above. Otherwise the price, amt1 / qty1,
        ' would mix two different MC selections.
        sqlstr = sqlstr + " ,(select sum(v4) from MasterOpnItem where mastercode1=m.code"
        If ReportFilters(5) = "ONE" Then
            sqlstr = sqlstr + " and  mastercode2 in (" + CStr(MasterData.MasterName2Code(ReportFilters(7), Me_Mc, 0)) + ") "
        ElseIf ReportFilters(5) = "GROUP" Then
            sqlstr = sqlstr + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ClubQueryWithSingleQuote(ReportFilters(6)) + "-1)) "
        ElseIf ReportFilters(5) = "ALL" Then
            sqlstr = sqlstr + ""
        ElseIf ReportFilters(5) = "SELECTED" Then
            sqlstr = sqlstr + "  and mastercode2 in (" + AppGlobals.TempSelectedMC + " ) "
        End If
        sqlstr = sqlstr + " ) as amt1"

        sqlstr = sqlstr + " from master1 as m where m.mastertype=6 "
        ' Item selection uses the same ONE/GROUP/ALL/SELECTED/CATEGORY values as the header label
        ' above. Any other value applies no item filter.
        If ReportFilters(2) = "ONE" Then
            sqlstr = sqlstr + " and m.code in (" + CStr(MasterData.MasterName2Code(ReportFilters(4), Me_Item, 0)) + ") "
        ElseIf ReportFilters(2) = "GROUP" Then
            sqlstr = sqlstr + " and m.parentgrp in (" + ClubGroupCodes(ReportFilters(3)) + "-1) "
        ElseIf ReportFilters(2) = "ALL" Then
            sqlstr = sqlstr + ""
        ElseIf ReportFilters(2) = "SELECTED" Then
            sqlstr = sqlstr + " and m.code in (" + AppGlobals.TempSelectedItem + ") "
        ElseIf ReportFilters(2) = "CATEGORY" Then
            sqlstr = sqlstr + " and m.code in (select mastercode from mastercategory where  catecode = " + CStr(MasterData.MasterName2Code(ReportFilters(4), 121, 0)) + ")"
        End If
        Dim rst As ADODB.Recordset = New ADODB.Recordset
        rst = AppGlobals.RunSqlQueryReturn(sqlstr, 1) : Dim ItVchSql As String, ItrstSet As ADODB.Recordset
        tmpLoopCnt = 1
        Do Until rst.EOF
            If AppGlobals.reportAbort = True Then GoTo exitnow
            ' The progress value relies on RecordCount being known. With 4 items it reads 25, 50,
            ' 75 and 100. An empty result never enters the loop, so there is no division by zero.
            PrgressBar.Value = (tmpLoopCnt / rst.RecordCount) * 100 : tmpLoopCnt += 1
            ' Only whether a row exists matters. A tran2 row for the item with a date within the
            ' range, inclusive at both ends, and in the branch filter counts as movement, unless
            ' its voucher type is one SqlItemFilter leaves out (orders, quotations, indents, stock
            ' taking, ...); sales and purchases, which that list also leaves out, count.
            ItVchSql = " select top 1 vchcode from tran2 where mastercode1 = " & rst.Fields("code").Value & " "
            ItVchSql = ItVchSql + " and dated>=" & ConvDateValForSQL(CDate(ReportFilters(0)), 0, False) & " and dated<=" & ConvDateValForSQL(CDate(ReportFilters(1)), 0, False) & ""
            ItVchSql = ItVchSql + BranchFilter
            ' Types 2 and 9 sit in the NOT IN list, and this OR admits them again. A type 9 row
            ' fails the NOT IN but passes the OR, while a type 12 row fails both and is ignored.
            ItVchSql = ItVchSql + " and (" + SqlItemFilter + " or vchtype in (2,9)) "
            ItrstSet = New ADODB.Recordset
            ItrstSet = AppGlobals.RunSqlQueryReturn(ItVchSql, 1)
            ' A Dim with an initializer inside the loop runs again on every pass, so these start
            ' at zero for each item.
            Dim amt1 As Double = 0, qty1 As Double = 0, si As Integer = 0, chkflg As Boolean = False
            ' An item with any qualifying row has moved and is skipped, so only items with no row
            ' fall into the Else branch.
            If ItrstSet.RecordCount > 0 Then
            Else
                ItemDetails(0) = ""
                ItemDetails(1) = ""
                ItemDetails(2) = ""
                ItemDetails(3) = ""
                ItemDetails(4) = ""
                amt1 = 0 : qty1 = 0

                ' A NULL sum means no opening row under the MC filter, and it is treated as zero.
                If IsDBNull(rst.Fields("amt1").Value) = False Then amt1 = rst.Fields("amt1").Value
                If IsDBNull(rst.Fields("qty").Value) = False Then qty1 = rst.Fields("qty").Value
                chkflg = False
                ' When ReportFilters(9) = "N", unmoved items whose opening quantity sums to zero
                ' are left out. Any other value lists them all.
                If ReportFilters(9) = "N" Then
                    If qty1 <> 0 Then chkflg = True
                Else
                    chkflg = True
                End If

                If chkflg = True Then
                    ItemDetails(0) = rst.Fields("name").Value : ItemDetails(1) = FormatDecimal(qty1, 2)
                    ' Footer slot 1 lines up with the Qty column and slot 4 with Amount. Each
                    ' holds a formatted running total, so a blank slot is set to 0 before the
                    ' first addition.
                    If Trim(Throw_Total_Footer(1)).Length = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = FormatDecimal(Throw_Total_Footer(1) + qty1, 2)
                    If IsDBNull(rst.Fields("unit").Value) = False Then ItemDetails(2) = rst.Fields("unit").Value
                    If ReportFilters(13) = "Y" Then
                        ' The price is the average opening value, shown as 0 when the quantity is
                        ' zero. For example, amt1 1500 and qty1 12 give 125.00.
                        ItemDetails(3) = FormatDecimal(0, 2) : If qty1 <> 0 Then ItemDetails(3) = FormatDecimal(amt1 / qty1, 2)
                        ItemDetails(4) = FormatDecimal(amt1, 2)
                        If Trim(Throw_Total_Footer(4)).Length = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatDecimal(Throw_Total_Footer(4) + amt1, 2)
                    End If
                    FillViewBackColor(MastList, ItemDetails, 0, 1, 1, 1, rst.Fields("code").Value)
                    lstitm = New ListViewItem(ItemDetails)
                    ' The item code, followed by ";", is kept on the row so it can be traced back
                    ' to its master.
                    lstitm.Tag = rst.Fields("code").Value & ";"
                    MastList.Items.Add(lstitm)

                End If
            End If
            rst.MoveNext()
        Loop
        ' The array returned from ShowTotalFooter replaces the caller's array through the ByRef
        ' parameter.
        Throw_Total_Footer = ShowTotalFooter(MastList, Throw_Total_Footer)
' Normal completion, an abort during the loop and the skipped refresh all end here.
exitnow:
        MastList.EndUpdate()
        ' These flags are set on every exit path, including after a full build.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Exit Sub

    End Sub
End Class
