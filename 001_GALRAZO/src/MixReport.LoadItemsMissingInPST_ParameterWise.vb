' Builds a ListView report of item, location and parameter combinations that have nonzero main
' stock at a stock date but no voucher type 36 entry inside a date range. The method runs in a
' fixed order. It either skips a reload, or it does the following: rebuilds the columns from the
' filter array and inventory settings, writes the date headers, runs one SQL query through the
' shared query executor, and turns each returned row into a ListView item. The header columns and
' each row's fill array are driven by the same flags in the same order, so a cell appears under
' its header only while both stay in step. Each listed item also carries a semicolon-separated Tag
' with codes, stock, prices and parameter codes. Both branches end by setting the shared enter and
' abort flags to True and hiding the progress bar.
Imports System
Imports System.Data.OleDb
Imports ADODB
Imports System.Math
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 bound the type 36 check, 2 is the stock date, 4
    ''' is spliced into the SQL as the master1 column shown as item name, 5 and 6 switch the
    ''' Location and Group columns on with "Y", and 7 picks the stock unit columns. CDate on entries
    ''' 0 to 2 raises an error if they do not hold dates.
    ''' </summary>
    Public Sub LoadItemsMissingInPST_ParameterWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const ACDateType As String = CompanyDateTypeAD
        Dim ParameterMaster As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ReportProgressCount As Long
        Dim localDatabase As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' A ticked refresh box together with a report that has already loaded leaves the list
        ' untouched. This branch and the method's final lines both set the same flags and hide the
        ' progress bar.
        If (RefreshReport.Checked = True) And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here means the next call made with the refresh box ticked takes
            ' the first branch instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Item Missing In PST - Parameter Wise"
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            Dim tmpmaincol As Boolean = True, tmpaltcol As Boolean = False, tmpsubcol As Boolean = False
            ' "All" always keeps the main column and adds alt and sub only where the inventory
            ' settings enable them. "Alternate" and "Sub" each show just their own column. "Main",
            ' and any value not matched here, leave only the main column.
            If ReportFilters(7) = "All" Then
                If InventorySettings.AltUnit = True Then tmpaltcol = True
                If InventorySettings.SubUnit = True Then tmpsubcol = True
            ElseIf ReportFilters(7) = "Main" Then
                tmpmaincol = True
            ElseIf ReportFilters(7) = "Alternate" Then
                tmpaltcol = True
                tmpmaincol = False
            ElseIf ReportFilters(7) = "Sub" Then
                tmpsubcol = True
                tmpmaincol = False
            End If
            ' Columns are added in the same order the loop fills tmpFill: name, group, location,
            ' parameters, stock, unit. For example, filter 6 "Y", filter 5 "N", two parameters and
            ' "All" with only AltUnit on gives Item Name, Group, Para1, Para2, Book Stock (Main),
            ' Book Stock (Alt), Unit: seven columns, indexes 0 to 6.
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)

            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)

            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            ' NumberofParameter from 1 to 5 adds that many caption columns. Any other value adds
            ' none, and the row fill below then writes no parameter cells either, so the two stay
            ' aligned.
            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption5, 100, HorizontalAlignment.Left)
            End If
            If tmpmaincol Then MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
            If tmpaltcol Then MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
            If tmpsubcol Then MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            ' The saved layout is applied only after every column exists, under the key
            ' "ItemsMissingInPST".
            LoadListViewLayout("ItemsMissingInPST", MastList)
            ' 26 slots. The widest possible row is 12 cells (name, group, location, five
            ' parameters, three stock columns and unit), so the slots cleared each pass cover
            ' every cell a row can use.
            Dim tmpFill(25) As String
            ' The display format depends on the company date type. Header2 shows the type 36 check
            ' range and Header4 shows the date the stock is summed up to.
            If AppGlobals.Comp_CompanyDateType = ACDateType Then
                Lbl_Header2.Text = "Date From : " & Convert_AC_DisplayDate(CDate(ReportFilters(0))) & " To : " & Convert_AC_DisplayDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            If AppGlobals.Comp_CompanyDateType = ACDateType Then
                Lbl_Header4.Text = "Stock Date : " & Convert_AC_DisplayDate(CDate(ReportFilters(2)))
            Else
                Lbl_Header4.Text = "Stock Date : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            ' Starting at 1 means the first row already moves the bar, and the last row reaches
            ' exactly 100.
            ReportProgressCount = 1
            Dim ItmLvw As ListViewItem
            Dim tmpQry As String = ""
            Dim tmprscnt As New Recordset
            ' The inner query returns one row per item, location and parameter combination. The
            ' outer query filters those rows by the item's group and sorts by the displayed name.
            tmpQry = "select * from (select  "
            ' ReportFilters(4) is inserted as a column name, not a value, so it must name a column
            ' of master1.
            tmpQry = tmpQry & " tb2.itemcode,(select " & ReportFilters(4) & " from master1 where code=tb2.itemcode) as Iname"
            tmpQry = tmpQry & " ,(select parentgrp from master1 where code=tb2.itemcode) as grpcode"
            ' The group name is looked up through the item's parentgrp code. The unit names below
            ' use the same pattern with the item's v1, v4 and v8 codes.
            tmpQry = tmpQry & " ,(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=tb2.itemcode)) as grp"
            tmpQry = tmpQry & " ,tb2.mastercode1,(select name from master1 where code=tb2.mastercode1) as MCname"
            tmpQry = tmpQry & " ,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5"
            ' v1, v4 and v8 of the item hold the main, alternate and sub unit codes. The codes are
            ' read into the Tag, and only the main unit name is displayed.
            tmpQry = tmpQry & " ,(select v1 from master1 where code=tb2.itemcode) as MUnitcode"
            tmpQry = tmpQry & " ,(select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=tb2.itemcode)) as MUnit"
            ' Every stock subquery matches all seven keys (item, location, para1 to para5), so it
            ' sums only the current combination and counts entries up to and including the stock
            ' date. This first sum takes voucher types 2, 3, 9 and 10 and leaves out AdjRecType 25
            ' and 8.
            tmpQry = tmpQry & " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Mstockqty"
            ' The second sum takes a different set of voucher types and applies no AdjRecType
            ' filter. SUM returns NULL when no entry matches, and the loop below handles that
            ' case.
            tmpQry = tmpQry & " ,(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Mstockqty1"
            tmpQry = tmpQry & " ,(select v4 from master1 where code=tb2.itemcode) as Aunitcode"
            tmpQry = tmpQry & " ,(select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=tb2.itemcode)) as AUnit"
            tmpQry = tmpQry & " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Astockqty "
            tmpQry = tmpQry & " ,(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Astockqty1 "
            tmpQry = tmpQry & " ,(select v8 from master1 where code=tb2.itemcode) as SUnitcode"
            tmpQry = tmpQry & " ,(select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=tb2.itemcode)) as SUnit"
            tmpQry = tmpQry & " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8)" & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Sstockqty "
            tmpQry = tmpQry & " ,(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  ) as Sstockqty1 "
            ' Each price column takes one value from the latest matching entry of voucher type 0,
            ' 2, 4, 6 or 8 on or before the stock date. When several entries share that latest
            ' date, the database chooses which one is returned.
            tmpQry = tmpQry & " ,(select top 1 saleprice1 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (0,2,4,6,8) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  order by vchdate desc) as Sp1  "
            tmpQry = tmpQry & " ,(select top 1 saleprice2 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (0,2,4,6,8)" & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "   order by vchdate desc) as Sp2  "
            tmpQry = tmpQry & " ,(select top 1 saleprice3 from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (0,2,4,6,8) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "  order by vchdate desc) as Sp3  "
            tmpQry = tmpQry & " ,(select top 1 MRP from itemparameterdetails as t2 where t2.itemcode=tb2.itemcode and t2.mastercode1=tb2.mastercode1 and t2.para1=tb2.para1 and t2.para2=tb2.para2 and t2.para3=tb2.para3 and t2.para4=tb2.para4 and t2.para5=tb2.para5 and t2.vchtype in (0,2,4,6,8) " & "  and t2.vchdate <=   " & funcDateAdd(CDate(ReportFilters(2)), 0, False) & " "
            tmpQry = tmpQry & "   order by vchdate desc) as mrp  "
            ' The self join is an anti-join. tb3 rows are limited in the ON clause to type 36
            ' entries inside the date range, so a combination with no such entry keeps its tb2
            ' rows with a NULL tb3.itemcode. A type 36 entry dated inside the range drops the
            ' combination. One dated only outside the range keeps it.
            tmpQry = tmpQry & " from itemparameterdetails as tb2 left join itemparameterdetails as tb3 on tb2.itemcode=tb3.itemcode"
            tmpQry = tmpQry & " and tb2.mastercode1=tb3.mastercode1 and tb2.para1=tb3.para1 and tb2.para2=tb3.para2 and tb2.para3=tb3.para3 and tb2.para4=tb3.para4 and tb2.para5=tb3.para5"
            tmpQry = tmpQry & " and  tb3.vchtype=36 " & "  and tb3.vchdate>=" & funcDateAdd(CDate(ReportFilters(0)), 0, False) & " and tb3.vchdate <=" & funcDateAdd(CDate(ReportFilters(1)), 0, False) & ""
            ' Excluding type 36 rows from tb2 means a combination recorded only in type 36 entries
            ' never appears.
            tmpQry = tmpQry & " where(tb2.vchtype <> 36 And tb3.itemcode Is null) "
            ' Only items whose master1 row is mastertype 6 with b5, b7 and b8 zero and b6 nonzero
            ' take part.
            tmpQry = tmpQry & " and tb2.itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"
            ' Grouping on all seven keys collapses many voucher rows into one row, which gives the
            ' correlated subqueries above a single key to match on.
            tmpQry = tmpQry & " group by tb2.itemcode,tb2.mastercode1,tb2.para1,tb2.para2,tb2.para3,tb2.para4,tb2.para5) as v "
            ' SQL evaluates AND before OR, so a group passes when b7=0 alone, or when b7<>0, V21=2
            ' and mastertype=5 hold together.
            tmpQry = tmpQry & " where grpcode in (select code from master1 where b7=0 or (b7<>0 and V21=2) and mastertype=5) order by Iname"
            ' The returned record count drives the progress bar, so the recordset must report a
            ' real count.
            tmprscnt = localDatabase.RunSqlQueryReturn(tmpQry, 1)
            Do While Not tmprscnt.EOF = True
                ' The loop leaves before MoveNext whenever reportAbort is True when a row is
                ' reached. Rows already added stay in the list, and this method itself only ever
                ' sets the flag to True.
                If AppGlobals.reportAbort = True Then Exit Do
                ' With 4 rows the bar shows 25, 50, 75 and 100. With 3 rows, 1/3*100 = 33.33
                ' rounds to 33.
                PrgressBar.Value = CInt((ReportProgressCount / tmprscnt.RecordCount) * 100)
                ReportProgressCount = ReportProgressCount + 1
                ' The slots are reset for every row because a NULL field skips its write. Without
                ' the reset, that cell would keep the previous item's text.
                tmpFill(0) = ""
                tmpFill(1) = ""
                tmpFill(2) = ""
                tmpFill(3) = ""
                tmpFill(4) = ""
                tmpFill(5) = ""
                tmpFill(6) = ""
                tmpFill(7) = ""
                tmpFill(8) = ""
                tmpFill(9) = ""
                tmpFill(10) = ""
                tmpFill(11) = ""
                tmpFill(12) = ""
                tmpFill(13) = ""
                tmpFill(14) = ""
                tmpFill(15) = ""
                tmpFill(16) = ""
                tmpFill(17) = ""
                tmpFill(18) = ""
                tmpFill(19) = ""
                '-----------------------------------------------
                Dim Ind As Integer = 0
                ' Each unit's book stock starts at zero and adds both voucher sums. For example,
                ' sums of 10 and -4 give 6, and a NULL sum contributes nothing.
                Dim tmpQty As Double = 0, tmpAltQty As Double = 0, tmpSubQty As Double = 0
                If IsDBNull(tmprscnt.Fields("Mstockqty").Value) = False Then
                    tmpQty = tmpQty + tmprscnt.Fields("Mstockqty").Value
                End If
                If IsDBNull(tmprscnt.Fields("Mstockqty1").Value) = False Then
                    tmpQty = tmpQty + tmprscnt.Fields("Mstockqty1").Value
                End If
                If IsDBNull(tmprscnt.Fields("Astockqty").Value) = False Then
                    tmpAltQty = tmpAltQty + tmprscnt.Fields("Astockqty").Value
                End If
                If IsDBNull(tmprscnt.Fields("Astockqty1").Value) = False Then
                    tmpAltQty = tmpAltQty + tmprscnt.Fields("Astockqty1").Value
                End If
                If IsDBNull(tmprscnt.Fields("Sstockqty").Value) = False Then
                    tmpSubQty = tmpSubQty + tmprscnt.Fields("Sstockqty").Value
                End If
                If IsDBNull(tmprscnt.Fields("Sstockqty1").Value) = False Then
                    tmpSubQty = tmpSubQty + tmprscnt.Fields("Sstockqty1").Value
                End If
                ' The two sums are added to give book stock. Only the main quantity decides below
                ' whether the row is listed: zero main stock skips the variant even when alt or
                ' sub is nonzero, and negative stock is listed.
                '------------------------------------------------
                If tmpQty <> 0 Then

                    'Item Name
                    If IsDBNull(tmprscnt.Fields("Iname").Value) = False Then
                        ' A NULL name leaves the cell empty, but Ind still advances so the later
                        ' cells stay under their headers.
                        tmpFill(Ind) = tmprscnt.Fields("Iname").Value
                    End If
                    Ind += 1

                    'Grp
                    If ReportFilters(6) = "Y" Then
                        ' The group slot is used only when the Group column was added, mirroring
                        ' the header condition.
                        If IsDBNull(tmprscnt.Fields("grp").Value) = False Then
                            tmpFill(Ind) = tmprscnt.Fields("grp").Value
                        End If
                        Ind += 1
                    End If
                    'Location
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(tmprscnt.Fields("MCname").Value) = False Then
                            tmpFill(Ind) = tmprscnt.Fields("MCname").Value
                        End If
                        Ind += 1
                    End If
                    ' Each parameter is kept twice: its display name goes into the cell and its
                    ' raw code is kept for the Tag. Parameters beyond NumberofParameter stay empty
                    ' strings.
                    Dim tmppara1 As String = "", tmppara2 As String = "", tmppara3 As String = "", tmppara4 As String = "", tmppara5 As String = ""
                    ' Every branch converts the stored codes to names with
                    ' MasterParameterCode2Name. Ind advances even when a code is NULL, so the
                    ' parameter cells always fill exactly NumberofParameter columns.
                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para1").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmppara1 = tmprscnt.Fields("para1").Value
                        End If
                        Ind += 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para1").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmppara1 = tmprscnt.Fields("para1").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para2").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmppara2 = tmprscnt.Fields("para2").Value
                        End If
                        Ind += 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para1").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmppara1 = tmprscnt.Fields("para1").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para2").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmppara2 = tmprscnt.Fields("para2").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para3").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmppara3 = tmprscnt.Fields("para3").Value
                        End If
                        Ind += 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para1").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmppara1 = tmprscnt.Fields("para1").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para2").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmppara2 = tmprscnt.Fields("para2").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para3").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmppara3 = tmprscnt.Fields("para3").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para4").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para4").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para4").Value) = False Then
                            tmppara4 = tmprscnt.Fields("para4").Value
                        End If
                        Ind += 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para1").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para1").Value) = False Then
                            tmppara1 = tmprscnt.Fields("para1").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para2").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para2").Value) = False Then
                            tmppara2 = tmprscnt.Fields("para2").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para3").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para3").Value) = False Then
                            tmppara3 = tmprscnt.Fields("para3").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para4").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para4").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para4").Value) = False Then
                            tmppara4 = tmprscnt.Fields("para4").Value
                        End If
                        Ind += 1
                        If IsDBNull(tmprscnt.Fields("para5").Value) = False Then
                            tmpFill(Ind) = ParameterMaster.MasterParameterCode2Name(tmprscnt.Fields("para5").Value)
                        End If
                        If IsDBNull(tmprscnt.Fields("para5").Value) = False Then
                            tmppara5 = tmprscnt.Fields("para5").Value
                        End If
                        Ind += 1
                    End If
                    ' Stock cells follow the header order main, alt, sub and use the same flags,
                    ' each rounded to 2 decimals for display. The unformatted values go into the
                    ' Tag.
                    If tmpmaincol Then
                        tmpFill(Ind) = FormatDecimal(tmpQty, 2)
                        Ind += 1
                    End If
                    If tmpaltcol Then
                        tmpFill(Ind) = FormatDecimal(tmpAltQty, 2)
                        Ind += 1
                    End If
                    If tmpsubcol Then
                        tmpFill(Ind) = FormatDecimal(tmpSubQty, 2)
                        Ind += 1
                    End If
                    ' The Unit column always shows the main unit name, even when only the
                    ' alternate or sub stock column is shown.
                    If IsDBNull(tmprscnt.Fields("MUnit").Value) = False Then
                        tmpFill(Ind) = tmprscnt.Fields("MUnit").Value
                    End If
                    Ind += 1

                    ' The first array element becomes the item text and the rest become subitems.
                    ' Cells beyond the visible columns are not shown in Details view.
                    ItmLvw = New ListViewItem(tmpFill)
                    ' These six fields are assigned to Double without a DBNull check. A NULL item,
                    ' group, location or unit code raises InvalidCastException and ends the load.
                    Dim tmpitmcode As Double = tmprscnt.Fields("itemcode").Value
                    Dim tmpgrpcode As Double = tmprscnt.Fields("grpcode").Value
                    Dim tmpmastercode1 As Double = tmprscnt.Fields("mastercode1").Value
                    Dim tmpmainstock As Double = tmpQty
                    Dim tmpmainunitcode As Double = tmprscnt.Fields("MUnitcode").Value
                    Dim tmpaltStock As Double = tmpAltQty
                    Dim tmpaltunitcode As Double = tmprscnt.Fields("Aunitcode").Value
                    Dim tmpsubstock As Double = tmpSubQty
                    Dim tmpsubunitcode As Double = tmprscnt.Fields("SUnitcode").Value
                    Dim tmpmrp As Double = 0, tmpsp1 As Double = 0, tmpsp2 As Double = 0, tmpsp3 As Double = 0
                    ' Any price column with no matching entry stays 0 in the Tag.
                    If IsDBNull(tmprscnt.Fields("Sp1").Value) = False Then
                        tmpsp1 = tmprscnt.Fields("Sp1").Value
                    End If
                    If IsDBNull(tmprscnt.Fields("Sp2").Value) = False Then
                        tmpsp2 = tmprscnt.Fields("Sp2").Value
                    End If
                    If IsDBNull(tmprscnt.Fields("Sp3").Value) = False Then
                        tmpsp3 = tmprscnt.Fields("Sp3").Value
                    End If
                    If IsDBNull(tmprscnt.Fields("mrp").Value) = False Then
                        tmpmrp = tmprscnt.Fields("mrp").Value
                    End If
                    ' This report has no batch, lot or additional data, so those Tag fields are
                    ' empty, and both the manufacture and expiry dates take Comp_BooksFrom.
                    Dim tmpbatchcode As String = ""
                    Dim tmppara1code As String = tmppara1
                    Dim tmppara2code As String = tmppara2
                    Dim tmppara3code As String = tmppara3
                    Dim tmppara4code As String = tmppara4
                    Dim tmppara5code As String = tmppara5
                    Dim tmPLotNo As String = ""
                    Dim tmpAdditional As String = ""
                    Dim tmpManufacAct As Date = AppGlobals.Comp_BooksFrom
                    Dim tmpExpiryDate As Date = AppGlobals.Comp_BooksFrom
                    ' The Tag is positional. After "ParameterItemWise" come 23 fields, each ending
                    ' in ";". Inserting or moving one shifts every later position. The numbers and
                    ' dates are concatenated with "&", so they follow the current culture's
                    ' formatting.
                    ItmLvw.Tag = "ParameterItemWise;" & tmpitmcode & ";" & tmpgrpcode & ";" & tmpmastercode1 & ";" & tmpmainstock & ";" & tmpmainunitcode & ";" & tmpaltStock & ";" & tmpaltunitcode & ";" & tmpsubstock & ";" & tmpsubunitcode & ";" & tmpmrp & ";" & tmpsp1 & ";" & tmpsp2 & ";" & tmpsp3 & ";"
                    ItmLvw.Tag = ItmLvw.Tag & tmpbatchcode & ";" & tmppara1code & ";" & tmppara2code & ";" & tmppara3code & ";" & tmppara4code & ";" & tmppara5code & ";" & tmPLotNo & ";" & tmpManufacAct & ";" & tmpExpiryDate & ";" & tmpAdditional & ";"
                    MastList.Items.Add(ItmLvw)
                End If
                ' The cursor advances only here, after the row has been either listed or skipped
                ' for zero main stock.
                tmprscnt.MoveNext()
            Loop
        End If
        ' Both branches reach these lines. The report leaves reportAbort True, so any later loop
        ' that checks the flag stops at its first row unless the flag is cleared in between.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
