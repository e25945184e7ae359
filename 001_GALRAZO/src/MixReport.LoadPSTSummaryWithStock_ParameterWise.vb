' Builds a parameter-wise PST stock report in a ListView. For each item, location and up to five
' parameter values, it compares quantities posted on voucher type 36 within a date range against
' book stock up to a separate stock date. The single method first lays out the columns and header
' labels from ReportFilters and InventorySettings. It then runs one grouped SQL query through
' QueryExecutor and turns each result row into a ListViewItem whose cell order must match the
' column order. Footer totals accumulate in the caller's Throw_Total_Footer array, while
' ReportReload and AppGlobals.reportAbort let a repeat call with RefreshReport checked stop a load
' instead of starting another.
Imports GALRAZO.ModGeneral
Imports ADODB
Imports GALRAZO.ModShared
Imports GALRAZO.ModNumber
Imports GALRAZO.ModDate

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 bound the PST date range, 2 is the stock date, 4
    ''' is spliced into the SQL as the item-name column, 5 and 6 switch on the Location and Group
    ''' columns with "Y", 7 = "Y" shows every row, 8 picks the location mode, 9 and 10 give the
    ''' location category and location name, and 11 picks which stock units appear.
    ''' Throw_Total_Footer is indexed by the same positions as the list columns.
    ''' </summary>
    Public Sub LoadPSTSummaryWithStock_ParameterWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MyCompany As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        Dim ReportRowIndex As Long
        Dim rsSale As Recordset
        Dim sqlstring As String
        Dim Itemcode As Double
        Dim grpcode As Double
        Dim Mstockqty As Double
        Dim tempmstkqty As Double
        Dim Astockqty As Double
        Dim tempAstkqty As Double
        Dim Sstockqty As Double
        Dim tempSstkqty As Double
        Dim Shownstrg() As String
        Dim ItemSaleRate1 As Double
        Dim ItemSaleRate2 As Double
        Dim ItemSaleRate3 As Double
        Dim ItemMRPRate As Double
        Dim MCname As String
        Dim MCcode As Double
        Dim Para1 As String
        Dim Para2 As String
        Dim Para3 As String
        Dim Para4 As String
        Dim Para5 As String
        Dim MUnit As String
        Dim Aunit As String
        Dim Muntcode As Double, Aunitcode As Double, SUnitcode As Double
        Dim FromDate As Date, ToDate As Date
        Dim ShowRow As Boolean
        Dim tempnum As Integer
        ' In VB.NET this single declaration makes all three variables Double, so the differences
        ' keep their fractional part.
        Dim MDiff, ADiff, SDiff As Double
        ' When RefreshReport is ticked and a load has already started (ReportReload True), nothing
        ' is rebuilt. The flags set here make a running load leave its row loop at the next
        ' reportAbort check.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded for the caller, so the next call with RefreshReport
            ' ticked takes the abort branch above.
            ReportReload = True
            LableHading.Text = "PST Summary With Stock Parameter Wise"
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()
            Dim BStock As Boolean = False
            Dim AStock As Boolean = False
            Dim SStock As Boolean = False
            ' "All" always shows main stock and adds alternate and sub stock only when
            ' InventorySettings enables those units. "Alternate" and "Sub" show that unit alone.
            ' Any other value leaves all three flags False, so no book-stock or difference columns
            ' appear.
            If ReportFilters(11) = "All" Then
                BStock = True
                If InventorySettings.AltUnit = True Then
                    AStock = True
                End If
                If InventorySettings.SubUnit = True Then
                    SStock = True
                End If
            ElseIf ReportFilters(11) = "Main" Then
                BStock = True
            ElseIf ReportFilters(11) = "Alternate" Then
                AStock = True
                BStock = False
            ElseIf ReportFilters(11) = "Sub" Then
                SStock = True
                BStock = False
            End If
            ' Columns are added in the exact order the row loop fills Shownstrg: item, optional
            ' group, optional location, parameters, PST stock, unit, then the book/difference
            ' pairs. Reordering one side without the other shifts every later cell and footer
            ' total.
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
            End If
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            End If
            ' Only counts 1 to 5 add parameter columns. Any other count adds none, and the row
            ' loop below then skips parameter cells too, so the two stay aligned.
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

            ' PST stock is always shown in the main unit, whatever ReportFilters(11) selects for
            ' the book-stock columns.
            MastList.Columns.Add("PST Stock", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            If BStock = True Then
                MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Main)", 100, HorizontalAlignment.Right)
            End If
            If AStock = True Then
                MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Alt)", 100, HorizontalAlignment.Right)
            End If
            If SStock = True Then
                MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Sub)", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            Call UpdateReportHistoryIndex("PSTSummaryWithStock", MastList)
            ' ReDim 25 gives slots 0 to 25. The widest row uses 16 cells (item, group, location,
            ' five parameters, PST stock, unit and three pairs), so tempnum never passes 15.
            ReDim Shownstrg(25)

            ' Under the DateTypeBS setting the range goes through BetDtFmt. Otherwise it is
            ' printed as dd-MM-yyyy; for example, 5 March 2024 becomes 05-03-2024.
            If AppGlobals.Comp_CompanyDateType = DateTypeBS Then
                Lbl_Header2.Text = "Date From : " & BetDtFmt(CDate(ReportFilters(0))) & " To : " & BetDtFmt(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' The stock date is printed as stored in the filter text, unformatted, unlike the
            ' range above.
            Lbl_Header4.Text = "Stock Date : " & ReportFilters(2)
            If ReportFilters(8) = "ONE" Then
                Lbl_Header5.Text = "Location : " & ReportFilters(10)
            ElseIf ReportFilters(8) = "ALL" Then
                Lbl_Header5.Text = "All Location"
            ElseIf ReportFilters(8) = "GROUP" Then
                Lbl_Header5.Text = "Location Category : " & ReportFilters(9)
            ElseIf ReportFilters(8) = "SELECTED" Then
                Lbl_Header5.Text = "Selected Location"
            End If

            ' Starts at 1 so the first fetched row already moves the progress bar, and the last
            ' row reaches exactly 100.
            ReportRowIndex = 1
            rsSale = New ADODB.Recordset
            ' The inner query returns one row per distinct item, location (mastercode1) and para1
            ' to para5 combination. It sums that combination's PST quantities in main, alternate
            ' and sub units, and uses correlated subqueries for names, units, book stock and
            ' prices. ReportFilters(4) is pasted in as a column name of master1, so it must name a
            ' real column.
            sqlstring = " select * from (select itemcode,(select " & ReportFilters(4) & " from master1 where code=itemparameterdetails.itemcode) as Iname"
            sqlstring = sqlstring + ",(select parentgrp from master1 where code=itemparameterdetails.itemcode) as grpcode"
            sqlstring = sqlstring + ",(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=itemparameterdetails.itemcode)) as grp"
            sqlstring = sqlstring + ",mastercode1,(select name from master1 where code=itemparameterdetails.mastercode1) as MCname"
            sqlstring = sqlstring + ",para1,para2,para3,para4,para5"
            sqlstring = sqlstring + ",sum(mainqty) as PSTMStk,sum(altqty) as PSTAStk,sum(subqty) as PSTSStk"
            sqlstring = sqlstring + ",(select v1 from master1 where code=itemparameterdetails.itemcode) as MUnitcode"
            sqlstring = sqlstring + ",(select m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=itemparameterdetails.itemcode)) as MUnit"
            ' Book stock for a combination is split into two correlated sums over all matching
            ' rows dated on or before the stock date. This first sum covers voucher types 2, 3, 9
            ' and 10 and leaves out AdjRecType 25 and 8; the second covers the other listed types.
            ' The row loop adds the two halves together.
            sqlstring = sqlstring + ",(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + "  ) as Mstockqty"
            ' This half applies no AdjRecType exclusion. Voucher type 36, which supplies the PST
            ' quantities, is in neither half, so PST entries never count toward book stock.
            sqlstring = sqlstring + ",(select sum(t2.mainqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0) "
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + "  ) as Mstockqty1 "
            sqlstring = sqlstring + ",(select v4 from master1 where code=itemparameterdetails.itemcode) as Aunitcode"
            sqlstring = sqlstring + ",(select m1.name from master1 as m1 where m1.code in (select v4 from master1 where code=itemparameterdetails.itemcode)) as AUnit"
            ' The alternate-unit and sub-unit book stock below repeat the same two-half split on
            ' altqty and subqty. Any change to the voucher-type lists has to be repeated in all
            ' six subqueries to keep the units consistent.
            sqlstring = sqlstring + ",(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + "  ) as Astockqty"
            sqlstring = sqlstring + ",(select sum(t2.altqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + " ) as Astockqty1 "
            sqlstring = sqlstring + ",(select v8 from master1 where code=itemparameterdetails.itemcode) as SUnitcode"
            sqlstring = sqlstring + ",(select m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=itemparameterdetails.itemcode)) as SUnit"
            sqlstring = sqlstring + ",(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + "  ) as Sstockqty"
            sqlstring = sqlstring + ",(select sum(t2.subqty) from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (11,4,8,5,6,7,40,41,0)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + "  ) as Sstockqty1 "
            'Sales Price
            sqlstring = sqlstring + ",(select top 1 saleprice1 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (0,2,4,6,8) "
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            ' Sp1, Sp2, Sp3 and mrp each come from the latest matching row dated on or before the
            ' stock date, among voucher types 0, 2, 4, 6 and 8. With no such row they are NULL,
            ' and the loop then treats them as 0.
            sqlstring = sqlstring + " order by vchdate desc) as Sp1 "
            sqlstring = sqlstring + ",(select top 1 saleprice2 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (0,2,4,6,8)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + " order by vchdate desc) as Sp2 "
            sqlstring = sqlstring + ",(select top 1 saleprice3 from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (0,2,4,6,8)"
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + " order by vchdate desc) as Sp3 "
            sqlstring = sqlstring + ",(select top 1 MRP from itemparameterdetails as t2 where t2.itemcode=itemparameterdetails.itemcode and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 and t2.vchtype in (0,2,4,6,8) "
            sqlstring = sqlstring + "  and t2.vchdate <=   " & BetDtFms(CDate(ReportFilters(2)), 0, False) & " "
            sqlstring = sqlstring + " order by vchdate desc) as mrp "
            ' The base rows are voucher type 36 entries between the from and to dates, both ends
            ' included. A combination with no such entry in the range produces no report row,
            ' whatever its book stock.
            sqlstring = sqlstring + " from itemparameterdetails where vchtype=36   "
            sqlstring = sqlstring + "  and vchdate >=   " & BetDtFms(CDate(ReportFilters(0)), 0, False) & "    and vchdate <=   " & BetDtFms(CDate(ReportFilters(1)), 0, False) & "  "
            ' Restricts items to master1 rows of mastertype 6 with the b5, b6, b7 and b8 flag
            ' values shown. The outer query applies a further filter on the item's group.
            sqlstring = sqlstring + " and itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"
            ' Location mode "ONE" turns the location name into a code through MasterName2Code.
            ' "ALL" adds no condition. "GROUP" and "SELECTED" build IN lists, and any other value
            ' also adds no condition.
            If ReportFilters(8) = "ONE" Then
                sqlstring = sqlstring + " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " "
            ElseIf ReportFilters(8) = "ALL" Then
                sqlstring = sqlstring + ""
            ElseIf ReportFilters(8) = "GROUP" Then
                ' The literal -1 is written straight after the helper's text, before the closing
                ' parenthesis. The helper's output must therefore be empty or end with a comma;
                ' otherwise SQL would read, for example, "12,15-1" as the two values 12 and 14.
                sqlstring = sqlstring + " and mastercode1 in (" & getSelectedGroupCode(ReportFilters(9)) & "-1)"
            ElseIf ReportFilters(8) = "SELECTED" Then
                ' TempSelectedMC is inserted as-is, so it must already hold a non-empty
                ' comma-separated list of location codes.
                sqlstring = sqlstring + " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' The GROUP BY on item, location and para1 to para5 is what makes each correlated
            ' subquery above match exactly one report row. The outer filter then keeps only items
            ' whose parent group is a mastertype 5 record with b7 non-zero and V21 = 2.
            sqlstring = sqlstring + " group by itemcode,mastercode1,para1,para2,para3,para4,para5 ) as v where   grpcode in (select code from master1 where (b7<>0 and V21=2) and mastertype=5)"

            rsSale = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
            While rsSale.EOF = False
                ' reportAbort is checked once per row. Because the method leaves it True on exit,
                ' a later load must clear it first, or this loop stops at the first row.
                If AppGlobals.reportAbort = True Then Exit While
                ' With 3 rows, the bar takes 33.33, 66.67 and 100. Assigning to the Integer Value
                ' property rounds these to 33, 67 and 100.
                PrgressBar.Value = ReportRowIndex / rsSale.RecordCount * 100
                ReportRowIndex = ReportRowIndex + 1
                ' Clears the cells from the previous row so a NULL name or parameter shows blank
                ' rather than the last row's text. The widest row uses only slots 0 to 15.
                Shownstrg(0) = ""
                Shownstrg(1) = ""
                Shownstrg(2) = ""
                Shownstrg(3) = ""
                Shownstrg(4) = ""
                Shownstrg(5) = ""
                Shownstrg(6) = ""
                Shownstrg(7) = ""
                Shownstrg(8) = ""
                Shownstrg(9) = ""
                Shownstrg(10) = ""
                Shownstrg(11) = ""
                Shownstrg(12) = ""
                Shownstrg(13) = ""
                Shownstrg(14) = ""
                Shownstrg(15) = ""
                Shownstrg(16) = ""
                Shownstrg(17) = ""
                Shownstrg(18) = ""
                Shownstrg(19) = ""
                tempnum = 0
                ' Every quantity restarts at 0 so a NULL field contributes nothing. The book-stock
                ' halves are added with += and would otherwise carry over from the previous row.
                Mstockqty = 0
                Astockqty = 0
                Sstockqty = 0

                tempmstkqty = 0
                tempAstkqty = 0
                tempSstkqty = 0

                MDiff = 0
                ADiff = 0
                SDiff = 0

                ' PST quantities are the sums of the voucher type 36 rows in the date range. A
                ' NULL sum stays 0.
                If IsDBNull(rsSale.Fields("PSTMStk").Value) = False Then Mstockqty = rsSale.Fields("PSTMStk").Value
                If IsDBNull(rsSale.Fields("PSTAStk").Value) = False Then Astockqty = rsSale.Fields("PSTAStk").Value
                If IsDBNull(rsSale.Fields("PSTSStk").Value) = False Then Sstockqty = rsSale.Fields("PSTSStk").Value

                ' Book stock is the sum of its two halves, each counted as 0 when NULL. For
                ' example, halves of 12 and -5 give a main book stock of 7.
                If IsDBNull(rsSale.Fields("Mstockqty").Value) = False Then tempmstkqty += rsSale.Fields("Mstockqty").Value
                If IsDBNull(rsSale.Fields("Mstockqty1").Value) = False Then tempmstkqty += rsSale.Fields("Mstockqty1").Value
                If IsDBNull(rsSale.Fields("Astockqty").Value) = False Then tempAstkqty = tempAstkqty + rsSale.Fields("Astockqty").Value
                If IsDBNull(rsSale.Fields("Astockqty1").Value) = False Then tempAstkqty = tempAstkqty + rsSale.Fields("Astockqty1").Value
                If IsDBNull(rsSale.Fields("Sstockqty").Value) = False Then tempSstkqty = tempSstkqty + rsSale.Fields("Sstockqty").Value
                If IsDBNull(rsSale.Fields("Sstockqty1").Value) = False Then tempSstkqty = tempSstkqty + rsSale.Fields("Sstockqty1").Value
                ' Difference = PST stock minus book stock. A PST main quantity of 10 against a
                ' book stock of 7 gives MDiff 3, and a PST quantity of 5 against the same book
                ' stock gives -2.
                MDiff = Mstockqty - tempmstkqty
                ADiff = Astockqty - tempAstkqty
                SDiff = Sstockqty - tempSstkqty
                ShowRow = False
                ' With ReportFilters(7) = "Y" every combination is listed. Otherwise a row appears
                ' only when the main-unit difference, passed through FormatRound to two places, is
                ' non-zero. Alternate and sub differences never decide whether a row is shown.
                If ReportFilters(7) = "Y" Then
                    ShowRow = True
                Else
                    If FormatRound(MDiff, 2) <> 0 Then ShowRow = True
                End If
                If ShowRow = True Then


                    ' tempnum is the running cell position. Each optional block advances it only
                    ' when its column exists, which keeps cells and footer totals under the
                    ' matching headers.
                    If IsDBNull(rsSale.Fields("Iname").Value) = False Then Shownstrg(tempnum) = rsSale.Fields("Iname").Value
                    tempnum = tempnum + 1

                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(rsSale.Fields("grp").Value) = False Then Shownstrg(tempnum) = rsSale.Fields("grp").Value
                        tempnum = tempnum + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(rsSale.Fields("MCname").Value) = False Then Shownstrg(tempnum) = rsSale.Fields("MCname").Value
                        tempnum = tempnum + 1
                    End If

                    ' The cells get the display name from MasterParameterCode2Name, while Para1 to
                    ' Para5 keep the raw codes for the row tag below. Parameters beyond the
                    ' configured count stay blank in the tag.
                    Para1 = "" : Para2 = "" : Para3 = "" : Para4 = "" : Para5 = ""
                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para1").Value)
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Para1 = rsSale.Fields("para1").Value
                        tempnum = tempnum + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para1").Value)
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Para1 = rsSale.Fields("para1").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para2").Value)
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Para2 = rsSale.Fields("para2").Value
                        tempnum = tempnum + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para1").Value)
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Para1 = rsSale.Fields("para1").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para2").Value)
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Para2 = rsSale.Fields("para2").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para3").Value)
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Para3 = rsSale.Fields("para3").Value
                        tempnum = tempnum + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para1").Value)
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Para1 = rsSale.Fields("para1").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para2").Value)
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Para2 = rsSale.Fields("para2").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para3").Value)
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Para3 = rsSale.Fields("para3").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para4").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para4").Value)
                        If IsDBNull(rsSale.Fields("para4").Value) = False Then Para4 = rsSale.Fields("para4").Value
                        tempnum = tempnum + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para1").Value)
                        If IsDBNull(rsSale.Fields("para1").Value) = False Then Para1 = rsSale.Fields("para1").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para2").Value)
                        If IsDBNull(rsSale.Fields("para2").Value) = False Then Para2 = rsSale.Fields("para2").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para3").Value)
                        If IsDBNull(rsSale.Fields("para3").Value) = False Then Para3 = rsSale.Fields("para3").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para4").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para4").Value)
                        If IsDBNull(rsSale.Fields("para4").Value) = False Then Para4 = rsSale.Fields("para4").Value
                        tempnum = tempnum + 1
                        If IsDBNull(rsSale.Fields("para5").Value) = False Then Shownstrg(tempnum) = MasterData.MasterParameterCode2Name(rsSale.Fields("para5").Value)
                        If IsDBNull(rsSale.Fields("para5").Value) = False Then Para5 = rsSale.Fields("para5").Value
                        tempnum = tempnum + 1
                    End If

                    ' Each numeric column adds its value to the footer slot with the same index. A
                    ' blank slot starts at 0, and totals are rounded to the company's currency
                    ' decimals while the cells use two places. The array is never cleared here, so
                    ' the caller must reset it before a fresh load.
                    Shownstrg(tempnum) = FormatRound(Mstockqty, 2)
                    If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                    Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + Mstockqty, MyCompany.CurrencyDecimalPlace)
                    tempnum = tempnum + 1

                    ' The unit cell is text and is left out of the footer totals, so its footer
                    ' slot is not touched.
                    If IsDBNull(rsSale.Fields("MUnit").Value) = False Then Shownstrg(tempnum) = rsSale.Fields("MUnit").Value
                    tempnum = tempnum + 1

                    ' Each enabled unit adds a book-stock cell and a difference cell in that
                    ' order, matching the header pairs added earlier.
                    If BStock = True Then
                        Shownstrg(tempnum) = FormatRound(tempmstkqty, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + tempmstkqty, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                        Shownstrg(tempnum) = FormatRound(MDiff, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + MDiff, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                    End If
                    If AStock = True Then
                        Shownstrg(tempnum) = FormatRound(tempAstkqty, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + tempAstkqty, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                        Shownstrg(tempnum) = FormatRound(ADiff, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + ADiff, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                    End If
                    If SStock = True Then
                        Shownstrg(tempnum) = FormatRound(tempSstkqty, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + tempSstkqty, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                        Shownstrg(tempnum) = FormatRound(SDiff, 2)
                        If Len(Trim(Throw_Total_Footer(tempnum))) = 0 Then Throw_Total_Footer(tempnum) = 0
                        Throw_Total_Footer(tempnum) = FormatRound(CDbl(Throw_Total_Footer(tempnum)) + SDiff, MyCompany.CurrencyDecimalPlace)
                        tempnum += 1
                    End If
                    ' The item is built from the whole array, so cells after the last used
                    ' position are included too. Only as many cells as there are columns are
                    ' visible.
                    Dim lvItem As New ListViewItem(Shownstrg)
                    ' The check here is against the unrounded difference. When rows are filtered,
                    ' a shown row always has a non-zero rounded difference and so always gets the
                    ' detailed tag. A row with a difference of exactly 0 can only be listed when
                    ' ReportFilters(7) is "Y", and then gets the bare ";" tag.
                    If Not (MDiff = 0) Then
                        Itemcode = rsSale.Fields("itemcode").Value
                        grpcode = rsSale.Fields("grpcode").Value
                        MCcode = rsSale.Fields("mastercode1").Value
                        ' From here the three stock variables are reused to hold the rounded
                        ' differences for the tag. Their display and footer values were already
                        ' written, so overwriting them changes no cell.
                        Mstockqty = FormatRound(MDiff, 2)
                        Muntcode = rsSale.Fields("MUnitcode").Value
                        Astockqty = FormatRound(ADiff, 2)
                        Aunitcode = rsSale.Fields("Aunitcode").Value
                        Sstockqty = FormatRound(SDiff, 2)
                        SUnitcode = rsSale.Fields("SUnitcode").Value
                        ItemMRPRate = 0 : ItemSaleRate1 = 0 : ItemSaleRate2 = 0 : ItemSaleRate3 = 0
                        If IsDBNull(rsSale.Fields("Sp1").Value) = False Then ItemSaleRate1 = rsSale.Fields("Sp1").Value
                        If IsDBNull(rsSale.Fields("Sp2").Value) = False Then ItemSaleRate2 = rsSale.Fields("Sp2").Value
                        If IsDBNull(rsSale.Fields("Sp3").Value) = False Then ItemSaleRate3 = rsSale.Fields("Sp3").Value
                        If IsDBNull(rsSale.Fields("mrp").Value) = False Then ItemMRPRate = rsSale.Fields("mrp").Value
                        MCname = "" : Para1 = Para1 : Para2 = Para2 : Para3 = Para3 : Para4 = Para4 : Para5 = Para5
                        MUnit = "" : Aunit = ""
                        ' Both tag dates are set to the company's books-from date, not to the
                        ' report's filter dates.
                        FromDate = AppGlobals.Comp_BooksFrom : ToDate = AppGlobals.Comp_BooksFrom
                        ' The tag is a ';'-separated record: the marker "ParameterItemWise", then
                        ' item code, group code, location code, and each unit's difference
                        ' followed by its unit code. MRP and sale prices 1 to 3 come next, then
                        ' the continuation line's location name, five parameter codes, main unit,
                        ' two dates and alternate unit. Anything splitting this tag depends on
                        ' that field order.
                        lvItem.Tag = "ParameterItemWise;" & Itemcode & ";" & grpcode & ";" & MCcode & ";" & Mstockqty & ";" & Muntcode & ";" & Astockqty & ";" & Aunitcode & ";" & Sstockqty & ";" & SUnitcode & ";" & ItemMRPRate & ";" & ItemSaleRate1 & ";" & ItemSaleRate2 & ";" & ItemSaleRate3 & ";"
                        lvItem.Tag = lvItem.Tag & MCname & ";" & Para1 & ";" & Para2 & ";" & Para3 & ";" & Para4 & ";" & Para5 & ";" & MUnit & ";" & FromDate & ";" & ToDate & ";" & Aunit & ";"
                    Else
                        ' A bare ";" marks a row that carries no detail record.
                        lvItem.Tag = ";"
                    End If
                    MastList.Items.Add(lvItem)
                End If
                rsSale.MoveNext()
            End While
            ' The recordset is closed whether the loop reached EOF or left early on an abort.
            rsSale.Close()
        End If
        ' Both paths end here with reportAbort and tmpentercnt set True and the progress bar
        ' hidden. DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
